' Handles the release of the draggable piece triangle44_6 on the Panel1 board. A right click sends
' it home, and a left-button release tries to snap it onto an already placed piece in one of three
' ways, in order of preference: beside it on the right, beside it on the left, or below it. Each
' attempt checks the colour of the anchor's touching edge and of up to two more placed neighbours
' by setting couleur1, calling couleur_triangle and testing couleur. It reads each neighbour's
' number by setting chiffre, calling chiffrage and taking chiffred, chiffreg or chiffreb. A wrong
' colour or an occupied cell moves the piece back onto triangle44_1's position and leaves the
' handler. A successful snap opens a calculseul window with one operation per matched edge and
' adds one to the placed-piece counter.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs once per button release. Button 2 is handled as a right click and 1 as the left button;
    ''' any other button value skips both of these and still runs the whole placement search below.
    ''' </summary>
    Private Sub triangle44_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_6.MouseUpEvent
        If e.button = 2 Then 'Clic droit

            ' The handler leaves here, so none of the placement checks below run for triangle44_6
            ' after it has been hidden.
            triangle44_6.Visible = False
            ' triangle44_1 serves as the piece's home slot: every rejected drop in this handler
            ' copies triangle44_1's Top and Left onto triangle44_6, and a right click shows and
            ' raises triangle44_1 instead.
            triangle44_1.Visible = True
            triangle44_1.BringToFront()
            Exit Sub

        End If

        ' Only the left button clears the drag state; after a right click the handler has already
        ' left, and other buttons leave _mouseDown as it was.
        If e.button = 1 Then _mouseDown = False
        ' At most one calculator is created per release, because the second attempt runs only when
        ' trg1 is 0 and the third only when trg1 and trg2 are both 0.
        Dim cell1 As calculseul, cell2 As calculseul, cell3 As calculseul

        ' trgN marks that attempt N snapped the piece onto an anchor, and trdN and trhN mark that
        ' a second or third neighbour edge matched. These values live outside the method, so they
        ' must be cleared on every release; otherwise a match from an earlier drop would open a
        ' calculator now.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the dropped piece's own edge numbers. 2 (chiffre1g) is paired with chiffre2d
        ' or chiffre3d, 6 (chiffre1d) with chiffre2g, chiffre3g or chiffre4g, and 3 (chiffre1h)
        ' with chiffre2b or chiffre4b when a calculator is filled.
        chiffre1g = 2
        chiffre1d = 6
        chiffre1h = 3

        ' First attempt: find a placed anchor such that triangle44_6 lies within 10 pixels of the
        ' spot 30 pixels right of it at the same height. Only names with a first index from 1 to
        ' 61 and an odd second index (1, 3 or 5) are tried, and each name is matched by walking
        ' every control in Panel1.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls 'On recherche le triangle à gauche 
                    If ctrl.Name = triangle Then
                        ' A placed piece is recognised by Enabled = False, the same mark this
                        ' handler puts on triangle44_6 when it snaps. The height test only accepts
                        ' a piece whose Top is above socle1's Top minus one piece height, so a
                        ' piece dropped at or below that line is never snapped here.
                        If ctrl.Enabled = False And triangle44_6.Top < socle1.Top - triangle1_1.Height Then 'le triangle doit être placé sur les 18 premiers
                            ' Mid from position 9 drops the 8-letter prefix "triangle", so an
                            ' anchor named triangle12_3 gives couleur1 = "coul12_3d"; the length
                            ' 12 only needs to be long enough to keep the rest of the name.
                            ' couleur1 must be set before couleur_triangle is called, because
                            ' couleur is tested right after that call.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d" 'pour trouver quel chiffre
                            couleur_triangle()
                            ' Example: an anchor at Top 100 and Left 200 has a target Left of 230,
                            ' so it accepts a drop with Top 90 to 110 and Left 220 to 240.
                            If (triangle44_6.Top - ctrl.Top <= 10 And triangle44_6.Top - ctrl.Top >= -10) And (triangle44_6.Left - (ctrl.Left + 30) <= 10 And triangle44_6.Left - (ctrl.Left + 30) >= -10) Then 'champs de recherche a gauche du triangle recherché
                                ' Any colour code from 1 to 4 accepts a piece on this side. Any
                                ' other value sends the piece home at once; Enabled is not
                                ' touched, because nothing has been snapped yet.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage gets the same key as couleur_triangle, and the
                                    ' anchor's number is read back from chiffred right after the
                                    ' call.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d" 'pour trouver quel chiffre
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The exact snap matters: the neighbour searches below compare
                                    ' positions with = and no tolerance, so they find a piece only
                                    ' when triangle44_6 sits exactly 30 pixels across from it or
                                    ' 53 pixels below it.
                                    triangle44_6.Top = ctrl.Top 'a la bonne place
                                    triangle44_6.Left = ctrl.Left + 30
                                    triangle44_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The drop is rejected before any flag is set, so neither the
                                    ' counter nor a calculator is touched.
                                    triangle44_6.Top = triangle44_1.Top 'a la bonne place
                                    triangle44_6.Left = triangle44_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If

                    End If
                Next
            Next b
        Next a

        ' Second check of attempt one: a placed piece exactly 30 pixels right of the snapped piece
        ' must have colour 1 or 4 on its 'g' key. If there is no such piece, trd1 simply stays 0;
        ' only a neighbour that is present with the wrong colour sends the piece back.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    'On va essayer avec le chiffre d'à côté

                    For Each ctrl2 In Panel1.Controls 'on recherche le 2ème triangle lui aussi
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g" 'pour trouver quel chiffre
                                couleur_triangle()
                                ' Example: triangle44_6 snapped to Top 100 and Left 230 matches
                                ' only a placed piece at Top 100 and Left 260.
                                If triangle44_6.Left + 30 = ctrl2.Left And triangle44_6.Top = ctrl2.Top Then 'si c'est le bon

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g" 'pour trouver quel chiffre
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle44_6.Top = triangle44_1.Top 'a la bonne place
                                        triangle44_6.Left = triangle44_1.Left
                                        ' The snap had disabled triangle44_6, so its enabled state
                                        ' is restored before it goes home; otherwise the returned
                                        ' piece would still carry the placed mark.
                                        triangle44_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next d
            Next c
        End If

        ' Third check of attempt one: a placed piece exactly 53 pixels above, at the same Left,
        ' must have colour 2 or 4 on its 'b' key. Its number is stored in chiffre4b, and trh1 is
        ' set.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    'On va essayer avec le chiffre d'en dessous

                    For Each ctrl3 In Panel1.Controls 'on recherche le 2ème triangle lui aussi
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b" 'pour trouver quel chiffre
                                couleur_triangle()
                                ' Example: triangle44_6 at Top 153 matches a piece at Top 100; a
                                ' gap of 52 or 54 pixels matches nothing.
                                If (triangle44_6.Top - 53) = ctrl3.Top And triangle44_6.Left = ctrl3.Left Then 'si c'est le bon
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b" 'pour trouver quel chiffre
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle44_6.Top = triangle44_1.Top 'a la bonne place
                                        triangle44_6.Left = triangle44_1.Left
                                        triangle44_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next g
            Next f
        End If

        ' Overlap check: a placed control named triangle<1..61>_<2, 4 or 6> at exactly the same
        ' Top and Left means the cell is already taken. triangle44_6 has an even index and, once
        ' it is disabled, would match its own position, so its own name is excluded. This check
        ' runs even when attempt one did not snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2       'La dernière colonne ne contient aucune cellule active (i<=6) mais les colonnes sont paires
                triangle4 = "triangle" & h & "_" & i
                'On vérifie qu'il n'y a pas un double triangle déposé sur la même case

                For Each ctrl4 In Panel1.Controls 'on recherche s'il y a un triangle posé sur un autre
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle44_6.Top = ctrl4.Top And triangle44_6.Left = ctrl4.Left And ctrl4.Name <> "triangle44_6" Then 'si c'est le bon
                                ' Both the snap's disabled mark and the position are undone before
                                ' leaving, so no counter change follows.
                                triangle44_6.Enabled = True
                                triangle44_6.Top = triangle44_1.Top
                                triangle44_6.Left = triangle44_1.Left
                                triangle44_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next i
        Next h

        ' Only a snapped first attempt reaches this point. The window is shown first and then
        ' filled, and the operation code decides the sign and the order of the operands.
        If trg1 = 1 Then
            cell1 = New calculseul 'On crée une calculette pour l'établissement des triangles
            cell1.Show()
            ' Addition keeps the anchor's number first. Subtraction and division put the larger
            ' number first, and on a tie the Else branch puts this piece's own number first.
            ' Example: operation 2 with chiffre2d = 4 and chiffre1g = 2 shows 4 - 2; with
            ' chiffre2d = 1 it shows 2 - 1. An operation value outside 1 to 4 fills none of these
            ' fields.
            If operation = 1 Then
                cell1.chiffre1.Text = chiffre2d
                cell1.chiffre2.Text = chiffre1g
                cell1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    cell1.chiffre1.Text = chiffre2d
                    cell1.chiffre2.Text = chiffre1g
                Else
                    cell1.chiffre1.Text = chiffre1g
                    cell1.chiffre2.Text = chiffre2d
                End If
                cell1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize with no argument reseeds Rnd from the system timer just before each
                ' draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example, Rnd 0.7 gives 2.4, so mul = 2 and this piece's number goes
                ' first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    cell1.chiffre1.Text = chiffre2d
                    cell1.chiffre2.Text = chiffre1g
                Else
                    cell1.chiffre1.Text = chiffre1g
                    cell1.chiffre2.Text = chiffre2d
                End If
                cell1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    cell1.chiffre1.Text = chiffre2d
                    cell1.chiffre2.Text = chiffre1g
                Else
                    cell1.chiffre1.Text = chiffre1g
                    cell1.chiffre2.Text = chiffre2d
                End If
                cell1.signe1.Text = ":"
            End If
            ' The right-hand neighbour's chiffre3g is paired with this piece's 6 by the same
            ' ordering rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    cell1.chiffre3.Text = chiffre3g
                    cell1.chiffre4.Text = chiffre1d
                    cell1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        cell1.chiffre3.Text = chiffre3g
                        cell1.chiffre4.Text = chiffre1d
                    Else
                        cell1.chiffre3.Text = chiffre1d
                        cell1.chiffre4.Text = chiffre3g
                    End If
                    cell1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' mul is drawn again for each slot, so the three products of one calculator
                    ' can be ordered differently.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cell1.chiffre3.Text = chiffre3g
                        cell1.chiffre4.Text = chiffre1d
                    Else
                        cell1.chiffre3.Text = chiffre1d
                        cell1.chiffre4.Text = chiffre3g
                    End If
                    cell1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        cell1.chiffre3.Text = chiffre3g
                        cell1.chiffre4.Text = chiffre1d
                    Else
                        cell1.chiffre3.Text = chiffre1d
                        cell1.chiffre4.Text = chiffre3g
                    End If
                    cell1.signe2.Text = ":"
                End If
            End If
            ' The upper neighbour's chiffre4b is paired with this piece's 3.
            If trh1 = 1 Then
                If operation = 1 Then
                    cell1.chiffre5.Text = chiffre4b
                    cell1.chiffre6.Text = chiffre1h
                    cell1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        cell1.chiffre5.Text = chiffre4b
                        cell1.chiffre6.Text = chiffre1h
                    Else
                        cell1.chiffre5.Text = chiffre1h
                        cell1.chiffre6.Text = chiffre4b
                    End If
                    cell1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cell1.chiffre5.Text = chiffre4b
                        cell1.chiffre6.Text = chiffre1h
                    Else
                        cell1.chiffre5.Text = chiffre1h
                        cell1.chiffre6.Text = chiffre4b
                    End If
                    cell1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        cell1.chiffre5.Text = chiffre4b
                        cell1.chiffre6.Text = chiffre1h
                    Else
                        cell1.chiffre5.Text = chiffre1h
                        cell1.chiffre6.Text = chiffre4b
                    End If
                    cell1.signe3.Text = ":"
                End If
            End If

            ' Slots whose neighbour was not found get "/" and a disabled result box, so only
            ' matched edges can be answered.
            If trd1 = 0 Then
                cell1.chiffre3.Text = "/"
                cell1.chiffre4.Text = "/"
                cell1.resultat2.Text = "/"
                cell1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                cell1.chiffre5.Text = "/"
                cell1.chiffre6.Text = "/"
                cell1.resultat3.Text = "/"
                cell1.resultat3.Enabled = False
            End If
            ' With neither extra neighbour, only the first operation remains, and the total box is
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                cell1.total.Text = "/"
                cell1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand label gets nombrechiffre followed by
            ' " x"; for example, nombrechiffre 3 gives "3 x". m3 to m6 are labelled only for
            ' neighbours that matched.
            If chiffremultiple = 1 Then
                cell1.m1.Text = nombrechiffre & " x"
                cell1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    cell1.m3.Text = nombrechiffre & " x"
                    cell1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    cell1.m5.Text = nombrechiffre & " x"
                    cell1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt: the anchor must lie on the right of the drop. The target Left is
        ' therefore the anchor's Left minus 30, and the anchor's 'g' key must have colour 1 or 4.
        If trg1 = 0 Then 'Si le triangle n'est pas comptabilisé comme placée à gauche, alors on l'essaye à droite
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls 'On recherche le triangle à gauche 
                        If ctrl.Name = triangle Then
                            ' The same height limit as in the first attempt applies.
                            If ctrl.Enabled = False And triangle44_6.Top < socle1.Top - triangle1_1.Height Then 'le triangle doit être placé sur les 18 premiers
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g" 'pour trouver quel chiffre
                                couleur_triangle()
                                ' Example: an anchor at Left 260 accepts a drop with Left 220 to
                                ' 240, and the piece snaps to Left 230.
                                If (triangle44_6.Top - ctrl.Top <= 10 And triangle44_6.Top - ctrl.Top >= -10) And (triangle44_6.Left - (ctrl.Left - 30) <= 10 And triangle44_6.Left - (ctrl.Left - 30) >= -10) Then 'champs de recherche a gauche du triangle recherché
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g" 'pour trouver quel chiffre
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle44_6.Top = ctrl.Top 'a la bonne place
                                        triangle44_6.Left = ctrl.Left - 30
                                        triangle44_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle44_6.Top = triangle44_1.Top 'a la bonne place
                                        triangle44_6.Left = triangle44_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next b
            Next a

            ' With the piece snapped, a placed piece exactly 30 pixels to its left is checked
            ' through its 'd' key. Any colour from 1 to 4 is accepted, and its number goes to
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        'On va essayer avec le chiffre d'à côté

                        For Each ctrl2 In Panel1.Controls 'on recherche le 2ème triangle lui aussi
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d" 'pour trouver quel chiffre
                                    couleur_triangle()
                                    If (triangle44_6.Left - 30) = ctrl2.Left And triangle44_6.Top = ctrl2.Top Then 'si c'est le bon
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d" 'pour trouver quel chiffre
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Any other colour undoes the snap, re-enables the
                                            ' piece and leaves before the overlap check and the
                                            ' counter.
                                            triangle44_6.Top = triangle44_1.Top 'a la bonne place
                                            triangle44_6.Left = triangle44_1.Left
                                            triangle44_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If

            ' The piece above, 53 pixels higher at the same Left, is checked as in the first
            ' attempt. It fills the same chiffre4b, but here trh2 is the flag set.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        'On va essayer avec le chiffre d'en dessous

                        For Each ctrl3 In Panel1.Controls 'on recherche le 2ème triangle lui aussi
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b" 'pour trouver quel chiffre
                                    couleur_triangle()
                                    If (triangle44_6.Top - 53) = ctrl3.Top And triangle44_6.Left = ctrl3.Left Then 'si c'est le bon
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b" 'pour trouver quel chiffre
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle44_6.Top = triangle44_1.Top 'a la bonne place
                                            triangle44_6.Left = triangle44_1.Left
                                            triangle44_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If

            ' This overlap check runs only inside this branch, after the first attempt failed to
            ' snap and the first overlap check found nothing.
            For h = 1 To 61
                For i = 2 To 6 Step 2       'La dernière colonne ne contient aucune cellule active (i<=6) mais les colonnes sont paires
                    triangle4 = "triangle" & h & "_" & i
                    'On vérifie qu'il n'y a pas un double triangle déposé sur la même case

                    For Each ctrl4 In Panel1.Controls 'on recherche s'il y a un triangle posé sur un autre
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_6.Top = ctrl4.Top And triangle44_6.Left = ctrl4.Left And ctrl4.Name <> "triangle44_6" Then 'si c'est le bon
                                    triangle44_6.Enabled = True
                                    triangle44_6.Top = triangle44_1.Top
                                    triangle44_6.Left = triangle44_1.Left
                                    triangle44_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h

            ' In this calculator the anchor's chiffre2g is paired with this piece's 6 (chiffre1d),
            ' the left neighbour's chiffre3d with 2 (chiffre1g), and the upper neighbour's
            ' chiffre4b with 3 (chiffre1h).
            If trg2 = 1 Then
                cell2 = New calculseul 'On crée une calculette pour l'établissement des triangles
                cell2.Show()
                If operation = 1 Then
                    cell2.chiffre1.Text = chiffre2g
                    cell2.chiffre2.Text = chiffre1d
                    cell2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 5 and chiffre1d = 6 gives 6 - 5 or 6 : 5, since the
                    ' larger value goes first.
                    If chiffre2g > chiffre1d Then
                        cell2.chiffre1.Text = chiffre2g
                        cell2.chiffre2.Text = chiffre1d
                    Else
                        cell2.chiffre1.Text = chiffre1d
                        cell2.chiffre2.Text = chiffre2g
                    End If
                    cell2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cell2.chiffre1.Text = chiffre2g
                        cell2.chiffre2.Text = chiffre1d
                    Else
                        cell2.chiffre1.Text = chiffre1d
                        cell2.chiffre2.Text = chiffre2g
                    End If
                    cell2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        cell2.chiffre1.Text = chiffre2g
                        cell2.chiffre2.Text = chiffre1d
                    Else
                        cell2.chiffre1.Text = chiffre1d
                        cell2.chiffre2.Text = chiffre2g
                    End If
                    cell2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        cell2.chiffre3.Text = chiffre3d
                        cell2.chiffre4.Text = chiffre1g
                        cell2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cell2.chiffre3.Text = chiffre3d
                            cell2.chiffre4.Text = chiffre1g
                        Else
                            cell2.chiffre3.Text = chiffre1g
                            cell2.chiffre4.Text = chiffre3d
                        End If
                        cell2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cell2.chiffre3.Text = chiffre3d
                            cell2.chiffre4.Text = chiffre1g
                        Else
                            cell2.chiffre3.Text = chiffre1g
                            cell2.chiffre4.Text = chiffre3d
                        End If
                        cell2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cell2.chiffre3.Text = chiffre3d
                            cell2.chiffre4.Text = chiffre1g
                        Else
                            cell2.chiffre3.Text = chiffre1g
                            cell2.chiffre4.Text = chiffre3d
                        End If
                        cell2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        cell2.chiffre5.Text = chiffre4b
                        cell2.chiffre6.Text = chiffre1h
                        cell2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            cell2.chiffre5.Text = chiffre4b
                            cell2.chiffre6.Text = chiffre1h
                        Else
                            cell2.chiffre5.Text = chiffre1h
                            cell2.chiffre6.Text = chiffre4b
                        End If
                        cell2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cell2.chiffre5.Text = chiffre4b
                            cell2.chiffre6.Text = chiffre1h
                        Else
                            cell2.chiffre5.Text = chiffre1h
                            cell2.chiffre6.Text = chiffre4b
                        End If
                        cell2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            cell2.chiffre5.Text = chiffre4b
                            cell2.chiffre6.Text = chiffre1h
                        Else
                            cell2.chiffre5.Text = chiffre1h
                            cell2.chiffre6.Text = chiffre4b
                        End If
                        cell2.signe3.Text = ":"
                    End If
                End If

                ' Unmatched slots are blanked with "/" exactly as in the first calculator.
                If trd2 = 0 Then
                    cell2.chiffre3.Text = "/"
                    cell2.chiffre4.Text = "/"
                    cell2.resultat2.Text = "/"
                    cell2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    cell2.chiffre5.Text = "/"
                    cell2.chiffre6.Text = "/"
                    cell2.resultat3.Text = "/"
                    cell2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    cell2.total.Text = "/"
                    cell2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    cell2.m1.Text = nombrechiffre & " x"
                    cell2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        cell2.m3.Text = nombrechiffre & " x"
                        cell2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        cell2.m5.Text = nombrechiffre & " x"
                        cell2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt: the drop must be within 10 pixels of the spot 53 pixels below an anchor
        ' at the same Left. The anchor is checked through its 'b' key and must have colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then ' Si le triangle n'a pas été recalculer à droite ou à gauche alors on l'essaye en haut, si on essaye en bas

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls 'On recherche le triangle à gauche 
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle44_6.Top < socle1.Top - triangle1_1.Height Then 'le triangle doit être placé sur les 18 premiers
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b" 'pour trouver quel chiffre
                                couleur_triangle()
                                ' Example: an anchor at Top 100 accepts a piece whose Top is from
                                ' 143 to 163, and the piece snaps to Top 153.
                                If (triangle44_6.Top - ctrl.Top - 53 <= 10 And triangle44_6.Top - ctrl.Top - 53 >= -10) And (triangle44_6.Left - ctrl.Left <= 10 And triangle44_6.Left - ctrl.Left >= -10) Then 'champs de recherche a gauche du triangle recherché
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b" 'pour trouver quel chiffre
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle44_6.Top = ctrl.Top + 53 'a la bonne place
                                        triangle44_6.Left = ctrl.Left
                                        triangle44_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle44_6.Top = triangle44_1.Top 'a la bonne place
                                        triangle44_6.Left = triangle44_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next b
            Next a

            ' The neighbour exactly 30 pixels to the left of the snapped piece is checked as in
            ' the second attempt, setting chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        'On va essayer avec le chiffre d'à côté

                        For Each ctrl2 In Panel1.Controls 'on recherche le 2ème triangle lui aussi
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d" 'pour trouver quel chiffre
                                    couleur_triangle()
                                    If (triangle44_6.Left - 30) = ctrl2.Left And triangle44_6.Top = ctrl2.Top Then 'si c'est le bon
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d" 'pour trouver quel chiffre
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle44_6.Top = triangle44_1.Top 'a la bonne place
                                            triangle44_6.Left = triangle44_1.Left
                                            triangle44_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If

            ' Here the third slot is the neighbour exactly 30 pixels to the right, read through
            ' its 'g' key (colour 1 or 4) into chiffre4g. In this attempt trh3 therefore marks a
            ' right-hand neighbour, not a piece above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls 'on recherche le 2ème triangle lui aussi
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g" 'pour trouver quel chiffre
                                    couleur_triangle()
                                    If (triangle44_6.Left + 30) = ctrl3.Left And triangle44_6.Top = ctrl3.Top Then 'si c'est le bon
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g" 'pour trouver quel chiffre
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle44_6.Top = triangle44_1.Top 'a la bonne place
                                            triangle44_6.Left = triangle44_1.Left
                                            triangle44_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If

            ' This overlap check belongs to the third attempt and rejects a cell that an
            ' even-indexed placed piece already holds.
            For h = 1 To 61
                For i = 2 To 6 Step 2       'La dernière colonne ne contient aucune cellule active (i<=6) mais les colonnes sont paires
                    triangle4 = "triangle" & h & "_" & i
                    'On vérifie qu'il n'y a pas un double triangle déposé sur la même case

                    For Each ctrl4 In Panel1.Controls 'on recherche s'il y a un triangle posé sur un autre
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_6.Top = ctrl4.Top And triangle44_6.Left = ctrl4.Left And ctrl4.Name <> "triangle44_6" Then 'si c'est le bon
                                    triangle44_6.Enabled = True
                                    triangle44_6.Top = triangle44_1.Top
                                    triangle44_6.Left = triangle44_1.Left
                                    triangle44_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h

            ' In this calculator chiffre2b is paired with 3 (chiffre1h), chiffre3d with 2
            ' (chiffre1g), and chiffre4g with 6 (chiffre1d).
            If trg3 = 1 Then
                cell3 = New calculseul 'On crée une calculette pour l'établissement des triangles
                cell3.Show()
                If operation = 1 Then
                    cell3.chiffre1.Text = chiffre2b
                    cell3.chiffre2.Text = chiffre1h
                    cell3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        cell3.chiffre1.Text = chiffre2b
                        cell3.chiffre2.Text = chiffre1h
                    Else
                        cell3.chiffre1.Text = chiffre1h
                        cell3.chiffre2.Text = chiffre2b
                    End If
                    cell3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cell3.chiffre1.Text = chiffre2b
                        cell3.chiffre2.Text = chiffre1h
                    Else
                        cell3.chiffre1.Text = chiffre1h
                        cell3.chiffre2.Text = chiffre2b
                    End If
                    cell3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        cell3.chiffre1.Text = chiffre2b
                        cell3.chiffre2.Text = chiffre1h
                    Else
                        cell3.chiffre1.Text = chiffre1h
                        cell3.chiffre2.Text = chiffre2b
                    End If
                    cell3.signe1.Text = ":"
                End If
                ' The left neighbour's operation uses the same ordering as in the other
                ' calculators.
                If trd3 = 1 Then
                    If operation = 1 Then
                        cell3.chiffre3.Text = chiffre3d
                        cell3.chiffre4.Text = chiffre1g
                        cell3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cell3.chiffre3.Text = chiffre3d
                            cell3.chiffre4.Text = chiffre1g
                        Else
                            cell3.chiffre3.Text = chiffre1g
                            cell3.chiffre4.Text = chiffre3d
                        End If
                        cell3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cell3.chiffre3.Text = chiffre3d
                            cell3.chiffre4.Text = chiffre1g
                        Else
                            cell3.chiffre3.Text = chiffre1g
                            cell3.chiffre4.Text = chiffre3d
                        End If
                        cell3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cell3.chiffre3.Text = chiffre3d
                            cell3.chiffre4.Text = chiffre1g
                        Else
                            cell3.chiffre3.Text = chiffre1g
                            cell3.chiffre4.Text = chiffre3d
                        End If
                        cell3.signe2.Text = ":"
                    End If
                End If
                ' The right neighbour's chiffre4g fills the third slot.
                If trh3 = 1 Then
                    If operation = 1 Then
                        cell3.chiffre5.Text = chiffre4g
                        cell3.chiffre6.Text = chiffre1d
                        cell3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            cell3.chiffre5.Text = chiffre4g
                            cell3.chiffre6.Text = chiffre1d
                        Else
                            cell3.chiffre5.Text = chiffre1d
                            cell3.chiffre6.Text = chiffre4g
                        End If
                        cell3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cell3.chiffre5.Text = chiffre4g
                            cell3.chiffre6.Text = chiffre1d
                        Else
                            cell3.chiffre5.Text = chiffre1d
                            cell3.chiffre6.Text = chiffre4g
                        End If
                        cell3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            cell3.chiffre5.Text = chiffre4g
                            cell3.chiffre6.Text = chiffre1d
                        Else
                            cell3.chiffre5.Text = chiffre1d
                            cell3.chiffre6.Text = chiffre4g
                        End If
                        cell3.signe3.Text = ":"
                    End If
                End If

                ' Unmatched slots are blanked and disabled as before.
                If trd3 = 0 Then
                    cell3.chiffre3.Text = "/"
                    cell3.chiffre4.Text = "/"
                    cell3.resultat2.Text = "/"
                    cell3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    cell3.chiffre5.Text = "/"
                    cell3.chiffre6.Text = "/"
                    cell3.resultat3.Text = "/"
                    cell3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    cell3.total.Text = "/"
                    cell3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    cell3.m1.Text = nombrechiffre & " x"
                    cell3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        cell3.m3.Text = nombrechiffre & " x"
                        cell3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        cell3.m5.Text = nombrechiffre & " x"
                        cell3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' No attempt snapped the piece, so it goes home here. Rejected drops have already left
        ' through Exit Sub and never reach this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle44_6.Top = triangle44_1.Top
            triangle44_6.Left = triangle44_1.Left
        End If
        ' This is reached only by a snap that passed its colour and overlap checks, so each
        ' accepted drop adds exactly one to compteurtriangle, and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
