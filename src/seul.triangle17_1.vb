' Handles the release of the triangle17_1 piece on Panel1. A right-click swaps it for
' triangle17_2. Any other release tries to snap it beside a piece that is already placed, then
' opens a calculseul window with one arithmetic line per matched side. Up to three snap attempts
' run in order, and each later attempt runs only if the earlier ones anchored nothing: a placed
' piece to the left, a placed piece to the right, then a placed piece below. After an anchor is
' found, the other sides are checked for neighbours, and the trg/trd/trh flags carry which sides
' matched into the code that fills the window. couleur1 must be set before couleur_triangle is
' called, and chiffre before chiffrage, because the code then reads couleur and the
' chiffred/chiffreg/chiffreh values back.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs on every release of triangle17_1. e.button 2 takes the swap branch. Every other button
    ''' value goes on to the placement attempts, which read and write shared fields rather than
    ''' locals, so their results stay visible after the handler ends.
    ''' </summary>
    Private Sub triangle17_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_1.MouseUpEvent
        '*** 3 chiffres  =0 1 1 1

        If e.button = 2 Then
            ' A right-click swaps in triangle17_2 and brings it in front. The placement checks below
            ' do not run after a right-click.
            triangle17_1.Visible = False
            triangle17_2.Visible = True
            triangle17_2.BringToFront()
            Exit Sub
        End If

        ' Only a left release resets _mouseDown. A release with any other button except 2 still
        ' runs the placement logic but leaves the flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine side flags are cleared on every release so that a result from an earlier drop
        ' cannot carry over. The 1-set belongs to the left-anchor attempt, the 2-set to the
        ' right-anchor attempt and the 3-set to the attempt anchored from below. A flag at 1 means
        ' that side found a neighbour with an accepted couleur.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the three numbers this piece brings, one per side. In every line the window
        ' shows, chiffre1g is paired with a neighbour's d value, chiffre1d with a neighbour's g
        ' value, and chiffre1b with a neighbour's h value.
        chiffre1g = 4
        chiffre1d = 5
        chiffre1b = 2

        'trois 
        'on prend le chiffre g=4
        For a = 1 To 61
            ' Candidates are controls named triangle1_2 to triangle61_6 with an even suffix (2, 4
            ' or 6). The name is built first and then compared against every control in Panel1, so
            ' a built name with no matching control simply matches nothing.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A candidate counts as an anchor only if it is disabled, which is the
                        ' state a snapped piece is left in (see below). Its Top must also be above
                        ' socle1.Top minus one triangle1_1 height, so pieces at or below that line
                        ' are never used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle". A
                            ' candidate named triangle5_4 therefore gives the key coul5_4d. The d
                            ' suffix asks for the candidate's right side, which faces this piece's
                            ' g side when the piece sits to its right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The target spot is the candidate's Left + 30 at the same Top, and
                            ' the drop must land within 10 pixels of it on both axes. Example: a
                            ' candidate at Left 200, Top 100 and a drop at Left 236, Top 95 give
                            ' differences of 6 and -5, so the piece snaps to Left 230, Top 100.
                            If triangle17_1.Top - ctrl.Top <= 10 And triangle17_1.Top - ctrl.Top >= -10 And
                                     triangle17_1.Left - (ctrl.Left + 30) <= 10 And triangle17_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side only couleur 2 or 4 is accepted. A drop close
                                ' enough to a piece of any other couleur sends triangle17_1 back
                                ' to triangle17_2's position and ends the handler, so no later
                                ' attempt runs.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre gets the same key as couleur1. After chiffrage runs,
                                    ' its d result is kept in chiffre2d, the neighbour's number
                                    ' that faces this piece's g side.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle17_1.Top = ctrl.Top
                                    triangle17_1.Left = ctrl.Left + 30
                                    ' Disabling the snapped piece marks it as placed, which is
                                    ' what every piece's anchor search looks for. It is also the
                                    ' reason the overlap guard further down has to exclude
                                    ' triangle17_1 by name.
                                    triangle17_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle17_2's coordinates serve as this piece's home
                                    ' position everywhere in this handler. Every rejected or
                                    ' failed placement returns triangle17_1 there.
                                    triangle17_1.Top = triangle17_2.Top
                                    triangle17_1.Left = triangle17_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' à droite
        If trg1 = 1 Then
            ' Once the piece is anchored it sits exactly on the grid, so the other sides are
            ' checked by exact equality, not the 10-pixel window. A disabled piece exactly 30
            ' pixels to the right at the same Top counts as a right-hand neighbour.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then


                                ' Here the neighbour's g key is read, because its left side faces
                                ' this piece's d side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle17_1.Left + 30 = ctrl2.Left And triangle17_1.Top = ctrl2.Top Then
                                    ' On this side only couleur 3 or 4 is accepted. A mismatch
                                    ' undoes the snap: the piece returns home and is enabled again
                                    ' so it can be dragged once more, and the handler stops before
                                    ' any window or count.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g goes on the second line of the window, paired
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle17_1.Top = triangle17_2.Top
                                        triangle17_1.Left = triangle17_2.Left
                                        triangle17_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' en haut
        If trg1 = 1 Then
            ' This checks for a placed piece exactly 53 pixels lower at the same Left and reads
            ' its h key. The third attempt uses the same 53-pixel offset when it snaps.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle17_1.Top + 53 = ctrl3.Top And triangle17_1.Left = ctrl3.Left Then
                                    ' On this side only couleur 1 or 4 is accepted. 4 is the one
                                    ' value every side accepts, in all three attempts. chiffre4h
                                    ' is paired with chiffre1b on the third line.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle17_1.Top = triangle17_2.Top
                                        triangle17_1.Left = triangle17_2.Left
                                        triangle17_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard: it looks for a disabled odd-suffix control (_1, _3, _5) at exactly the
        ' same Top and Left. triangle17_1 has an odd suffix and was just disabled by the snap, so
        ' without the name test it would always find itself and reject every placement. Any other
        ' match sends the piece home, enabled, and skips the window and the counter.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle17_1.Top = ctrl4.Top And triangle17_1.Left = ctrl4.Left And ctrl4.Name <> "triangle17_1" Then
                                triangle17_1.Enabled = True
                                triangle17_1.Top = triangle17_2.Top
                                triangle17_1.Left = triangle17_2.Left
                                triangle17_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'PLACEMENT DES CHIFFRES

        If trg1 = 1 Then
            ' Each successful snap creates and shows a new calculseul window. Its fields are
            ' filled after Show. Timer2 is started and valide is set to "1" at the same point.
            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign used on every line: 1 gives "+", 2 gives "-", 3 gives "x"
            ' and 4 gives ":". For any other value the line's numbers and sign are left as the new
            ' window has them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction and division put the larger number first, and a tie keeps this
                ' piece's number first. Example: chiffre2d 3 against chiffre1g 4 fails the test,
                ' so the line reads 4 - 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random. Rnd returns a value from 0 up to but not
                ' including 1, so Int(2 * Rnd() + 1) is 1 or 2. Rnd 0.7 gives 2.4, which truncates
                ' to 2 and puts this piece's number first. Randomize reseeds from the system timer
                ' before each draw.
                Randomize()
                mul = CInt(Int(2 * Rnd() + 1))
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Each extra line is filled only when its side found a neighbour, using the same
            ' operation rules. Here chiffre3g meets chiffre1d. Example: with chiffre3g 7,
            ' subtraction shows 7 - 5.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If
            ' The third line pairs the lower neighbour's chiffre4h with chiffre1b, which is 2.
            ' Example: a chiffre4h of 6 under division passes 6 > 2 and shows 6 : 2.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If

                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If


            ' A side with no neighbour gets "/" in both number boxes and its result box, and that
            ' result box is disabled so nothing can be typed there. When both extra sides are
            ' empty, the total is blanked and disabled the same way, which leaves only the first
            ' line to answer.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown number gets a multiplier label made of
            ' nombrechiffre followed by " x"; for example, nombrechiffre 3 gives "3 x". Labels for
            ' empty lines are not touched.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' The second attempt runs only when the first found no anchor. It mirrors the first with
        ' the anchor on the right: the target Left is the candidate's Left - 30, the candidate's g
        ' key is read, and couleur 3 or 4 is accepted.
        If trg1 = 0 Then
            'trois 
            'on prend le chiffre g=4
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a candidate at Left 300, Top 100 and a drop at Left
                                ' 262, Top 108 give 262 - 270 = -8 and 8. Both are within 10, so
                                ' the piece snaps to Left 270, Top 100.
                                If triangle17_1.Top - ctrl.Top <= 10 And triangle17_1.Top - ctrl.Top >= -10 And
                                     triangle17_1.Left - (ctrl.Left - 30) <= 10 And triangle17_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is the anchor's number facing this piece's d
                                        ' side, and it is paired with chiffre1d on the first line.
                                        chiffre2g = chiffreg
                                        triangle17_1.Top = ctrl.Top
                                        triangle17_1.Left = ctrl.Left - 30
                                        triangle17_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle17_1.Top = triangle17_2.Top
                                        triangle17_1.Left = triangle17_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '   à droite
            If trg2 = 1 Then
                ' This checks for a placed piece exactly 30 pixels to the left at the same Top. It
                ' reads that piece's d key and accepts couleur 2 or 4, and the number goes to
                ' chiffre3d for the second line against chiffre1g.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle17_1.Left - 30 = ctrl2.Left And triangle17_1.Top = ctrl2.Top Then
                                        ' A mismatch undoes this attempt's snap just as in the
                                        ' first attempt: the piece returns home, is enabled again,
                                        ' and the handler exits.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle17_1.Top = triangle17_2.Top
                                            triangle17_1.Left = triangle17_2.Left
                                            triangle17_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'en haut
            If trg2 = 1 Then
                ' The downward check is the same as in the first attempt (53 pixels lower, h key,
                ' couleur 1 or 4) but sets trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle17_1.Top + 53 = ctrl3.Top And triangle17_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle17_1.Top = triangle17_2.Top
                                            triangle17_1.Left = triangle17_2.Left
                                            triangle17_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap guard as before. It runs after this attempt's side checks
            ' and before its window, so a rejection here also skips the counter.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle17_1.Top = ctrl4.Top And triangle17_1.Left = ctrl4.Left And ctrl4.Name <> "triangle17_1" Then
                                    triangle17_1.Enabled = True
                                    triangle17_1.Top = triangle17_2.Top
                                    triangle17_1.Left = triangle17_2.Left
                                    triangle17_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This window puts chiffre2g against chiffre1d on the first line, chiffre3d against
            ' chiffre1g on the second when trd2 is 1, and chiffre4h against chiffre1b on the third
            ' when trh2 is 1.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g 8 against chiffre1d 5 under subtraction shows 8 - 5. With
                    ' chiffre2g 5 the tie puts chiffre1d first, which displays the same digits.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If

                ' The second line uses the same operation rules, now with the left neighbour's
                ' chiffre3d against chiffre1g, which is 4.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                ' The third line is identical to the first attempt's, driven by trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Empty sides are blanked and disabled as in the first window, and the total is
                ' blanked and disabled only when both extra sides are empty.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' Multiplier labels follow the same rule as in the first window.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'Fin 

        If trg1 = 0 And trg2 = 0 Then
            '*** 3nd chiffre  =
            'on prend le chiffre h=2
            For a = 1 To 61
                ' The third attempt runs only when neither side found an anchor. The piece must
                ' land about 53 pixels above a placed piece at the same Left. Example: a candidate
                ' at Top 300 and a drop at Top 252 give 252 - 300 + 53 = 5, which is within 10, so
                ' the piece snaps to Top 247.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The anchor's h key is read here, and couleur 1 or 4 is accepted.
                                ' Its number goes to chiffre2h and is paired with this piece's
                                ' chiffre1b.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle17_1.Top - ctrl.Top + 53 <= 10 And triangle17_1.Top - ctrl.Top + 53 >= -10 And
                                triangle17_1.Left - ctrl.Left <= 10 And triangle17_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle17_1.Top = ctrl.Top - 53
                                        triangle17_1.Left = ctrl.Left
                                        triangle17_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A drop near an anchor with the wrong couleur sends the
                                        ' piece home and ends the handler. The piece is never
                                        ' disabled on this path.
                                        triangle17_1.Top = triangle17_2.Top
                                        triangle17_1.Left = triangle17_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' à droite
            If trg3 = 1 Then
                ' Once anchored from below, the code checks for a placed piece exactly 30 pixels
                ' to the left. As in the second attempt it reads the d key with couleur 2 or 4 and
                ' sets trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle17_1.Left - 30 = ctrl2.Left And triangle17_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle17_1.Top = triangle17_2.Top
                                            triangle17_1.Left = triangle17_2.Left
                                            triangle17_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'en haut 
            If trg3 = 1 Then
                ' This checks for a placed piece exactly 30 pixels to the right at the same Top.
                ' It reads its g key and accepts couleur 3 or 4. A mismatch returns the piece
                ' home, enabled, and exits.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle17_1.Left + 30 = ctrl3.Left And triangle17_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle17_1.Top = triangle17_2.Top
                                            triangle17_1.Left = triangle17_2.Left
                                            triangle17_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the overlap guard again, with the same exclusion of triangle17_1 by name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle17_1.Top = ctrl4.Top And triangle17_1.Left = ctrl4.Left And ctrl4.Name <> "triangle17_1" Then
                                    triangle17_1.Enabled = True
                                    triangle17_1.Top = triangle17_2.Top
                                    triangle17_1.Left = triangle17_2.Left
                                    triangle17_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The first line here pairs the lower anchor's chiffre2h with chiffre1b. Example:
            ' chiffre2h 9 under subtraction shows 9 - 2.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If

                ' When trd3 is 1, the second line pairs chiffre3d with chiffre1g under the same
                ' operation rules as the other windows.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                ' The third line, driven by trh3, pairs chiffre4h with chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = ":"
                    End If


                End If
                ' Empty sides are blanked and disabled exactly as in the other two windows.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' Multiplier labels are set only for the lines whose side flag is 1, plus the
                ' first line.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Every successful snap, whichever attempt made it, adds one to compteurtriangle and shows
        ' the total in compteur, so 3 becomes 4. Paths that ended in Exit Sub never reach this
        ' count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
            ' On le place normalement 
        End If
        ' No attempt found an anchor, so the piece goes back to triangle17_2's position. Nothing
        ' in this call disabled it, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle17_1.Top = triangle17_2.Top
            triangle17_1.Left = triangle17_2.Left
            ' En cas de mauvais placement 
        End If
    End Sub
End Class
