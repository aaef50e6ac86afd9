' Judges where the draggable piece triangle4_1 was dropped on Panel1. It tries to snap the piece
' next to a piece already fixed on the board, checks that the touching edges may be joined, and
' opens a calculseul form with one sum for each touching edge. Three placements are tried in
' order: to the right of a fixed piece, to its left, then above it, and each later one runs only
' when the earlier ones set no flag. Fixed pieces are found by building names "triangleN_M" and
' scanning Panel1.Controls, and each neighbour's edge colour and number come back through
' couleur_triangle and chiffrage via the shared fields couleur1/couleur and
' chiffre/chiffreg/chiffred/chiffreh. A rejected drop sends the piece back to triangle4_2's
' position and leaves at once; an accepted one leaves it disabled in place and adds one to
' compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle4_1, and only the final drop position is judged
    ''' here. e.button 2 is the right button and 1 the left; any button other than 2 goes on to the
    ''' placement logic.
    ''' </summary>
    Private Sub triangle4_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_1.MouseUpEvent

        ' At most one of these forms is created per release, because the second placement runs
        ' only when trg1 is 0 and the third only when trg1 and trg2 are both 0.
        Dim f1, f2, f3 As calculseul

        ' The right button hides this piece and brings triangle4_2 forward. The search below does
        ' not run after it.
        If e.button = 2 Then
            triangle4_1.Visible = False
            ' triangle4_2 takes over, and its Top/Left is also the home slot that triangle4_1
            ' returns to whenever a drop is rejected below.
            triangle4_2.Visible = True
            triangle4_2.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Clearing _mouseDown ends the drag state on a left release before the drop is judged.
            _mouseDown = False
        End If


        ' trg1, trg2 and trg3 mark which placement succeeded (right of, left of, above a fixed
        ' piece); trd* and trh* mark a second and a third touching neighbour for that placement.
        ' All are cleared on each release so a previous drop cannot leak into the rows of the new
        ' form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Edge numbers of this piece: chiffre1g for its g edge, chiffre1d for its d edge,
        ' chiffre1b for its b edge. Each is paired with the touching neighbour's number on the
        ' facing edge as one operand of a row.
        chiffre1g = 1
        chiffre1d = 6
        chiffre1b = 8

        'verifie si rapproche d'un socle

        For a = 1 To 61
            ' Only even suffixes 2, 4 and 6 are scanned as neighbours, with N from 1 to 61; that
            ' gives 183 names, each compared with every control of Panel1.
            For b = 2 To 6 Step 2

                ' The name is built as text, e.g. a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" & a & "_" & b

                'recherche des triangles
                For Each ctrl In Panel1.Controls
                    ' Names are compared exactly, so a name with no matching control is never
                    ' matched and is simply passed over.
                    If ctrl.Name = triangle Then

                        ' A disabled control is one already fixed on the board. The Top test keeps
                        ' only pieces lying above socle1 by more than one piece height, so pieces
                        ' still in the base area are ignored.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' up to 12 characters, so "triangle12_4" gives "12_4" and couleur1
                            ' becomes "coul12_4d". The final letter matches the side being tested,
                            ' d here because the piece would sit on ctrl's right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call and decides whether the join
                            ' is allowed.
                            couleur_triangle()

                            'verifie si rapproche d'un autre triangle
                            If triangle4_1.Top - ctrl.Top <= 10 And triangle4_1.Top - ctrl.Top >= -10 And triangle4_1.Left - (ctrl.Left + 30) <= 10 And triangle4_1.Left - (ctrl.Left + 30) >= -10 Then

                                'hesitation entre dessous et cote droit, accepte uniquement dessous
                                If couleur = 3 Or couleur = 4 Then

                                    ' The drop counts when the piece lies within 10 px of the spot
                                    ' 30 px right of ctrl at the same Top; e.g. ctrl at Left 200
                                    ' and Top 100 accepts Left 220 to 240 and Top 90 to 110.
                                    ' couleur 3 or 4 lets the join through, and chiffre is built
                                    ' with the same name form as couleur1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' The edge number is read from chiffred after this call.
                                    chiffrage()

                                    ' chiffre2d becomes the first operand of row one, paired with
                                    ' this piece's chiffre1g.
                                    chiffre2d = chiffred

                                    'place triangle au dessus du triangle
                                    triangle4_1.Top = ctrl.Top 'place le triangle4_1 au niveau de triangle4_2
                                    ' The snap puts the piece at exactly ctrl.Left + 30 and
                                    ' ctrl.Top. This matters because the later neighbour and
                                    ' overlap tests compare positions with =, not with the 10 px
                                    ' margin.
                                    triangle4_1.Left = ctrl.Left + 30

                                    ' Disabled is the same marker the searches use for fixed
                                    ' pieces, which is why the overlap check further down must
                                    ' exclude triangle4_1 by name.
                                    triangle4_1.Enabled = False 'désactive le triangle4_1
                                    ' trg1 = 1 gates the two extra neighbour searches and form f1,
                                    ' and it keeps the left and above placements from running.
                                    trg1 = 1

                                Else
                                    'le triangle n'est pas assemble,revient a sa place initiale on zone de triangle
                                    triangle4_1.Top = triangle4_2.Top
                                    ' A wrong edge returns the piece to triangle4_2's slot and
                                    ' ends the handler, so no form opens and the counter is
                                    ' unchanged.
                                    triangle4_1.Left = triangle4_2.Left

                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next

            Next
        Next

        'verifie si rapproche d'un socle 2 termin triangle4_1
        If trg1 = 1 Then
            ' Second neighbour: with the piece snapped, a fixed piece whose Left is exactly 30
            ' more and whose Top is equal touches the piece's d side. That neighbour's g edge is
            ' tested, and couleur 2 or 4 accepts it.
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    'recherche des triangles
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            ' Here only the disabled state is required; there is no Top limit
                            ' relative to socle1 as in the first search.
                            If ctrl2.Enabled = False Then

                                ' The g suffix reads the neighbour's left edge, the one facing
                                ' this piece's right edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                'verifie si rapproche d'un autre triangle
                                If triangle4_1.Left + 30 = ctrl2.Left And triangle4_1.Top = ctrl2.Top Then

                                    'hesitation entre dessous et cote droit, accepte uniquement cote droit
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        chiffre3g = chiffreg
                                        ' trd1 enables row two of form f1, where chiffre3g is
                                        ' paired with chiffre1d.
                                        trd1 = 1 ' precise que le socle1 est rapproche 
                                    Else
                                        'le triangle n'est pas assemble,revient a sa place initiale on zone de triangle
                                        triangle4_1.Top = triangle4_2.Top
                                        triangle4_1.Left = triangle4_2.Left
                                        ' Re-enabling undoes the Enabled = False set at the snap,
                                        ' so the piece can be dragged again from its slot.
                                        triangle4_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        'verifie si rapproche d'un socle 2 terminé triangle4_1
        If trg1 = 1 Then
            ' Third neighbour: a fixed piece exactly 53 px below with the same Left, tested on its
            ' h edge with couleur 1 or 4. In this code 53 is the vertical step between stacked
            ' pieces, as 30 is the horizontal one.
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    'recherche des triangles
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                'verifie si rapproche d'un autre triangle
                                If triangle4_1.Top + 53 = ctrl3.Top And triangle4_1.Left = ctrl3.Left Then

                                    'hesitation entre dessous et cote droit, accepte uniquement cote droit
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()

                                        ' chiffre4h pairs with chiffre1b on row three, and trh1
                                        ' enables that row.
                                        chiffre4h = chiffreh
                                        trh1 = 1 ' precise que le socle1 est rapproche 
                                    Else
                                        'le triangle n'est pas assemble,revient a sa place initiale on zone de triangle
                                        triangle4_1.Top = triangle4_2.Top
                                        triangle4_1.Left = triangle4_2.Left
                                        triangle4_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        'colorie le triangleplace sur la solution
        For h = 1 To 61
            ' Overlap check over odd suffixes 1, 3 and 5. If a disabled piece already sits at
            ' exactly the same Top and Left, the drop is undone. It runs whether or not the snap
            ' succeeded.
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                'recherche des triangles
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' triangle4_1 itself has suffix 1 and is disabled after a snap, so
                            ' without the name test it would always match its own position.
                            If triangle4_1.Top = ctrl4.Top And triangle4_1.Left = (ctrl4.Left) And ctrl4.Name <> "triangle4_1" Then

                                ' Enabled is set both before and after the move. Either way the
                                ' piece ends enabled on triangle4_2's spot, and the handler leaves
                                ' before any form is shown or the counter changes.
                                triangle4_1.Enabled = True

                                triangle4_1.Top = triangle4_2.Top
                                triangle4_1.Left = triangle4_2.Left

                                triangle4_1.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next

            Next
        Next

        ''place le socle1
        If trg1 = 1 Then

            'comptage du triangle 4_1 fonctionne --->passe par entree du nombre reussie   
            f1 = New calculseul

            ' The form is shown first and its fields are filled afterwards on the open form.
            f1.Show()

            ' operation selects the arithmetic: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division, matching the signs written. Any other value leaves the row's operands and
            ' sign untouched.
            If operation = 1 Then

                ' Row one pairs the neighbour's d number with this piece's g number; e.g.
                ' chiffre2d = 7 shows 7 + 1.
                f1.chiffre1.Text = chiffre2d
                f1.chiffre2.Text = chiffre1g
                f1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction, the operand that compares greater goes first, so 7 and 1 show
                ' as 7 - 1 rather than 1 - 7.
                If chiffre2d > chiffre1g Then
                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g
                Else
                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d
                End If
                f1.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int gives 1 or 2 with about
                ' equal odds; e.g. Rnd = 0.7 gives Int(2.4) = 2 and the operands swap. Randomize
                ' reseeds from the system timer first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g
                Else
                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d
                End If
                f1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division also puts the greater operand first, as subtraction does, so 8 and 2
                ' read 8 : 2.
                If chiffre2d > chiffre1g Then
                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g
                Else
                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d
                End If
                f1.signe1.Text = ":"
            End If

            ' Row two is filled only when the right-hand neighbour was found. It follows the same
            ' per-operation rules with chiffre3g and chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    f1.chiffre3.Text = chiffre3g
                    f1.chiffre4.Text = chiffre1d
                    f1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d
                    Else
                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g
                    End If
                    f1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' Each row makes its own draw, so the operand order for multiplication is
                    ' chosen independently per row.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d
                    Else
                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g
                    End If
                    f1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d
                    Else
                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g
                    End If
                    f1.signe2.Text = ":"
                End If

            End If

            ' Row three uses the neighbour below (chiffre4h) against this piece's b number, under
            ' the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    f1.chiffre5.Text = chiffre4h
                    f1.chiffre6.Text = chiffre1b
                    f1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        f1.chiffre5.Text = chiffre4h
                        f1.chiffre6.Text = chiffre1b
                    Else
                        f1.chiffre5.Text = chiffre1b
                        f1.chiffre6.Text = chiffre4h
                    End If
                    f1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f1.chiffre5.Text = chiffre4h
                        f1.chiffre6.Text = chiffre1b
                    Else
                        f1.chiffre5.Text = chiffre1b
                        f1.chiffre6.Text = chiffre4h
                    End If
                    f1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        f1.chiffre5.Text = chiffre4h
                        f1.chiffre6.Text = chiffre1b
                    Else
                        f1.chiffre5.Text = chiffre1b
                        f1.chiffre6.Text = chiffre4h
                    End If
                    f1.signe3.Text = ":"

                End If
            End If

            'si pas assemble triangle2 et/ou triangle3 met des 
            If trd1 = 0 Then
                ' A missing neighbour shows as "/" in both operands and in its answer box, and
                ' that box is disabled.
                f1.chiffre3.Text = "/"
                f1.chiffre4.Text = "/"
                f1.resultat2.Text = "/"
                f1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                f1.chiffre5.Text = "/"
                f1.chiffre6.Text = "/"
                f1.resultat3.Text = "/"
                f1.resultat3.Enabled = False
            End If
            ' With neither extra neighbour only row one exists, so total is also shown as "/" and
            ' disabled.
            If trd1 = 0 And trh1 = 0 Then
                f1.total.Text = "/"
                f1.total.Enabled = False
            End If

            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each operand label of a filled row shows
                ' nombrechiffre followed by " x", e.g. nombrechiffre 3 gives "3 x". The m labels
                ' of absent rows are left as they are.
                f1.m1.Text = nombrechiffre & " x"
                f1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    f1.m3.Text = nombrechiffre & " x"
                    f1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    f1.m5.Text = nombrechiffre & " x"
                    f1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        'verifie si rapproche d'un socle
        If trg1 = 0 Then
            ' Second placement, tried only when the right-side fit failed: the piece goes to the
            ' left of a fixed piece, within 10 px of ctrl.Left - 30 and ctrl.Top. The neighbour's
            ' g edge is tested and couleur 2 or 4 accepts it.
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    'recherche des triangles
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            ' As in the first placement, only fixed pieces above socle1 by more
                            ' than a piece height are candidates.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                'verifie si rapproche d'un autre triangle
                                If triangle4_1.Top - ctrl.Top <= 10 And triangle4_1.Top - ctrl.Top >= -10 And triangle4_1.Left - (ctrl.Left - 30) <= 10 And triangle4_1.Left - (ctrl.Left - 30) >= -10 Then

                                    'hesitation entre cote droit et gauche, accepte uniquement gauche
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre2g pairs with chiffre1d on row one, since the
                                        ' piece's d side now faces the neighbour's g side.
                                        chiffre2g = chiffreg

                                        'place triangle au dessus du triangle
                                        triangle4_1.Top = ctrl.Top 'place le triangle4_1 au niveau de triangle4_2
                                        ' The snap is exact again, at ctrl.Left - 30, so the
                                        ' equality tests below can find further neighbours.
                                        triangle4_1.Left = ctrl.Left - 30

                                        triangle4_1.Enabled = False 'désactive le triangle4_1
                                        trg2 = 1
                                        ' gauche = 1 records a left join; it is not cleared at the
                                        ' start of this handler.
                                        gauche = 1
                                    Else
                                        'le triangle n'est pas assemble,revient a sa place initiale on zone de triangle
                                        triangle4_1.Top = triangle4_2.Top
                                        triangle4_1.Left = triangle4_2.Left

                                        ' A rejected edge ends the handler here, so the third
                                        ' placement is not tried after it.
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next
            Next

            'verifie si rapproche d'un socle 2 termin triangle4_1
            If trg2 = 1 Then
                ' With the piece snapped left, a fixed piece exactly 30 px further left at the
                ' same Top touches its g side. That piece's d edge is tested with couleur 3 or 4
                ' and goes into chiffre3d for row two.
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        'recherche des triangles
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    'verifie si rapproche d'un autre triangle
                                    If triangle4_1.Left - 30 = ctrl2.Left And triangle4_1.Top = ctrl2.Top Then

                                        'hesitation entre cote droit et gauche accepte uniquement cote droit
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            ' trd2 enables row two of form f2.
                                            trd2 = 1 ' precise que le socle2 est rapproche du socle1
                                        Else
                                            'le triangle n'est pas assemble,revient a sa place initiale on zone de triangle
                                            triangle4_1.Top = triangle4_2.Top
                                            triangle4_1.Left = triangle4_2.Left
                                            triangle4_1.Enabled = True
                                            ' Leaving here also skips the overlap check, the form
                                            ' and the counter.
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            'verifie si rapproche d'un socle 3 terminé triangle4_1
            If trg2 = 1 Then
                ' Neighbour exactly 53 px below with the same Left, as in the first placement,
                ' filling chiffre4h for row three when couleur is 1 or 4.
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        'recherche des triangles
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    'verifie si rapproche d'un autre triangle
                                    If triangle4_1.Top + 53 = ctrl3.Top And triangle4_1.Left = ctrl3.Left Then

                                        'verifie le 2 pour savoir si na pas de mauvais emplacement
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1 ' precise que le socle2 est rapproche du socle1
                                        Else
                                            'le triangle n'est pas assemble,revient a sa place initiale on zone de triangle
                                            triangle4_1.Top = triangle4_2.Top
                                            triangle4_1.Left = triangle4_2.Left
                                            triangle4_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next

                    Next
                Next

            End If

            'colorie le triangleplace sur la solution
            For h = 1 To 61
                ' Same exact-overlap test as in the first placement, here checked after the left
                ' snap.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    'recherche des triangles
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle4_1.Top = ctrl4.Top And triangle4_1.Left = (ctrl4.Left) And ctrl4.Name <> "triangle4_1" Then

                                    triangle4_1.Enabled = True

                                    triangle4_1.Top = triangle4_2.Top
                                    triangle4_1.Left = triangle4_2.Left

                                    triangle4_1.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next

            If trg2 = 1 Then

                ' Rows of f2 are chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4h
                ' with chiffre1b, each under the operation rules used for f1.
                f2 = New calculseul
                f2.Show()

                'compte les triangle place verifie
                If operation = 1 Then
                    f2.chiffre1.Text = chiffre2g
                    f2.chiffre2.Text = chiffre1d
                    f2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' For subtraction the greater value comes first, as for f1.
                    If chiffre2g > chiffre1d Then
                        f2.chiffre1.Text = chiffre2g
                        f2.chiffre2.Text = chiffre1d
                    Else
                        f2.chiffre1.Text = chiffre1d
                        f2.chiffre2.Text = chiffre2g
                    End If
                    f2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f2.chiffre1.Text = chiffre2g
                        f2.chiffre2.Text = chiffre1d
                    Else
                        f2.chiffre1.Text = chiffre1d
                        f2.chiffre2.Text = chiffre2g
                    End If
                    f2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        f2.chiffre1.Text = chiffre2g
                        f2.chiffre2.Text = chiffre1d
                    Else
                        f2.chiffre1.Text = chiffre1d
                        f2.chiffre2.Text = chiffre2g
                    End If
                    f2.signe1.Text = ":"
                End If

                ' Row two is filled only when the far-left neighbour was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        f2.chiffre3.Text = chiffre3d
                        f2.chiffre4.Text = chiffre1g
                        f2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            f2.chiffre3.Text = chiffre3d
                            f2.chiffre4.Text = chiffre1g
                        Else
                            f2.chiffre3.Text = chiffre1g
                            f2.chiffre4.Text = chiffre3d
                        End If
                        f2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            f2.chiffre3.Text = chiffre3d
                            f2.chiffre4.Text = chiffre1g
                        Else
                            f2.chiffre3.Text = chiffre1g
                            f2.chiffre4.Text = chiffre3d
                        End If
                        f2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            f2.chiffre3.Text = chiffre3d
                            f2.chiffre4.Text = chiffre1g
                        Else
                            f2.chiffre3.Text = chiffre1g
                            f2.chiffre4.Text = chiffre3d
                        End If
                        f2.signe2.Text = ":"
                    End If

                End If

                'si triangle2 et/ou triangle3  rapproches verifie les 4 premier chiffres si juste 
                If trh2 = 1 Then
                    ' Row three is filled only when the neighbour below was found.
                    If operation = 1 Then
                        f2.chiffre5.Text = chiffre4h
                        f2.chiffre6.Text = chiffre1b
                        f2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            f2.chiffre5.Text = chiffre4h
                            f2.chiffre6.Text = chiffre1b
                        Else
                            f2.chiffre5.Text = chiffre1b
                            f2.chiffre6.Text = chiffre4h
                        End If
                        f2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            f2.chiffre5.Text = chiffre4h
                            f2.chiffre6.Text = chiffre1b
                        Else
                            f2.chiffre5.Text = chiffre1b
                            f2.chiffre6.Text = chiffre4h
                        End If
                        f2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            f2.chiffre5.Text = chiffre4h
                            f2.chiffre6.Text = chiffre1b
                        Else
                            f2.chiffre5.Text = chiffre1b
                            f2.chiffre6.Text = chiffre4h
                        End If
                        f2.signe3.Text = ":"

                    End If
                End If

                'si pas assemble triangle2 et/ou triangle3 met des 
                If trd2 = 0 Then
                    ' Absent rows get "/" and disabled answer boxes, the same as on f1.
                    f2.chiffre3.Text = "/"
                    f2.chiffre4.Text = "/"
                    f2.resultat2.Text = "/"
                    f2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    f2.chiffre5.Text = "/"
                    f2.chiffre6.Text = "/"
                    f2.resultat3.Text = "/"
                    f2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    f2.total.Text = "/"
                    f2.total.Enabled = False
                End If

                ' Multiplier labels follow the same rule as on f1, only for filled rows.
                If chiffremultiple = 1 Then
                    f2.m1.Text = nombrechiffre & " x"
                    f2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        f2.m3.Text = nombrechiffre & " x"
                        f2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        f2.m5.Text = nombrechiffre & " x"
                        f2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        ' Third placement, only when both side placements failed: the piece goes directly above a
        ' fixed piece.
        If trg1 = 0 And trg2 = 0 Then
            'verifie si rapproche d'un socle
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    'recherche des triangles
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            ' The same candidate filter as the first two placements: fixed pieces
                            ' above socle1 by more than a piece height.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                'verifie si rapproche d'un autre triangle
                                If triangle4_1.Top - ctrl.Top + 53 <= 10 And triangle4_1.Top - ctrl.Top + 53 >= -10 And triangle4_1.Left - ctrl.Left <= 10 And triangle4_1.Left - ctrl.Left >= -10 Then

                                    'verifie le 2 pour savoir si na pas de mauvais emplacement
                                    If couleur = 1 Or couleur = 4 Then

                                        ' The test uses triangle4_1.Top - ctrl.Top + 53, so ctrl
                                        ' at Top 200 accepts Top 137 to 157, with Left within 10
                                        ' px of ctrl.Left. The neighbour's h edge is tested and
                                        ' couleur 1 or 4 accepts it.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()

                                        ' chiffre2h is the neighbour's h number, and row one pairs
                                        ' it with chiffre1b.
                                        chiffre2h = chiffreh

                                        'place triangle au dessus du triangle
                                        triangle4_1.Top = ctrl.Top - 53 'place le triangle4_1 au niveau de triangle4_2
                                        ' The piece is placed exactly 53 px above ctrl, so the
                                        ' side checks below can compare with =.
                                        triangle4_1.Left = ctrl.Left

                                        triangle4_1.Enabled = False 'désactive le triangle4_1
                                        ' trg3 gates the side searches and form f3.
                                        trg3 = 1
                                    Else
                                        'le triangle n'est pas assemble,revient a sa place initiale on zone de triangle
                                        triangle4_1.Top = triangle4_2.Top
                                        triangle4_1.Left = triangle4_2.Left

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next
            Next

            'verifie si rapproche d'un socle 2 termin triangle4_1
            If trg3 = 1 Then
                ' Left neighbour at exactly Left - 30 and the same Top, tested on its d edge with
                ' couleur 3 or 4, giving chiffre3d for row two.
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        'recherche des triangles
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    'verifie si rapproche d'un autre triangle
                                    If triangle4_1.Left - 30 = ctrl2.Left And triangle4_1.Top = ctrl2.Top Then

                                        'hesitation entre cote droit et gauche ne valide que le droit
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1 ' precise que le socle2 est rapproche du socle1
                                        Else
                                            'le triangle n'est pas assemble,revient a sa place initiale on zone de triangle
                                            triangle4_1.Top = triangle4_2.Top
                                            triangle4_1.Left = triangle4_2.Left
                                            triangle4_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            'verifie si rapproche d'un socle 3 terminé triangle4_1
            If trg3 = 1 Then
                ' Right neighbour at exactly Left + 30 and the same Top, tested on its g edge with
                ' couleur 2 or 4; a wrong edge undoes the drop and leaves.
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        'recherche des triangles
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    'verifie si rapproche d'un autre triangle
                                    If triangle4_1.Left + 30 = ctrl3.Left And triangle4_1.Top = ctrl3.Top Then

                                        'hesitation entre droit et gauche accepte uniquement a gauche
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()

                                            chiffre3g = chiffreg

                                            trd3 = 1 ' precise que le socle2 est rapproche du socle1
                                        Else
                                            'le triangle n'est pas assemble,revient a sa place initiale on zone de triangle
                                            triangle4_1.Top = triangle4_2.Top
                                            triangle4_1.Left = triangle4_2.Left
                                            triangle4_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next

                    Next
                Next

            End If

            'colorie le triangleplace sur la solution
            For h = 1 To 61
                ' Same exact-overlap test as before, here checked after the snap above a piece.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    'recherche des triangles
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle4_1.Top = ctrl4.Top And triangle4_1.Left = (ctrl4.Left) And ctrl4.Name <> "triangle4_1" Then

                                    triangle4_1.Enabled = True

                                    triangle4_1.Top = triangle4_2.Top
                                    triangle4_1.Left = triangle4_2.Left

                                    triangle4_1.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next

            'compte si triangle de gauche place
            If trg3 = 1 Then

                ' Row one of f3 pairs chiffre2h with chiffre1b, row two pairs chiffre3d with
                ' chiffre1g, and row three is filled only when trh3 is 1.
                f3 = New calculseul
                f3.Show()

                If operation = 1 Then
                    f3.chiffre1.Text = chiffre2h
                    f3.chiffre2.Text = chiffre1b
                    f3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' For subtraction the greater operand goes first, as on f1 and f2.
                    If chiffre2h > chiffre1b Then
                        f3.chiffre1.Text = chiffre2h
                        f3.chiffre2.Text = chiffre1b
                    Else
                        f3.chiffre1.Text = chiffre1b
                        f3.chiffre2.Text = chiffre2h
                    End If
                    f3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f3.chiffre1.Text = chiffre2h
                        f3.chiffre2.Text = chiffre1b
                    Else
                        f3.chiffre1.Text = chiffre1b
                        f3.chiffre2.Text = chiffre2h
                    End If
                    f3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        f3.chiffre1.Text = chiffre2h
                        f3.chiffre2.Text = chiffre1b
                    Else
                        f3.chiffre1.Text = chiffre1b
                        f3.chiffre2.Text = chiffre2h
                    End If
                    f3.signe1.Text = ":"

                End If
                ' Row two is filled only when trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        f3.chiffre3.Text = chiffre3d
                        f3.chiffre4.Text = chiffre1g
                        f3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            f3.chiffre3.Text = chiffre3d
                            f3.chiffre4.Text = chiffre1g
                        Else
                            f3.chiffre3.Text = chiffre1g
                            f3.chiffre4.Text = chiffre3d
                        End If
                        f3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            f3.chiffre3.Text = chiffre3d
                            f3.chiffre4.Text = chiffre1g
                        Else
                            f3.chiffre3.Text = chiffre1g
                            f3.chiffre4.Text = chiffre3d
                        End If
                        f3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            f3.chiffre3.Text = chiffre3d
                            f3.chiffre4.Text = chiffre1g
                        Else
                            f3.chiffre3.Text = chiffre1g
                            f3.chiffre4.Text = chiffre3d
                        End If
                        f3.signe2.Text = ":"
                    End If
                End If

                'si triangle2 et/ou triangle3  rapproches verifie les 4 premier chiffres si juste 
                If trh3 = 1 Then
                    If operation = 1 Then
                        f3.chiffre5.Text = chiffre4h
                        f3.chiffre6.Text = chiffre1b
                        f3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            f3.chiffre5.Text = chiffre4h
                            f3.chiffre6.Text = chiffre1b
                        Else
                            f3.chiffre5.Text = chiffre1b
                            f3.chiffre6.Text = chiffre4h
                        End If
                        f3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            f3.chiffre5.Text = chiffre4h
                            f3.chiffre6.Text = chiffre1b
                        Else
                            f3.chiffre5.Text = chiffre1b
                            f3.chiffre6.Text = chiffre4h
                        End If
                        f3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            f3.chiffre5.Text = chiffre4h
                            f3.chiffre6.Text = chiffre1b
                        Else
                            f3.chiffre5.Text = chiffre1b
                            f3.chiffre6.Text = chiffre4h
                        End If
                        f3.signe3.Text = ":"

                    End If
                End If

                'si pas assemble triangle2 et/ou triangle3 met des 
                If trd3 = 0 Then
                    ' Absent rows get "/" and disabled answer boxes, as on the other forms.
                    f3.chiffre3.Text = "/"
                    f3.chiffre4.Text = "/"
                    f3.resultat2.Text = "/"
                    f3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    f3.chiffre5.Text = "/"
                    f3.chiffre6.Text = "/"
                    f3.resultat3.Text = "/"
                    f3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    f3.total.Text = "/"
                    f3.total.Enabled = False
                End If

                ' Multiplier labels are written only for the rows that are filled.
                If chiffremultiple = 1 Then
                    f3.m1.Text = nombrechiffre & " x"
                    f3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        f3.m3.Text = nombrechiffre & " x"
                        f3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        f3.m5.Text = nombrechiffre & " x"
                        f3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' No placement was accepted and there was no earlier exit, so the piece goes back to
        ' triangle4_2's slot. It stays enabled because nothing disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then 'revient a sa place initiale on zone de triangle
            triangle4_1.Top = triangle4_2.Top
            triangle4_1.Left = triangle4_2.Left
        End If


        ' The counter rises only for an accepted drop that passed every neighbour and overlap
        ' check, since each rejection leaves by Exit Sub before this point. compteur then shows
        ' the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
