' Handles the mouse release on one draggable triangle piece. It snaps the piece against a fixed,
' already placed triangle and builds arithmetic exercises from the digits on the sides that touch.
' A right click swaps the piece for triangle24_6. Otherwise the handler tries three placements in
' order: the piece goes right of a fixed triangle (trg1), left of one (trg2), or above one (trg3).
' After a placement it looks for a second and a third neighbour and rejects positions already
' occupied. An accepted placement fills a calculseul window with up to three operand pairs and
' bumps the on-screen counter. A rejection sends the piece back to triangle24_2's position.
Imports System.Math
Imports System.Media
Imports AxTransPicture
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' Runs on every mouse release over triangle24_5. The flag fields, the chiffre* digits and
    ''' couleur are form-level state shared with couleur_triangle and chiffrage, so each release
    ''' resets the flags first and then overwrites the digits as matches are found.
    ''' </summary>
    Private Sub triangle24_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_5.MouseUpEvent
        ' Button 2 (right click) only toggles which variant of this piece is shown, with no
        ' placement logic. BringToFront keeps triangle24_6 above its overlapping neighbours so it
        ' receives the next mouse events.
        If e.button = 2 Then
            triangle24_5.Visible = False
            triangle24_6.Visible = True
            triangle24_6.BringToFront()
            Exit Sub
        End If
        ' Button 1 ends the drag by clearing _mouseDown, so mouse-move handling stops dragging the
        ' piece. Any other button value skips this but still runs the placement logic below.
        If e.button = 1 Then
            _mouseDown = False 'flag que le bouton est abaissé
        End If
        ' The g/d/h flags of groups 1, 2 and 3 record which attempt placed the piece and which
        ' neighbours matched. They must start at 0 on every release, because the later branches
        ' test trg1 = 0 and trg2 = 0 to decide whether to try the next attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These three digits are the moved piece's own operands. chiffre1g is paired with a
        ' right-side neighbour's digit, chiffre1d with a left-side one, and chiffre1b with the
        ' vertical one when exercises are built.
        chiffre1g = 9 ' valeur bidon juste pour préformater
        chiffre1d = 6
        chiffre1b = 4
        a = 1
        Dim pt As Boolean
        ' Scans the names triangle1_2 through triangle61_6 with even suffixes only, so
        ' triangle24_5 itself, with its odd suffix, is never one of the candidates it compares
        ' against. Each of the 183 names is compared with every control in Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must be disabled, meaning it is already fixed in place. It
                        ' must also sit higher than socle1.Top minus one triangle height, so
                        ' pieces still resting on the base are not used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-character prefix "triangle". For
                            ' triangle7_4 this gives "7_4", so couleur1 becomes "coul7_4d", naming
                            ' the right-side colour of that candidate.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"

                            ' couleur_triangle is called after couleur1 is set, and the code then
                            ' reads couleur. Codes 1, 2 and 3 are tested for the left, high and
                            ' right sides, and 4 is accepted on every side.
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels, both ways, of the spot 30 pixels
                            ' right of the candidate at the same Top. Example: candidate at Left
                            ' 95, Top 195 and piece at Left 130, Top 200 give 130 - 125 = 5 and
                            ' 200 - 195 = 5, so it snaps.
                            If triangle24_5.Top - ctrl.Top <= 10 And triangle24_5.Top - ctrl.Top >= -10 And triangle24_5.Left - (ctrl.Left + 30) <= 10 And triangle24_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' For a right-side contact the candidate's colour must be 3 or 4.
                                ' Any other colour means the drop landed on a real slot with the
                                ' wrong colour, and the piece is sent home at once.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage reads the name in chiffre and leaves the matching
                                    ' digit in chiffred. It is copied into chiffre2d before later
                                    ' calls to chiffrage overwrite the shared fields.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the neighbour
                                    ' searches below use strict equality instead of a tolerance.
                                    ' Disabling the piece marks it as fixed, the same way the
                                    ' candidates were recognised.
                                    triangle24_5.Top = ctrl.Top
                                    triangle24_5.Left = ctrl.Left + 30
                                    triangle24_5.Enabled = False
                                    trg1 = 1
                                Else ' si la case existe bien mais n'est pas du bon signe on replace le triangle à sa case initiale
                                    ' Rejection restores the piece to triangle24_2's current
                                    ' coordinates and leaves the handler. trg1 stays 0, the
                                    ' counter is not incremented and no exercise window opens.
                                    triangle24_5.Top = triangle24_2.Top
                                    triangle24_5.Left = triangle24_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Once snapped to the right of an anchor, the piece looks for a second fixed triangle
        ' exactly 30 pixels further right on the same row. The touching side is that triangle's
        ' left side, hence the "g" suffix. This search has no base-height filter.
        If trg1 = 1 Then ' si le triangle est déjà placé en gauche  , il faut chercher en droite
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString ' bloc spécial double si autres pas disponibles
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"

                                couleur_triangle()
                                ' Strict equality works here because the piece was just snapped.
                                ' Example: anchor at Left 95 puts the piece at 125, so only a
                                ' disabled triangle at Left 155 and the same Top counts.
                                If triangle24_5.Left + 30 = ctrl2.Left And triangle24_5.Top = ctrl2.Top Then

                                    ' A left-side contact needs colour 1 or 4. The digit found
                                    ' goes to chiffre3g, and trd1 = 1 turns on the second exercise
                                    ' row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On a colour mismatch the piece is re-enabled as well as
                                        ' moved home, undoing the Enabled = False set at the snap.
                                        ' Otherwise it could no longer be dragged.
                                        triangle24_5.Top = triangle24_2.Top
                                        triangle24_5.Left = triangle24_2.Left
                                        triangle24_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a fixed triangle 53 pixels lower on screen (greater Top) at the same Left. Its
        ' "h" colour must be 2 or 4. A match stores chiffre4h and sets trh1, which enables the
        ' third exercise row.
        If trg1 = 1 Then ' si le triangle est déjà placé en gauche et en droite , il faut chercher en haut
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString ' recherche la troisieme pastille en haut
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h" ' a t on la couleur haute
                                couleur_triangle()
                                ' The value 53 is the same vertical offset the third attempt uses
                                ' when it snaps the piece above an anchor, so both directions stay
                                ' consistent.
                                If triangle24_5.Top + 53 = ctrl3.Top And triangle24_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle24_5.Top = triangle24_2.Top
                                        triangle24_5.Left = triangle24_2.Left
                                        triangle24_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' The overlap check scans the odd-suffix names (_1, _3, _5), the family triangle24_5
        ' belongs to. If any other disabled one sits at exactly the same Top and Left, that slot
        ' is already taken and the drop is undone. This check runs whether or not the first
        ' attempt placed the piece.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Comparison binds tighter than And, so pt is true only when Top, Left
                            ' and a differing name all match. The name test is needed because
                            ' triangle24_5 is itself disabled after snapping and would otherwise
                            ' match its own position.
                            pt = triangle24_5.Top = ctrl4.Top And triangle24_5.Left = ctrl4.Left And ctrl4.Name <> "triangle24_5" 'si la position est semblable a celle du triangle déplacé [ évite les erreurs ]
                            If pt = True Then
                                ' The reset re-enables the piece and returns it to triangle24_2's
                                ' spot before leaving. No exercise window is created and the
                                ' counter is untouched.
                                triangle24_5.Enabled = True
                                triangle24_5.Top = triangle24_2.Top
                                triangle24_5.Left = triangle24_2.Left
                                triangle24_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul window is created and shown before its labels are filled, so the labels
        ' are set on a window that is already visible. Every successful placement opens a separate
        ' window.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()

            ' Row 1 pairs the anchor's digit (chiffre2d) with the piece's own chiffre1g. The value
            ' of operation selects the sign: 1 for +, 2 for -, 3 for x, 4 for :.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the operand that compares greater goes first, so the displayed
                ' difference is not negative. Example: chiffre2d = 3 and chiffre1g = 9 show "9 -
                ' 3".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. Multiplication
                ' is commutative, and this coin flip only randomises which operand is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction, so the dividend is
                ' never the smaller operand. Example: 2 and 8 show "8 : 2".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's left digit (chiffre3g) with the piece's
            ' chiffre1d. It is only filled when that neighbour matched. The ordering rules per
            ' operation match row 1.
            If trd1 = 1 Then ' chiffre haut gauche

                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g ' chiffre bas gauche
                    calcul.chiffre4.Text = chiffre1d ' chiffre bas droit
                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g ' chiffre haut gauche
                        calcul.chiffre4.Text = chiffre1d ' chiffre haut droit
                    Else ' chiffre 1 et 2 permutés pour eviter d'avoir un chiifre 1 negatif
                        calcul.chiffre3.Text = chiffre1d ' chiffre haut gauche
                        calcul.chiffre4.Text = chiffre3g ' chiffre haut droit
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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
                        calcul.chiffre3.Text = chiffre3g ' chiffre haut gauche
                        calcul.chiffre4.Text = chiffre1d ' chiffre haut droit
                    Else ' chiffre 1 et 2 permutés pour eviter d'avoir un chiifre 1 negatif
                        calcul.chiffre3.Text = chiffre1d ' chiffre haut gauche
                        calcul.chiffre4.Text = chiffre3g ' chiffre haut droit
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the lower neighbour's digit (chiffre4h) with the piece's chiffre1b,
            ' under the same ordering rules. Rows 2 and 3 are independent, so either, both or
            ' neither may be filled.
            If trh1 = 1 Then

                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h ' chiffre haut gauche
                        calcul.chiffre6.Text = chiffre1b ' chiffre haut droit
                    Else ' chiffre 1 et 2 permutés pour eviter d'avoir un chiifre 1 negatif
                        calcul.chiffre5.Text = chiffre1b ' chiffre haut gauche
                        calcul.chiffre6.Text = chiffre4h ' chiffre haut droit
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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
                        calcul.chiffre5.Text = chiffre4h ' chiffre haut gauche
                        calcul.chiffre6.Text = chiffre1b ' chiffre haut droit
                    Else ' chiffre 1 et 2 permutés pour eviter d'avoir un chiifre 1 negatif
                        calcul.chiffre5.Text = chiffre1b ' chiffre haut gauche
                        calcul.chiffre6.Text = chiffre4h ' chiffre haut droit
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' Rows without a matching neighbour show "/" in both operand labels and in the result.
            ' The result control is disabled so nothing can be entered for a non-existent
            ' exercise.
            If trd1 = 0 Then ' donc si le triangle n'est pas subdivisé en haut gauche
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then ' donc si le triangle n'est pas subdivisé en haut 
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' The total is only disabled when both extra rows are absent, meaning there is nothing
            ' to add up beyond row 1.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active operand label gets nombrechiffre followed by
            ' " x". Labels of rows that are not filled stay untouched.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then ' si plusieurs triangle
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then ' si plusieurs triangle
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' The second attempt runs only if no right-side anchor accepted the piece. It mirrors the
        ' first attempt with left and right swapped: the piece snaps 30 pixels left of an anchor
        ' and takes that anchor's left-side colour.
        If trg1 = 0 Then 'si le triangle n'est pas placé en gauche , le triangle sera positionné à gauche  ou à droite
            trg2 = 0
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"

                                couleur_triangle()
                                ' Example: anchor at Left 95, Top 195 and piece at Left 60, Top
                                ' 190 give 60 - 65 = -5 and 190 - 195 = -5, both within 10, so the
                                ' piece snaps to Left 65, Top 195.
                                If triangle24_5.Top - ctrl.Top <= 10 And triangle24_5.Top - ctrl.Top >= -10 And triangle24_5.Left - (ctrl.Left - 30) <= 10 And triangle24_5.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then ' a t on une couleur gauche du même déplacé ?
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage() ' alors on exécute le sous-programme des chiffres
                                        chiffre2g = chiffreg
                                        triangle24_5.Top = ctrl.Top ' alors on bloue le triangle déplacé à la position de la casevide
                                        triangle24_5.Left = ctrl.Left - 30
                                        triangle24_5.Enabled = False ' et on le bloque 
                                        ' gauche = 1 records that the piece ended up on the left
                                        ' of its anchor. It is set only here and is not read in
                                        ' this handler.
                                        trg2 = 1
                                        gauche = 1
                                    Else ' si la case existe bien mais n'est pas du bon signe on replace le triangle à sa case initiale
                                        triangle24_5.Top = triangle24_2.Top
                                        triangle24_5.Left = triangle24_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' After snapping at anchor.Left - 30, the second neighbour must be another 30 pixels
            ' to the left on the same row. Its right-side colour must be 3 or 4, and its digit
            ' goes to chiffre3d.
            If trg2 = 1 Then 'si le triangle est déjà placé en gauche  , il faut chercher en droite
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()
                                    ' Example: anchor at Left 95 puts the piece at 65, so a
                                    ' disabled triangle at Left 35 with the same Top is the only
                                    ' one tested.
                                    If triangle24_5.Left - 30 = ctrl2.Left And triangle24_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle24_5.Top = triangle24_2.Top
                                            triangle24_5.Left = triangle24_2.Left
                                            triangle24_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower-neighbour search is identical to the first attempt's. It fills the same
            ' chiffre4h field, now flagged by trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle24_5.Top + 53 = ctrl3.Top And triangle24_5.Left = ctrl3.Left Then ' on va vérifie si le tiangle a la même couleur haute
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle24_5.Top = triangle24_2.Top
                                            triangle24_5.Left = triangle24_2.Left
                                            triangle24_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This duplicate-slot check runs inside the trg1 = 0 branch whether or not this
            ' attempt placed the piece. It undoes the drop the same way when an odd-suffix
            ' triangle already occupies the exact spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle24_5.Top = ctrl4.Top And triangle24_5.Left = ctrl4.Left And ctrl4.Name <> "triangle24_5" Then
                                    triangle24_5.Enabled = True
                                    triangle24_5.Top = triangle24_2.Top
                                    triangle24_5.Left = triangle24_2.Left
                                    triangle24_5.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The exercise window for a left-of-anchor placement. The pairings change sides:
            ' chiffre2g goes with chiffre1d, chiffre3d with chiffre1g, and chiffre4h with
            ' chiffre1b.
            If trg2 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()

                ' The sign and operand-order rules per operation match the first attempt. Only the
                ' source digits differ, because the piece touches its anchor with its right side.
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int((2 * Rnd()) + 1)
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

                ' Row 2 uses the further-left neighbour's right-side digit (chiffre3d) against the
                ' piece's chiffre1g. It is set only when trd2 was raised.
                If trd2 = 1 Then ' chiffre haut gauche

                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d ' chiffre bas gauche
                        calcul.chiffre4.Text = chiffre1g ' chiffre bas droit
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d ' chiffre haut gauche
                            calcul.chiffre4.Text = chiffre1g ' chiffre haut droit
                        Else ' chiffre 1 et 2 permutés pour eviter d'avoir un chiifre 1 negatif
                            calcul.chiffre3.Text = chiffre1g ' chiffre haut gauche
                            calcul.chiffre4.Text = chiffre3d ' chiffre haut droit
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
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
                            calcul.chiffre3.Text = chiffre3d ' chiffre haut gauche
                            calcul.chiffre4.Text = chiffre1g ' chiffre haut droit
                        Else ' chiffre 1 et 2 permutés pour eviter d'avoir un chiifre 1 negatif
                            calcul.chiffre3.Text = chiffre1g ' chiffre haut gauche
                            calcul.chiffre4.Text = chiffre3d ' chiffre haut droit
                        End If
                        calcul.signe2.Text = ":"
                    End If

                End If

                ' Row 3 is identical in content to the first attempt's lower-neighbour row and
                ' depends on trh2.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h ' chiffre haut gauche
                            calcul.chiffre6.Text = chiffre1b ' chiffre haut droit
                        Else ' chiffre 1 et 2 permutés pour eviter d'avoir un chiifre 1 negatif
                            calcul.chiffre5.Text = chiffre1b ' chiffre haut gauche
                            calcul.chiffre6.Text = chiffre4h ' chiffre haut droit
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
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
                            calcul.chiffre5.Text = chiffre4h ' chiffre haut gauche
                            calcul.chiffre6.Text = chiffre1b ' chiffre haut droit
                        Else ' chiffre 1 et 2 permutés pour eviter d'avoir un chiifre 1 negatif
                            calcul.chiffre5.Text = chiffre1b ' chiffre haut gauche
                            calcul.chiffre6.Text = chiffre4h ' chiffre haut droit
                        End If
                        calcul.signe3.Text = ":"
                    End If

                End If

                ' The same "/" fill and disabling as in the first attempt, keyed on this attempt's
                ' own flags, so a stale flag from another attempt cannot affect it.
                If trd2 = 0 Then ' donc si le triangle n'est pas subdivisé en haut gauche
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then ' donc si le triangle n'est pas subdivisé en haut
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' Multiplier labels follow this attempt's trd2 and trh2 flags, so only rows that
                ' are actually filled get them.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then ' si plusieurs triangle
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then ' si plusieurs triangle
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The last attempt runs only when neither side placement succeeded. It tries to stand the
        ' piece 53 pixels above an anchor, which must show a high colour of 2 or 4.
        If trg1 = 0 And trg2 = 0 Then 'si le triangle n'est pas encore placé , il cherche haut -bas
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()


                                ' Rearranged, this tests whether the piece's Top is within 10 of
                                ' ctrl.Top - 53. Example: anchor Top 260, Left 100 and piece Top
                                ' 210, Left 104 give 210 - 260 + 53 = 3 and 4, so it snaps to Top
                                ' 207, Left 100.
                                If triangle24_5.Top - ctrl.Top + 53 <= 10 And triangle24_5.Top - ctrl.Top + 53 >= -10 And triangle24_5.Left - ctrl.Left <= 10 And triangle24_5.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snapping exactly to ctrl.Top - 53 keeps the later
                                        ' strict-equality searches, and any later downward search
                                        ' from this piece, aligned on the same 53-pixel grid.
                                        triangle24_5.Top = ctrl.Top - 53
                                        triangle24_5.Left = ctrl.Left
                                        triangle24_5.Enabled = False
                                        trg3 = 1
                                    Else ' si la case existe bien mais n'est pas du bon signe on replace le triangle à sa case initiale
                                        triangle24_5.Top = triangle24_2.Top
                                        triangle24_5.Left = triangle24_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece standing on an anchor, it looks for a fixed triangle 30 pixels to its
            ' left on the same row. That triangle needs right-side colour 3 or 4, and its digit is
            ' stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()
                                    ' The neighbour's Left must equal the snapped piece Left minus
                                    ' 30 exactly. Example: a piece at Left 100 only matches a
                                    ' disabled triangle at Left 70 with the same Top.
                                    If triangle24_5.Left - 30 = ctrl2.Left And triangle24_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle24_5.Top = triangle24_2.Top
                                            triangle24_5.Left = triangle24_2.Left
                                            triangle24_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Then it checks 30 pixels to the right for a left-side colour of 1 or 4, storing
            ' chiffre3g. This match also sets trd3, the same flag as the left-hand search.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' Example: a piece at Left 100 matches a disabled triangle at
                                    ' Left 130 with the same Top. A colour mismatch re-enables the
                                    ' piece and sends it home.
                                    If triangle24_5.Left + 30 = ctrl3.Left And triangle24_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle24_5.Top = triangle24_2.Top
                                            triangle24_5.Left = triangle24_2.Left
                                            triangle24_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same occupied-slot test as the other attempts, run inside the third branch. It
            ' undoes the placement when another odd-suffix triangle holds the identical position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                pt = triangle24_5.Top = ctrl4.Top And triangle24_5.Left = ctrl4.Left And ctrl4.Name <> "triangle24_5" 'si la position est semblable a celle du triangle déplacé [ évite les erreurs ]
                                If pt = True Then
                                    triangle24_5.Enabled = True
                                    triangle24_5.Top = triangle24_2.Top
                                    triangle24_5.Left = triangle24_2.Left
                                    triangle24_5.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The exercise window for a vertical placement. Row 1 pairs the anchor's high digit
            ' chiffre2h with the piece's chiffre1b, under the same sign and ordering rules as
            ' before.
            If trg3 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()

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
                    mul = Int((2 * Rnd()) + 1)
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

                ' Row 2 is filled when trd3 is set. It pairs chiffre3d with chiffre1g using the
                ' larger-first rule for - and : and the coin flip for x.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d ' chiffre bas gauche
                        calcul.chiffre4.Text = chiffre1g ' chiffre bas droit
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d ' chiffre haut gauche
                            calcul.chiffre4.Text = chiffre1g ' chiffre haut droit
                        Else ' chiffre 1 et 2 permutés pour eviter d'avoir un chiifre 1 negatif
                            calcul.chiffre3.Text = chiffre1g ' chiffre haut gauche
                            calcul.chiffre4.Text = chiffre3d ' chiffre haut droit
                        End If
                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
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
                            calcul.chiffre3.Text = chiffre3d ' chiffre haut gauche
                            calcul.chiffre4.Text = chiffre1g ' chiffre haut droit
                        Else ' chiffre 1 et 2 permutés pour eviter d'avoir un chiifre 1 negatif
                            calcul.chiffre3.Text = chiffre1g ' chiffre haut gauche
                            calcul.chiffre4.Text = chiffre3d ' chiffre haut droit
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If


                ' Row 3 reads trh3, which this branch only ever resets at the start of the
                ' handler. It uses the same chiffre4h and chiffre1b pairing as the other attempts.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h ' chiffre haut gauche
                            calcul.chiffre6.Text = chiffre1b ' chiffre haut droit
                        Else ' chiffre 1 et 2 permutés pour eviter d'avoir un chiifre 1 negatif
                            calcul.chiffre5.Text = chiffre1b ' chiffre haut gauche
                            calcul.chiffre6.Text = chiffre4h ' chiffre haut droit
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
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
                            calcul.chiffre5.Text = chiffre4h ' chiffre haut gauche
                            calcul.chiffre6.Text = chiffre1b ' chiffre haut droit
                        Else ' chiffre 1 et 2 permutés pour eviter d'avoir un chiifre 1 negatif
                            calcul.chiffre5.Text = chiffre1b ' chiffre haut gauche
                            calcul.chiffre6.Text = chiffre4h ' chiffre haut droit
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Rows left unmatched are blanked with "/" and their result controls disabled.
                ' Both extra rows missing also disables the total.
                If trd3 = 0 Then ' donc si le triangle n'est pas subdivisé en haut gauche
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then ' donc si le triangle n'est pas subdivisé en haut
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' The multiplier prefix is applied to row 1 and to whichever extra rows this
                ' attempt flagged.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then ' si plusieurs triangle
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then ' si plusieurs triangle
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Any one successful anchor placement counts once, however many neighbours matched. The
        ' running count is shown in the compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no attempt placed the piece, it goes back to triangle24_2's position. Its Enabled
        ' state is not changed here, because no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle24_5.Top = triangle24_2.Top
            triangle24_5.Left = triangle24_2.Left
        End If

    End Sub


#End Region
End Class
