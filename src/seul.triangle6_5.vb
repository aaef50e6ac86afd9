' Handles the mouse release on the draggable piece triangle6_5 inside Panel1 of form seul. A right
' click swaps it for triangle6_6. A left release tries to snap it beside a piece already placed on
' the board, or else sends it back to where triangle6_2 sits. Placed pieces are recognised by
' being disabled and by their names, and each edge is checked through couleur_triangle and
' chiffrage, which take a name in couleur1 or chiffre and return couleur or chiffreg, chiffred or
' chiffreh. The first anchor found fixes the position; the other sides are then checked for exact
' neighbours and an already occupied cell is refused. On success a calculseul form opens with one
' operand pair per matched side, and shared state (operation, chiffremultiple, nombrechiffre,
' Timer2, valide, compteurtriangle) links the drop to the rest of the game.
Partial Public Class seul
    Inherits Form


    ''' <summary>
    ''' Runs on every mouse release over triangle6_5. Three anchor searches are tried in a fixed
    ''' order: a placed piece to the left, then one to the right, then one below. A later search
    ''' runs only when the earlier ones found nothing, so at most one calculseul form opens per
    ''' release. Every Exit Sub in the handler also skips the counter update at its end, so a
    ''' rejected drop is never counted.
    ''' </summary>
    Private Sub triangle6_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_5.MouseUpEvent

        ' e.button uses the ActiveX mouse codes: 1 is the left button and 2 the right. A right click
        ' hides this control and shows triangle6_6 above the others, and the placement checks below
        ' do not run for this control.
        If e.button = 2 Then
            triangle6_5.Visible = False
            triangle6_6.Visible = True
            triangle6_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            _mouseDown = False ' on relâche le clic gauche : on arrête de déplacer le triangle
        End If
        '_________________________________________________________________________________________
        ' on vérifie qu'un triangle est passé ou non
        trg1 = 0
        ' The nine flags form three groups. trg1, trg2 and trg3 record which anchor search
        ' succeeded, while the trd and trh flags record whether the side and lower neighbours also
        ' matched. They are not local to this handler and later blocks test them for 0, so they
        ' must be cleared on every release.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        '_________________________________________________________________________________________
        chiffre1g = 8
        ' These are the numbers this piece carries on its g, d and b sides. Each is paired in the
        ' calculseul rows with the touching side of a neighbour: g with a left piece's d side, d
        ' with a right piece's g side, and b with a lower piece's h side.
        chiffre1d = 5
        chiffre1b = 8
        '_________________________________________________________________________________________     
        'on regarde s'il existe un triangle a gauche
        For a = 1 To 61
            ' The anchor search builds every name triangleA_B with A from 1 to 61 and B in 2, 4,
            ' 6, and compares each name against all controls directly inside Panel1. Only even
            ' suffixes are tried, so triangle6_5 (suffix 5) can never be taken as its own anchor.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, which is how this handler marks a piece once
                        ' it has snapped. Its Top must also lie above socle1.Top minus the height
                        ' of triangle1_1, so pieces sitting lower than that line are ignored as
                        ' anchors.
                        If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle" and keeps
                            ' the rest, so for triangle12_4 couleur1 becomes "coul12_4d". The
                            ' trailing d asks couleur_triangle for that piece's right side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called before the distance test, so it runs for
                            ' each disabled piece in range of the socle1 rule, whether or not the
                            ' piece is near the drop point.
                            couleur_triangle()
                            ' The snap window is ±10 on both axes around the spot 30 to the right
                            ' of the anchor. Example: anchor at Left 100, Top 200 and a drop at
                            ' Left 135, Top 195 give 135 - 130 = 5 and 195 - 200 = -5, both inside
                            ' the window, so the piece moves to Left 130, Top 200.
                            If triangle6_5.Top - ctrl.Top <= 10 And triangle6_5.Top - ctrl.Top >= -10 And triangle6_5.Left - (ctrl.Left + 30) <= 10 And triangle6_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' A left anchor's d side is accepted when couleur is 3 or 4. The
                                ' other scans accept 1 or 4 for a g side and 2 or 4 for an h side,
                                ' so 4 is accepted on every side.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the name in chiffre and leaves the d-side
                                    ' number in chiffred. It is copied into chiffre2d, the value
                                    ' row one of the form pairs with chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle6_5.Top = ctrl.Top
                                    triangle6_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. Every neighbour scan
                                    ' in this handler, and the occupancy check further down,
                                    ' relies on that flag.
                                    triangle6_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A near anchor whose colour does not match sends the piece
                                    ' back to triangle6_2's position and ends the handler. No form
                                    ' opens and the counter is not touched.
                                    triangle6_5.Top = triangle6_2.Top
                                    triangle6_5.Left = triangle6_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '_________________________________________________________________________________________
        ' on calcule avec les triangle droit
        If trg1 = 1 Then
            ' on regarde s'il existe un triangle a gauche
            For c = 1 To 61
                ' Once anchored, a right neighbour must sit exactly 30 further right at the same
                ' Top, with no tolerance, because the position was just snapped. This scan does
                ' not apply the socle1 height rule.
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                ' The g suffix reads the neighbour's left side, which touches this
                                ' piece's d side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a piece snapped at Left 130, Top 200 matches a disabled
                                ' piece at Left 160, Top 200.
                                If triangle6_5.Left + 30 = ctrl2.Left And triangle6_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g later pairs with chiffre1d in the second row
                                        ' of the calculseul form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A touching neighbour of the wrong colour undoes the
                                        ' whole drop. The anchor step had already disabled the
                                        ' piece, so Enabled must be set back to True here for it
                                        ' to be dragged again.
                                        triangle6_5.Top = triangle6_2.Top
                                        triangle6_5.Left = triangle6_2.Left
                                        triangle6_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '_________________________________________________________________________________________
        ' on calcule avec les triangle en haut
        If trg1 = 1 Then
            ' on regarde s'il existe un triangle a gauche
            For f = 1 To 61
                ' The lower neighbour must sit exactly 53 further down (Top + 53) at the same
                ' Left. It is read through its h side.
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: a piece at Top 200, Left 130 matches a disabled piece
                                ' at Top 253, Left 130.
                                If triangle6_5.Top + 53 = ctrl3.Top And triangle6_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds the third row, where it is paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' A wrong-coloured lower neighbour is refused the same
                                        ' way: the piece is moved back, re-enabled, and the
                                        ' handler ends.
                                        triangle6_5.Top = triangle6_2.Top
                                        triangle6_5.Left = triangle6_2.Left
                                        triangle6_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '_________________________________________________________________________________________
        'si un triangle est déjà passé on le réactive
        For h = 1 To 61
            ' The occupancy check uses the odd suffixes 1, 3 and 5 and runs whether or not an
            ' anchor was found. Any disabled odd-suffixed piece at exactly this Top and Left means
            ' the cell is already taken, so the drop is undone.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            ' The name test is needed because triangle6_5 has an odd suffix and,
                            ' once snapped, is itself disabled at this very spot. Without the
                            ' test, every successful snap would match itself and be refused.
                            If triangle6_5.Top = ctrl4.Top And triangle6_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle6_5" Then
                                ' The piece returns to triangle6_2's place and is re-enabled so it
                                ' can be dragged again. Exit Sub follows, so no calculseul form
                                ' opens even though trg1 may be 1.
                                triangle6_5.Enabled = True
                                triangle6_5.Top = triangle6_2.Top
                                triangle6_5.Left = triangle6_2.Left
                                triangle6_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '_________________________________________________________________________________________
        'on calcule la première fois avec les trois triangles de gauche
        If trg1 = 1 Then
            ' A new calculseul form is created and shown for every accepted left-anchor drop. Its
            ' boxes are filled after Show, and the rows without a neighbour are marked "/" further
            ' down.
            Dim resultat As calculseul = New calculseul
            resultat.Show()
            ' on vérifie que l'on peut faire avancer le chrono
            Timer2.Enabled = True
            valide.Text = "1"
            ' on vérifie l'opération
            If operation = 1 Then
                resultat.chiffre1.Text = chiffre2d
                resultat.chiffre2.Text = chiffre1g
                resultat.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: with chiffre2d 3 and chiffre1g 8 the test is false, so chiffre1 shows 8
                ' and chiffre2 shows 3. Equal values also take the else branch, which puts this
                ' piece's value first.
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2, each about half the time. That choice decides which factor is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the pair like subtraction, putting the larger value in the first
                ' box. Equal values take the else branch.
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = ":"
            End If
            ' The second row is filled only when a right neighbour matched. It pairs that
            ' neighbour's chiffre3g with this piece's chiffre1d, using the same per-operation
            ' ordering as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    resultat.chiffre3.Text = chiffre3g
                    resultat.chiffre4.Text = chiffre1d
                    resultat.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only when a lower neighbour matched, pairing chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    resultat.chiffre5.Text = chiffre4h
                    resultat.chiffre6.Text = chiffre1b
                    resultat.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                    Else
                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h
                    End If
                    resultat.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                    Else
                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h
                    End If
                    resultat.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                    Else
                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h
                    End If
                    resultat.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both operand boxes, and its answer box
            ' resultat2 is disabled so nothing can be typed there.
            If trd1 = 0 Then
                resultat.chiffre3.Text = "/"
                resultat.chiffre4.Text = "/"
                resultat.resultat2.Text = "/"
                resultat.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                resultat.chiffre5.Text = "/"
                resultat.chiffre6.Text = "/"
                resultat.resultat3.Text = "/"
                resultat.resultat3.Enabled = False
            End If
            ' The total box is disabled only when neither extra row is in use, leaving the form
            ' with the anchor pair alone.
            If trd1 = 0 And trh1 = 0 Then
                resultat.total.Text = "/"
                resultat.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand gets the prefix nombrechiffre followed
            ' by " x". m1 and m2 are always set because row one exists on this path; the others
            ' follow trd1 and trh1. Example: nombrechiffre 3 makes a label read "3 x".
            If chiffremultiple = 1 Then
                resultat.m1.Text = nombrechiffre & " x"
                resultat.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resultat.m3.Text = nombrechiffre & " x"
                    resultat.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resultat.m5.Text = nombrechiffre & " x"
                    resultat.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '_________________________________________________________________________________________
        ' si il n'y a pas de triangle a gauche on regarde s'il y a un triangle a droite
        If trg1 = 0 Then
            ' on regarde s'il existe un triangle a droite
            For a = 1 To 61
                ' The second anchor search runs only when no left anchor was found. Here the piece
                ' is matched as the left neighbour of a placed piece, using the same 61 × 3 names
                ' and the same socle1 height rule.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The g suffix reads the anchor's left side, which touches this
                                ' piece's d side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 to the left of the anchor. Example: anchor
                                ' at Left 160, Top 200 and a drop at Left 125, Top 204 give 125 -
                                ' 130 = -5 and 204 - 200 = 4, so the piece snaps to Left 130, Top
                                ' 200.
                                If triangle6_5.Top - ctrl.Top <= 10 And triangle6_5.Top - ctrl.Top >= -10 And triangle6_5.Left - (ctrl.Left - 30) <= 10 And triangle6_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle6_5.Top = ctrl.Top
                                        triangle6_5.Left = ctrl.Left - 30
                                        triangle6_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch; nothing in this
                                        ' handler reads it.
                                        gauche = 1
                                    Else
                                        ' A wrong-coloured right anchor sends the piece back to
                                        ' triangle6_2 and ends the handler.
                                        triangle6_5.Top = triangle6_2.Top
                                        triangle6_5.Left = triangle6_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then
                ' on regarde s'il existe un triangle a droite
                For c = 1 To 61
                    ' With a right anchor, the remaining side neighbour is the piece exactly 30 to
                    ' the left. It is read through its d side into chiffre3d.
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: after a snap to Left 130, Top 200, a disabled piece
                                    ' at Left 100, Top 200 qualifies.
                                    If triangle6_5.Left - 30 = ctrl2.Left And triangle6_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Because the piece is already disabled by the anchor
                                            ' step, the rejection must re-enable it as well as
                                            ' move it back.
                                            triangle6_5.Top = triangle6_2.Top
                                            triangle6_5.Left = triangle6_2.Left
                                            triangle6_5.Enabled = True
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
                ' on regarde s'il existe un triangle en haut
                For f = 1 To 61
                    ' The lower neighbour follows the same exact rule as in the first branch (Top
                    ' + 53, same Left) and sets trh2.
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle6_5.Top + 53 = ctrl3.Top And triangle6_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle6_5.Top = triangle6_2.Top
                                            triangle6_5.Left = triangle6_2.Left
                                            triangle6_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'si un triangle est déjà passé on le réactive
            For h = 1 To 61
                ' This occupancy check repeats the first branch's check and runs even when trg2
                ' stayed 0. The name test keeps the just-snapped piece from matching itself.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle6_5.Top = ctrl4.Top And triangle6_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle6_5" Then
                                    triangle6_5.Enabled = True
                                    triangle6_5.Top = triangle6_2.Top
                                    triangle6_5.Left = triangle6_2.Left
                                    triangle6_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'on calcule la première fois avec les trois triangles de gauche
            If trg2 = 1 Then
                ' In this branch row one pairs the right anchor's g value chiffre2g with this
                ' piece's chiffre1d.
                Dim resultat As calculseul = New calculseul
                resultat.Show()
                ' on vérifie que l'on peut faire avancer le chrono
                Timer2.Enabled = True
                valide.Text = "1"
                ' on vérifie l'opération
                If operation = 1 Then
                    resultat.chiffre1.Text = chiffre2g
                    resultat.chiffre2.Text = chiffre1d
                    resultat.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        resultat.chiffre1.Text = chiffre2g
                        resultat.chiffre2.Text = chiffre1d
                    Else
                        resultat.chiffre1.Text = chiffre1d
                        resultat.chiffre2.Text = chiffre2g
                    End If
                    resultat.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat.chiffre1.Text = chiffre2g
                        resultat.chiffre2.Text = chiffre1d
                    Else
                        resultat.chiffre1.Text = chiffre1d
                        resultat.chiffre2.Text = chiffre2g
                    End If
                    resultat.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultat.chiffre1.Text = chiffre2g
                        resultat.chiffre2.Text = chiffre1d
                    Else
                        resultat.chiffre1.Text = chiffre1d
                        resultat.chiffre2.Text = chiffre2g
                    End If
                    resultat.signe1.Text = ":"
                End If
                ' Row two pairs the left neighbour's chiffre3d with this piece's chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        resultat.chiffre3.Text = chiffre3d
                        resultat.chiffre4.Text = chiffre1g
                        resultat.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = ":"
                    End If
                End If
                ' Row three pairs the lower neighbour's chiffre4h with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                        resultat.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = ":"
                    End If
                End If
                ' Unused rows are marked and disabled here exactly as in the first branch.
                If trd2 = 0 Then
                    resultat.chiffre3.Text = "/"
                    resultat.chiffre4.Text = "/"
                    resultat.resultat2.Text = "/"
                    resultat.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    resultat.chiffre5.Text = "/"
                    resultat.chiffre6.Text = "/"
                    resultat.resultat3.Text = "/"
                    resultat.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    resultat.total.Text = "/"
                    resultat.total.Enabled = False
                End If
                ' The prefix labels follow trd2 and trh2 instead of the first branch's flags.
                If chiffremultiple = 1 Then
                    resultat.m1.Text = nombrechiffre & " x"
                    resultat.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resultat.m3.Text = nombrechiffre & " x"
                        resultat.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resultat.m5.Text = nombrechiffre & " x"
                        resultat.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '_________________________________________________________________________________________
        ' si il n'y a pas de triangle a gauche ou a droite on regarde s'il y a un triangle en haut
        If trg1 = 0 And trg2 = 0 Then
            ' The third anchor search runs only when neither side anchor matched. The piece is
            ' matched as sitting on top of a placed piece and reads that piece's h side, which
            ' touches this piece's b side.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The window is centred on ctrl.Top - 53. Example: anchor at Top
                                ' 200, Left 130 and a drop at Top 150, Left 134 give 150 - 200 +
                                ' 53 = 3 and 134 - 130 = 4, so the piece snaps to Top 147, Left
                                ' 130.
                                If triangle6_5.Top - ctrl.Top + 53 <= 10 And triangle6_5.Top - ctrl.Top + 53 >= -10 And triangle6_5.Left - ctrl.Left <= 10 And triangle6_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h pairs with chiffre1b in row one of the form.
                                        chiffre2h = chiffreh
                                        triangle6_5.Top = ctrl.Top - 53
                                        triangle6_5.Left = ctrl.Left
                                        triangle6_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A wrong-coloured piece underneath sends this piece back
                                        ' to triangle6_2 and ends the handler.
                                        triangle6_5.Top = triangle6_2.Top
                                        triangle6_5.Left = triangle6_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                ' on regarde s'il existe un triangle a droite
                For c = 1 To 61
                    ' Once anchored on top, a left neighbour exactly 30 to the left is read
                    ' through its d side into chiffre3d and sets trd3.
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle6_5.Left - 30 = ctrl2.Left And triangle6_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle6_5.Top = triangle6_2.Top
                                            triangle6_5.Left = triangle6_2.Left
                                            triangle6_5.Enabled = True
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
                ' on regarde s'il existe un triangle a gauche
                For f = 1 To 61
                    ' A right neighbour exactly 30 to the right is then checked through its g
                    ' side. When its colour is accepted, it stores chiffre3g and also sets trd3.
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle6_5.Left + 30 = ctrl3.Left And triangle6_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle6_5.Top = triangle6_2.Top
                                            triangle6_5.Left = triangle6_2.Left
                                            triangle6_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'si un triangle est déjà passé on le réactive
            For h = 1 To 61
                ' The same occupancy check runs for this branch, refusing the drop when another
                ' odd-suffixed placed piece already sits at this spot.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle6_5.Top = ctrl4.Top And triangle6_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle6_5" Then
                                    triangle6_5.Enabled = True
                                    triangle6_5.Top = triangle6_2.Top
                                    triangle6_5.Left = triangle6_2.Left
                                    triangle6_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'on calcule la première fois avec les trois triangles de gauche
            If trg3 = 1 Then
                ' In this branch row one pairs the lower anchor's chiffre2h with this piece's
                ' chiffre1b.
                Dim resultat As calculseul = New calculseul
                resultat.Show()
                ' on vérifie que l'on peut faire avancer le chrono
                Timer2.Enabled = True
                valide.Text = "1"
                ' on vérifie l'opération
                If operation = 1 Then
                    resultat.chiffre1.Text = chiffre2h
                    resultat.chiffre2.Text = chiffre1b
                    resultat.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        resultat.chiffre1.Text = chiffre2h
                        resultat.chiffre2.Text = chiffre1b
                    Else
                        resultat.chiffre1.Text = chiffre1b
                        resultat.chiffre2.Text = chiffre2h
                    End If
                    resultat.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat.chiffre1.Text = chiffre2h
                        resultat.chiffre2.Text = chiffre1b
                    Else
                        resultat.chiffre1.Text = chiffre1b
                        resultat.chiffre2.Text = chiffre2h
                    End If
                    resultat.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        resultat.chiffre1.Text = chiffre2h
                        resultat.chiffre2.Text = chiffre1b
                    Else
                        resultat.chiffre1.Text = chiffre1b
                        resultat.chiffre2.Text = chiffre2h
                    End If
                    resultat.signe1.Text = ":"
                End If
                ' Row two uses chiffre3d against chiffre1g when trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        resultat.chiffre3.Text = chiffre3d
                        resultat.chiffre4.Text = chiffre1g
                        resultat.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                        resultat.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = ":"
                    End If
                End If
                ' A branch without a side match shows "/" in row two and disables resultat2.
                If trd3 = 0 Then
                    resultat.chiffre3.Text = "/"
                    resultat.chiffre4.Text = "/"
                    resultat.resultat2.Text = "/"
                    resultat.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resultat.chiffre5.Text = "/"
                    resultat.chiffre6.Text = "/"
                    resultat.resultat3.Text = "/"
                    resultat.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    resultat.total.Text = "/"
                    resultat.total.Enabled = False
                End If
                ' The prefix labels here follow trd3 and trh3.
                If chiffremultiple = 1 Then
                    resultat.m1.Text = nombrechiffre & " x"
                    resultat.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resultat.m3.Text = nombrechiffre & " x"
                        resultat.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resultat.m5.Text = nombrechiffre & " x"
                        resultat.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '_________________________________________________________________________________________
        ' si aucun triangle reste vu dans la pioche on clique dessus
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' When no anchor matched in any search, the piece goes back to triangle6_2's position.
            ' It stays enabled, since only a snap disables it.
            triangle6_5.Top = triangle6_2.Top
            triangle6_5.Left = triangle6_2.Left
        End If
        ' compteurtriangle counts accepted drops and is shown in compteur. Rejected drops leave
        ' through an Exit Sub before reaching this point, so they are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        '_________________________________________________________________________________________
    End Sub

End Class
