' Handles the release of the draggable triangle26_3 piece on a board of picture controls in
' Panel1: it tries to dock the piece against pieces already fixed there, then poses arithmetic on
' the numbers of the touching edges. Three placement tries run in order, each only while the
' earlier ones docked nothing: against a candidate's right side, against its left side, and
' against its vertical edge 53 pixels away. Each try then looks for further disabled neighbours at
' exact offsets. Every lookup goes through shared fields: couleur1 is set before
' couleur_triangle() and couleur is read after it, while chiffre is set before chiffrage() and
' chiffred, chiffreg or chiffreh is read after it. A successful dock disables the piece, opens a
' calculseul form filled according to operation and increments compteurtriangle; a rejected drop
' sends the piece back to triangle26_2's position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Control names follow triangle&lt;number&gt;_&lt;suffix&gt;. This handler searches suffixes
    ''' 2, 4 and 6 for pieces to dock against, and suffixes 1, 3 and 5 for pieces that already
    ''' occupy the target spot.
    ''' </summary>
    Private Sub triangle26_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_3.MouseUpEvent


        ' Right button (2) swaps this piece for triangle26_4. The rest of the handler does not run
        ' for the now-hidden triangle26_3.
        If e.button = 2 Then
            triangle26_3.Visible = False
            triangle26_4.Visible = True
            ' BringToFront raises triangle26_4 in the z-order, so it is drawn above any control
            ' overlapping the same spot.
            triangle26_4.BringToFront()
            Exit Sub


        End If

        ' Left button (1) clears _mouseDown. Unlike the right button, it does not leave the
        ' handler, and any other button value also falls through to the placement logic below.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' All nine flags start at 0 on each release, so only this drop's matches choose the
        ' branches below. trg1 to trg3 record which placement try docked; trd1 to trd3 and trh1 to
        ' trh3 record whether a second or third neighbour was found for it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are the numbers of this piece's three edges. In every form, chiffre1g is paired
        ' with a right-side neighbour's number, chiffre1d with a left-side one and chiffre1b with
        ' a vertical one.
        chiffre1g = 4
        chiffre1d = 8
        chiffre1b = 5



        ' First try: build each of the 183 names triangle1_2 to triangle61_6 (even suffixes only)
        ' and compare it with every control in Panel1. The match is by name scan, so the cost is
        ' 183 times the control count per search.
        For a = 1 To 61

            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count, which is how the snaps below mark a docked
                        ' piece. The candidate's Top must also lie above socle1.Top minus one
                        ' triangle1_1 height: with socle1.Top = 400 and a height of 53, the
                        ' candidate needs Top < 347.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' l'on verifie si le droit où il faut le déplacer n'est pas déjà occupé :
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives couleur1 = "coul12_4d". couleur is only read
                            ' after couleur_triangle() returns.
                            couleur_triangle()

                            ' The snap tolerance is 10 pixels each way around the point 30 pixels
                            ' right of the candidate. With the candidate at Left 100, Top 200, a
                            ' drop at Left 137, Top 195 gives 137 - 130 = 7 and 195 - 200 = -5,
                            ' both within ±10, so it matches.
                            If (triangle26_3.Top - ctrl.Top <= 10 And triangle26_3.Top - ctrl.Top >= -10 And triangle26_3.Left - (ctrl.Left + 30) <= 10 And triangle26_3.Left - (ctrl.Left + 30) >= -10) Then




                                ' Only colour codes 1 and 4 let the piece dock on this side. Any
                                ' other code sends it back to triangle26_2's position; its Enabled
                                ' state is left alone, since it is still True at this point.
                                If couleur = 1 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre names the same edge as couleur1. chiffred is read
                                    ' right after chiffrage() returns and kept as chiffre2d, the
                                    ' number of the form's first pair.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece moves to the exact offset (candidate Left + 30,
                                    ' same Top), so the later neighbour and occupancy tests, which
                                    ' use exact equality, line up with it. The loops keep running
                                    ' after a match, so a later candidate also within tolerance
                                    ' would overwrite this position and chiffre2d.
                                    triangle26_3.Top = ctrl.Top
                                    triangle26_3.Left = ctrl.Left + 30
                                    triangle26_3.Enabled = False
                                    ' trg1 = 1 gates both neighbour searches and the form below,
                                    ' and it keeps tries two and three from running.
                                    trg1 = 1


                                Else
                                    triangle26_3.Top = triangle26_2.Top
                                    triangle26_3.Left = triangle26_2.Left
                                    ' Leaving here skips the occupancy check, the form, the
                                    ' counter and the final fallback; the piece has already been
                                    ' sent back.
                                    Exit Sub
                                End If





                            End If

                        End If

                    End If

                Next

            Next

        Next


        ' Second neighbour for try one: a disabled piece exactly 30 pixels right of the docked
        ' position, at the same Top, whose g edge has colour 2 or 4. It supplies chiffre3g and
        ' sets trd1.
        If trg1 = 1 Then
            ' recherche si à droite, il y a un cube de disponible :

            For c = 1 To 61


                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' This test uses exact equality, with no tolerance. After a snap
                                ' to Left 130, Top 200, only a piece at Left 160, Top 200 matches.
                                If (triangle26_3.Left + 30 = ctrl2.Left And triangle26_3.Top = ctrl2.Top) Then

                                    ' On a colour mismatch, Enabled goes back to True because the
                                    ' snap disabled the piece. Without that, the piece would stay
                                    ' disabled at triangle26_2's position.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle26_3.Top = triangle26_2.Top
                                        triangle26_3.Left = triangle26_2.Left
                                        triangle26_3.Enabled = True
                                        Exit Sub
                                    End If


                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If


        ' Third neighbour for try one: a disabled piece with the same Left and a Top exactly 53
        ' larger, tested on its h edge with colour 3 or 4. It supplies chiffre4h and sets trh1.
        If trg1 = 1 Then
            ' recherche si au dessus, il y a un cube de disponible :

            For f = 1 To 61


                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                ' For example, a piece docked at Top 200, Left 130 needs this
                                ' neighbour at Top 253, Left 130.
                                If (triangle26_3.Top + 53 = ctrl3.Top And triangle26_3.Left = ctrl3.Left) Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle26_3.Top = triangle26_2.Top
                                        triangle26_3.Left = triangle26_2.Left
                                        triangle26_3.Enabled = True
                                        Exit Sub
                                    End If


                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Occupancy check over odd suffixes 1, 3 and 5: a disabled odd-suffixed piece already at
        ' exactly the piece's Left and Top means the spot is taken. The check runs even when try
        ' one docked nothing, so a drop exactly onto such a piece ends the handler before tries
        ' two and three.
        For h = 1 To 61

            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' l'on verifie si le droit où il faut le déplacer n'est pas déjà occupé :

                            If (triangle26_3.Top = ctrl4.Top And triangle26_3.Left = ctrl4.Left And ctrl4.Name <> "triangle26_3") Then
                                ' The name test on the If excludes triangle26_3 itself, which the
                                ' snap disabled and which would otherwise always match its own
                                ' position. Restoring Enabled and the triangle26_2 position undoes
                                ' the dock before leaving.
                                triangle26_3.Enabled = True
                                triangle26_3.Top = triangle26_2.Top
                                triangle26_3.Left = triangle26_2.Left
                                triangle26_3.Enabled = True
                                Exit Sub


                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' Only a successful first try opens a calculseul form. Show() is modeless, so the fields
        ' filled after it still appear in the open window.
        If trg1 = 1 Then
            Dim tr As New calculseul
            tr.Show()


            ' operation picks the sign: 1 is +, 2 is -, 3 is x and 4 is :. Any other value assigns
            ' nothing to the first pair or its sign.
            If operation = 1 Then
                tr.chiffre1.Text = chiffre2d
                tr.chiffre2.Text = chiffre1g
                tr.signe1.Text = "+"


            ElseIf operation = 2 Then
                ' For - and : the larger number goes first. With chiffre2d = 3 and chiffre1g = 4
                ' the test fails, so 4 is shown before 3; on a tie both branches show the same
                ' text.
                If chiffre2d > chiffre1g Then
                    tr.chiffre1.Text = chiffre2d
                    tr.chiffre2.Text = chiffre1g
                Else
                    tr.chiffre1.Text = chiffre1g
                    tr.chiffre2.Text = chiffre2d
                End If
                tr.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Because Rnd lies in [0, 1), Int(Rnd * 2
                ' + 1) is 1 or 2: Rnd = 0.7 gives Int(2.4) = 2, which puts chiffre1g first. For x
                ' the order is random, unlike - and :.
                Randomize()
                mul = Int(rnd * 2 + 1)
                If mul = 1 Then
                    tr.chiffre1.Text = chiffre2d
                    tr.chiffre2.Text = chiffre1g
                Else
                    tr.chiffre1.Text = chiffre1g
                    tr.chiffre2.Text = chiffre2d
                End If
                tr.signe1.Text = "x"

            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    tr.chiffre1.Text = chiffre2d
                    tr.chiffre2.Text = chiffre1g
                Else
                    tr.chiffre1.Text = chiffre1g
                    tr.chiffre2.Text = chiffre2d
                End If
                tr.signe1.Text = ":"
            End If

            ' The second pair exists only if the right-hand neighbour was found. It pairs that
            ' neighbour's chiffre3g with this piece's chiffre1d under the same operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    tr.chiffre3.Text = chiffre3g
                    tr.chiffre4.Text = chiffre1d
                    tr.signe2.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        tr.chiffre3.Text = chiffre3g
                        tr.chiffre4.Text = chiffre1d
                    Else
                        tr.chiffre3.Text = chiffre1d
                        tr.chiffre4.Text = chiffre3g
                    End If
                    tr.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' Each multiplication pair draws its own coin flip, so the pairs of one form
                    ' can come out in different orders.
                    mul = Int(rnd * 2 + 1)
                    If mul = 1 Then
                        tr.chiffre3.Text = chiffre3g
                        tr.chiffre4.Text = chiffre1d
                    Else
                        tr.chiffre3.Text = chiffre1d
                        tr.chiffre4.Text = chiffre3g
                    End If
                    tr.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        tr.chiffre3.Text = chiffre3g
                        tr.chiffre4.Text = chiffre1d
                    Else
                        tr.chiffre3.Text = chiffre1d
                        tr.chiffre4.Text = chiffre3g
                    End If
                    tr.signe2.Text = ":"
                End If

            End If

            ' The third pair sets the vertical neighbour's chiffre4h against chiffre1b, again
            ' larger first for - and :.
            If trh1 = 1 Then
                If operation = 1 Then

                    tr.chiffre5.Text = chiffre4h
                    tr.chiffre6.Text = chiffre1b
                    tr.signe3.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        tr.chiffre5.Text = chiffre4h
                        tr.chiffre6.Text = chiffre1b
                    Else
                        tr.chiffre5.Text = chiffre1b
                        tr.chiffre6.Text = chiffre4h
                    End If
                    tr.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(rnd * 2 + 1)
                    If mul = 1 Then
                        tr.chiffre5.Text = chiffre4h
                        tr.chiffre6.Text = chiffre1b
                    Else
                        tr.chiffre5.Text = chiffre1b
                        tr.chiffre6.Text = chiffre4h
                    End If
                    tr.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        tr.chiffre5.Text = chiffre4h
                        tr.chiffre6.Text = chiffre1b
                    Else
                        tr.chiffre5.Text = chiffre1b
                        tr.chiffre6.Text = chiffre4h
                    End If
                    tr.signe3.Text = ":"
                End If

            End If

            ' A missing pair is filled with "/" and its result box is disabled, so the form only
            ' asks for the results that exist.
            If trd1 = 0 Then

                tr.chiffre3.Text = "/"
                tr.chiffre4.Text = "/"
                tr.resultat2.Text = "/"
                tr.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                tr.chiffre5.Text = "/"
                tr.chiffre6.Text = "/"
                tr.resultat3.Text = "/"
                tr.resultat3.Enabled = False


            End If

            ' With neither extra neighbour, only the first pair remains, and the total box is
            ' disabled too.
            If trd1 = 0 And trh1 = 0 Then
                tr.total.Text = "/"
                tr.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each present pair's two m labels get nombrechiffre
            ' followed by " x". The labels of absent pairs are not assigned.
            If chiffremultiple = 1 Then
                tr.m1.Text = nombrechiffre & " x"
                tr.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    tr.m3.Text = nombrechiffre & " x"
                    tr.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then
                    tr.m5.Text = nombrechiffre & " x"
                    tr.m6.Text = nombrechiffre & " x"

                End If
            End If


        End If


        ' DROIT


        If trg1 = 0 Then


            ' Second try: it runs only when try one docked nothing. It uses the same candidates
            ' and filters, but the piece now docks to the left of a candidate and reads the
            ' candidate's g edge.
            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' l'on verifie si le droit où il faut le déplacer n'est pas déjà occupé :
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The tolerance is again ±10 pixels, now around the point 30
                                ' pixels left of the candidate. A candidate at Left 100, Top 200
                                ' accepts a drop at Left 65, Top 208 (65 - 70 = -5, 208 - 200 = 8)
                                ' and snaps it to Left 70.
                                If (triangle26_3.Top - ctrl.Top <= 10 And triangle26_3.Top - ctrl.Top >= -10 And triangle26_3.Left - (ctrl.Left - 30) <= 10 And triangle26_3.Left - (ctrl.Left - 30) >= -10) Then

                                    ' recherche couleur et chiffre
                                    If couleur = 2 Or couleur = 4 Then

                                        ' Only colour codes 2 or 4 allow this side. chiffreg is
                                        ' read after chiffrage() and becomes chiffre2g, the first
                                        ' pair's number in the tr2 form.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle26_3.Top = ctrl.Top
                                        triangle26_3.Left = ctrl.Left - 30
                                        triangle26_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        triangle26_3.Top = triangle26_2.Top
                                        triangle26_3.Left = triangle26_2.Left
                                        ' A colour mismatch returns the piece without touching
                                        ' Enabled, as in try one, because nothing has disabled it
                                        ' yet.
                                        Exit Sub
                                    End If


                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Further neighbour for try two: a disabled piece exactly 30 pixels left, at the same
            ' Top, whose d edge has colour 1 or 4. It gives chiffre3d and sets trd2.
            If trg2 = 1 Then
                'recherche si à gauche il y a un cube
                For c = 1 To 61


                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle26_3.Left - 30 = ctrl2.Left And triangle26_3.Top = ctrl2.Top) Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle26_3.Top = triangle26_2.Top
                                            triangle26_3.Left = triangle26_2.Left
                                            triangle26_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If

                            End If

                        Next

                    Next

                Next


            End If

            ' The vertical neighbour follows the same rule as in try one: same Left, Top exactly
            ' 53 larger, colour 3 or 4. It overwrites chiffre4h and sets trh2.
            If trg2 = 1 Then
                ' recherche si au dessus, il y a un cube de disponible :

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If (triangle26_3.Top + 53 = ctrl3.Top And triangle26_3.Left = ctrl3.Left) Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle26_3.Top = triangle26_2.Top
                                            triangle26_3.Left = triangle26_2.Left
                                            triangle26_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' This is the same occupancy check as in try one, now for the position try two
            ' produced. It also runs when try two docked nothing.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' l'on verifie si le droit où il faut le déplacer n'est pas déjà occupé :

                                If (triangle26_3.Top = ctrl4.Top And triangle26_3.Left = ctrl4.Left And ctrl4.Name <> "triangle26_3") Then
                                    triangle26_3.Enabled = True
                                    triangle26_3.Top = triangle26_2.Top
                                    triangle26_3.Left = triangle26_2.Left
                                    triangle26_3.Enabled = True
                                    Exit Sub


                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' tr2 is filled like tr, with the sides swapped. The first pair is chiffre2g with
            ' chiffre1d, the second is chiffre3d with chiffre1g and the third is chiffre4h with
            ' chiffre1b, each ordered and signed by operation.
            If trg2 = 1 Then
                Dim tr2 As New calculseul
                tr2.Show()


                If operation = 1 Then
                    tr2.chiffre1.Text = chiffre2g
                    tr2.chiffre2.Text = chiffre1d
                    tr2.signe1.Text = "+"


                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 7 and chiffre1d = 8 fail the test, so 8 is shown first,
                    ' then 7.
                    If chiffre2g > chiffre1d Then
                        tr2.chiffre1.Text = chiffre2g
                        tr2.chiffre2.Text = chiffre1d
                    Else
                        tr2.chiffre1.Text = chiffre1d
                        tr2.chiffre2.Text = chiffre2g
                    End If
                    tr2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(rnd * 2 + 1)
                    If mul = 1 Then
                        tr2.chiffre1.Text = chiffre2g
                        tr2.chiffre2.Text = chiffre1d
                    Else
                        tr2.chiffre1.Text = chiffre1d
                        tr2.chiffre2.Text = chiffre2g
                    End If
                    tr2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        tr2.chiffre1.Text = chiffre2g
                        tr2.chiffre2.Text = chiffre1d
                    Else
                        tr2.chiffre1.Text = chiffre1d
                        tr2.chiffre2.Text = chiffre2g
                    End If
                    tr2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then

                        tr2.chiffre3.Text = chiffre3d
                        tr2.chiffre4.Text = chiffre1g
                        tr2.signe2.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            tr2.chiffre3.Text = chiffre3d
                            tr2.chiffre4.Text = chiffre1g
                        Else
                            tr2.chiffre3.Text = chiffre1g
                            tr2.chiffre4.Text = chiffre3d
                        End If
                        tr2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(rnd * 2 + 1)
                        If mul = 1 Then
                            tr2.chiffre3.Text = chiffre3d
                            tr2.chiffre4.Text = chiffre1g
                        Else
                            tr2.chiffre3.Text = chiffre1g
                            tr2.chiffre4.Text = chiffre3d
                        End If
                        tr2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            tr2.chiffre3.Text = chiffre3d
                            tr2.chiffre4.Text = chiffre1g
                        Else
                            tr2.chiffre3.Text = chiffre1g
                            tr2.chiffre4.Text = chiffre3d
                        End If
                        tr2.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then
                    If operation = 1 Then

                        tr2.chiffre5.Text = chiffre4h
                        tr2.chiffre6.Text = chiffre1b
                        tr2.signe3.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            tr2.chiffre5.Text = chiffre4h
                            tr2.chiffre6.Text = chiffre1b
                        Else
                            tr2.chiffre5.Text = chiffre1b
                            tr2.chiffre6.Text = chiffre4h
                        End If
                        tr2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(rnd * 2 + 1)
                        If mul = 1 Then
                            tr2.chiffre5.Text = chiffre4h
                            tr2.chiffre6.Text = chiffre1b
                        Else
                            tr2.chiffre5.Text = chiffre1b
                            tr2.chiffre6.Text = chiffre4h
                        End If
                        tr2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            tr2.chiffre5.Text = chiffre4h
                            tr2.chiffre6.Text = chiffre1b
                        Else
                            tr2.chiffre5.Text = chiffre1b
                            tr2.chiffre6.Text = chiffre4h
                        End If
                        tr2.signe3.Text = ":"
                    End If

                End If

                ' Missing pairs and the total are blanked with "/" and disabled, following the
                ' same rules as in the tr form.
                If trd2 = 0 Then

                    tr2.chiffre3.Text = "/"
                    tr2.chiffre4.Text = "/"
                    tr2.resultat2.Text = "/"
                    tr2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    tr2.chiffre5.Text = "/"
                    tr2.chiffre6.Text = "/"
                    tr2.resultat3.Text = "/"
                    tr2.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    tr2.total.Text = "/"
                    tr2.total.Enabled = False
                End If


                If chiffremultiple = 1 Then
                    tr2.m1.Text = nombrechiffre & " x"
                    tr2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        tr2.m3.Text = nombrechiffre & " x"
                        tr2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        tr2.m5.Text = nombrechiffre & " x"
                        tr2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If


        ' Third try: it runs only when both side tries docked nothing. It matches a candidate's h
        ' edge, placing the piece 53 pixels higher on screen (Top smaller by 53) at the same Left.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' l'on verifie si le droit où il faut le déplacer n'est pas déjà occupé :
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' Top - ctrl.Top + 53 within ±10 means the drop's Top is within 10
                                ' of ctrl.Top - 53. A candidate at Top 300, Left 100 accepts a
                                ' drop at Top 250, Left 104 (250 - 300 + 53 = 3, 104 - 100 = 4)
                                ' and snaps it to Top 247, Left 100.
                                If (triangle26_3.Top - ctrl.Top + 53 <= 10 And triangle26_3.Top - ctrl.Top + 53 >= -10 And triangle26_3.Left - ctrl.Left <= 10 And triangle26_3.Left - ctrl.Left >= -10) Then


                                    ' Only colour codes 3 or 4 allow this dock. chiffreh then
                                    ' becomes chiffre2h, the first pair's number in the tr3 form.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle26_3.Top = ctrl.Top - 53
                                        triangle26_3.Left = ctrl.Left
                                        ' Disabling marks the piece as docked. trg3 gates the side
                                        ' searches, the occupancy check's consequences and the tr3
                                        ' form.
                                        triangle26_3.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle26_3.Top = triangle26_2.Top
                                        triangle26_3.Left = triangle26_2.Left
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' First side neighbour of the vertically docked piece: a disabled piece exactly 30
            ' pixels left, at the same Top, whose d edge has colour 1 or 4. It gives chiffre3d and
            ' sets trd3.
            If trg3 = 1 Then
                ' recherche si à gauche, il y a un cube de disponible :

                For c = 1 To 61


                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle26_3.Left - 30 = ctrl2.Left And triangle26_3.Top = ctrl2.Top) Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle26_3.Top = triangle26_2.Top
                                            triangle26_3.Left = triangle26_2.Left
                                            triangle26_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' The right-hand search requires a disabled piece exactly 30 pixels right with a g
            ' edge of colour 2 or 4. On a match it assigns chiffre3g and sets trd3.
            If trg3 = 1 Then
                ' recherche si à droite, il y a un cube de disponible :

                For f = 1 To 61


                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If (triangle26_3.Left + 30 = ctrl3.Left And triangle26_3.Top = ctrl3.Top) Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle26_3.Top = triangle26_2.Top
                                            triangle26_3.Left = triangle26_2.Left
                                            triangle26_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If


            ' Occupancy check for the third try's position, with the same rule and the same
            ' self-exclusion as before.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' l'on verifie si le droit où il faut le déplacer n'est pas déjà occupé :

                                If (triangle26_3.Top = ctrl4.Top And triangle26_3.Left = ctrl4.Left And ctrl4.Name <> "triangle26_3") Then
                                    triangle26_3.Enabled = True
                                    triangle26_3.Top = triangle26_2.Top
                                    triangle26_3.Left = triangle26_2.Left
                                    triangle26_3.Enabled = True
                                    Exit Sub


                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' tr3 pairs chiffre2h with chiffre1b first. When trd3 is set, it pairs chiffre3d with
            ' chiffre1g second, under the same ordering and random rules.
            If trg3 = 1 Then

                Dim tr3 As New calculseul
                tr3.Show()


                If operation = 1 Then
                    tr3.chiffre1.Text = chiffre2h
                    tr3.chiffre2.Text = chiffre1b
                    tr3.signe1.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        tr3.chiffre1.Text = chiffre2h
                        tr3.chiffre2.Text = chiffre1b
                    Else
                        tr3.chiffre1.Text = chiffre1b
                        tr3.chiffre2.Text = chiffre2h
                    End If
                    tr3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(rnd * 2 + 1)
                    If mul = 1 Then
                        tr3.chiffre1.Text = chiffre2h
                        tr3.chiffre2.Text = chiffre1b
                    Else
                        tr3.chiffre1.Text = chiffre1b
                        tr3.chiffre2.Text = chiffre2h
                    End If
                    tr3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        tr3.chiffre1.Text = chiffre2h
                        tr3.chiffre2.Text = chiffre1b
                    Else
                        tr3.chiffre1.Text = chiffre1b
                        tr3.chiffre2.Text = chiffre2h
                    End If
                    tr3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then

                        tr3.chiffre3.Text = chiffre3d
                        tr3.chiffre4.Text = chiffre1g
                        tr3.signe2.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            tr3.chiffre3.Text = chiffre3d
                            tr3.chiffre4.Text = chiffre1g
                        Else
                            tr3.chiffre3.Text = chiffre1g
                            tr3.chiffre4.Text = chiffre3d
                        End If
                        tr3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(rnd * 2 + 1)
                        If mul = 1 Then
                            tr3.chiffre3.Text = chiffre3d
                            tr3.chiffre4.Text = chiffre1g
                        Else
                            tr3.chiffre3.Text = chiffre1g
                            tr3.chiffre4.Text = chiffre3d
                        End If
                        tr3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            tr3.chiffre3.Text = chiffre3d
                            tr3.chiffre4.Text = chiffre1g
                        Else
                            tr3.chiffre3.Text = chiffre1g
                            tr3.chiffre4.Text = chiffre3d
                        End If
                        tr3.signe2.Text = ":"
                    End If

                End If

                If trh3 = 1 Then
                    If operation = 1 Then

                        tr3.chiffre5.Text = chiffre4h
                        tr3.chiffre6.Text = chiffre1b
                        tr3.signe3.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            tr3.chiffre5.Text = chiffre4h
                            tr3.chiffre6.Text = chiffre1b
                        Else
                            tr3.chiffre5.Text = chiffre1b
                            tr3.chiffre6.Text = chiffre4h
                        End If
                        tr3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(rnd * 2 + 1)
                        If mul = 1 Then
                            tr3.chiffre5.Text = chiffre4h
                            tr3.chiffre6.Text = chiffre1b
                        Else
                            tr3.chiffre5.Text = chiffre1b
                            tr3.chiffre6.Text = chiffre4h
                        End If
                        tr3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            tr3.chiffre5.Text = chiffre4h
                            tr3.chiffre6.Text = chiffre1b
                        Else
                            tr3.chiffre5.Text = chiffre1b
                            tr3.chiffre6.Text = chiffre4h
                        End If
                        tr3.signe3.Text = ":"
                    End If

                End If

                ' Missing pairs and the total are blanked with "/" and disabled, following the
                ' same rules as in the other two forms.
                If trd3 = 0 Then

                    tr3.chiffre3.Text = "/"
                    tr3.chiffre4.Text = "/"
                    tr3.resultat2.Text = "/"
                    tr3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    tr3.chiffre5.Text = "/"
                    tr3.chiffre6.Text = "/"
                    tr3.resultat3.Text = "/"
                    tr3.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    tr3.total.Text = "/"
                    tr3.total.Enabled = False
                End If


                ' The m labels get nombrechiffre followed by " x" only for pairs that are present,
                ' as in the other forms.
                If chiffremultiple = 1 Then
                    tr3.m1.Text = nombrechiffre & " x"
                    tr3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        tr3.m3.Text = nombrechiffre & " x"
                        tr3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        tr3.m5.Text = nombrechiffre & " x"
                        tr3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' The counter moves one step per docked drop, whichever try succeeded, and compteur shows
        ' the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' If no try docked and no early exit ran, the piece returns to triangle26_2's position.
        ' Enabled is not touched here, since none of the disabling snaps took place.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle26_3.Top = triangle26_2.Top
            triangle26_3.Left = triangle26_2.Left
        End If

    End Sub

End Class
