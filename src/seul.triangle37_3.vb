' Handles the mouse release over the draggable piece triangle37_3 on Panel1 and decides whether it
' may stay where it was dropped, next to pieces already laid down. Three placements are tried in
' turn: beside a placed piece on its right, beside one on its left, then directly above one, each
' only if the previous found nothing and rejected nothing. For every contact the code sets
' couleur1 or chiffre, calls couleur_triangle or chiffrage, and then reads couleur or
' chiffred/chiffreg/chiffreh. A mismatch or an occupied slot sends the piece back to
' triangle37_2's position. A placement opens a calculseul form filled with one to three operations
' and raises the shared piece counter.
Partial Public Class seul

    ''' <summary>
    ''' The handler works through fields of seul (trg1..trh3, the chiffre values, couleur,
    ''' operation) rather than locals. The three calculseul variables are the only locals, and each
    ''' is created only in its own phase, so at most one calculator opens per drop.
    ''' </summary>
    Private Sub triangle37_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_3.MouseUpEvent
        Dim calc1, calc2, calc3 As calculseul
        ' The right button hides this tile and shows triangle37_4 above the others. The rest of the
        ' handler does not run for triangle37_3.
        If e.button = 2 Then
            triangle37_3.Visible = False
            triangle37_4.Visible = True
            triangle37_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any button other than the right one still falls
        ' through to the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags record, per phase (1 right, 2 left, 3 above), whether the piece snapped
        ' (trg) and whether a second or third contact was found (trd, trh). They are fields, so
        ' they must be zeroed here or they would carry over the previous drop's result.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are the piece's own three values, used as the fixed operand in each calculation.
        ' chiffre1g is paired with values read under a "d" key, chiffre1d with values read under a
        ' "g" key, and chiffre1b with values read under an "h" key.
        chiffre1g = 1 : chiffre1d = 7 : chiffre1b = 4
        ' Phase 1 candidates are the names triangle1_2 to triangle61_6 with an even second index.
        ' The whole Panel1 control list is walked for each of these 183 names, so only an exact
        ' name match is examined.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed (disabled) pieces count. They must also lie higher than
                        ' socle1.Top minus one piece height, so disabled controls at or below that
                        ' line are never snap targets.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest. For example, "triangle12_4" gives "12_4", so couleur1
                            ' becomes "coul12_4d". The key is set before couleur_triangle so that
                            ' couleur, read next, refers to this candidate.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a snap window of ±10 px around the slot 30 px right of the
                            ' candidate at the same Top. Example: a candidate at Left 100, Top 200
                            ' and a piece dropped at Left 135, Top 195 give 135 - 130 = 5 and 195
                            ' - 200 = -5, both inside, so the piece moves to Left 130, Top 200.
                            If triangle37_3.Top - ctrl.Top <= 10 And triangle37_3.Top - ctrl.Top >= -10 And triangle37_3.Left - (ctrl.Left + 30) <= 10 And triangle37_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' A couleur of 2 or 4 accepts the contact; any other value sends
                                ' the piece back at once. The scan does not stop at the first
                                ' acceptance, so later candidates are tested again against the
                                ' snapped position.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is given the same key in chiffre, and its result
                                    ' is taken from chiffred into chiffre2d, the first operand of
                                    ' calc1's first row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved onto the exact slot so that the later +30
                                    ' and +53 equality tests can match placed pieces without any
                                    ' tolerance.
                                    triangle37_3.Top = ctrl.Top
                                    triangle37_3.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. That matters because
                                    ' the later scans, including the occupied-slot check, only
                                    ' look at disabled controls.
                                    triangle37_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' affecte à triangle37_3 les coordonnées d'origine de triangle37_2
                                    triangle37_3.Top = triangle37_2.Top : triangle37_3.Left = triangle37_2.Left
                                    ' Leaving here skips the occupied-slot check and the counter
                                    ' update, so a rejected drop never counts.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' vérifie si triangle37_3 à été déplacé sur triangle1_1,3_1 ou 1_3
        If trg1 = 1 Then
            ' After the snap, positions are exact, so this second contact needs equality: a placed
            ' even-index piece exactly 30 px further right at the same Top. Its "g" key must give
            ' couleur 1 or 4, and its value then becomes chiffre3g.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle37_3.Left + 30 = ctrl2.Left And triangle37_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 only marks that row 2 of calc1 should be filled;
                                        ' without it that row is shown as "/".
                                        trd1 = 1
                                    Else
                                        ' This rejection also re-enables the piece, undoing the
                                        ' Enabled = False set when it snapped.
                                        triangle37_3.Top = triangle37_2.Top : triangle37_3.Left = triangle37_2.Left
                                        triangle37_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The third contact for phase 1 is a placed piece whose Top is exactly 53 px below this
        ' piece's at the same Left, read under its "h" key. For example, a piece at Top 200 looks
        ' for one at Top 253. A couleur of 3 or 4 accepts it into chiffre4h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle37_3.Top + 53 = ctrl3.Top And triangle37_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' affecte à triangle37_3 les coordonnées d'origine de triangle37_2
                                        triangle37_3.Top = triangle37_2.Top : triangle37_3.Left = triangle37_2.Left
                                        triangle37_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' vérifie si triangle37_3 a été déplacé sur un triangle déjà existant 
        For h = 1 To 61
            ' Odd indices 1, 3, 5 form the second name family. A disabled piece at exactly this
            ' piece's Top and Left means the drop landed on an occupied slot. This check runs
            ' whether or not phase 1 snapped.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle37_3 itself. It belongs to this odd
                            ' family, and once disabled it would always match its own position.
                            If triangle37_3.Top = ctrl4.Top And triangle37_3.Left = ctrl4.Left And ctrl4.Name <> "triangle37_3" Then
                                triangle37_3.Enabled = True
                                ' affecte à triangle37_3 les coordonnées d'origine de triangle37_2
                                triangle37_3.Top = triangle37_2.Top : triangle37_3.Left = triangle37_2.Left
                                triangle37_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Only a snapped piece opens a calculator. Timer2 is started and valide.Text is set to "1"
        ' together with it.
        If trg1 = 1 Then
            calc1 = New calculseul
            ' Show is non-modal, so the handler keeps filling calc1's controls after the form
            ' appears, and every accepted drop opens a new calculseul.
            calc1.Show()
            Timer2.Enabled = True : valide.Text = "1"
            ' dispositions des définitions sur la calculseul 
            If operation = 1 Then
                calc1.chiffre1.Text = chiffre2d : calc1.chiffre2.Text = chiffre1g : calc1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the larger value is written first. With chiffre2d 3 and
                ' chiffre1g 1 the row reads 3 - 1. Equal values take the Else branch, which yields
                ' the same text either way.
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d : calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g : calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. For example, Rnd
                ' 0.7 gives Int(2.4) = 2, which puts chiffre1g first. Randomize reseeds from the
                ' system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc1.chiffre1.Text = chiffre2d : calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g : calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d : calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g : calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = ":"
            End If
            ' The second row pairs the far-side value chiffre3g with the piece's chiffre1d, using
            ' the same operation rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc1.chiffre3.Text = chiffre3g : calc1.chiffre4.Text = chiffre1d : calc1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g : calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d : calc1.chiffre4.Text = chiffre3g
                    End If
                    calc1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc1.chiffre3.Text = chiffre3g : calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d : calc1.chiffre4.Text = chiffre3g
                    End If
                    calc1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g : calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d : calc1.chiffre4.Text = chiffre3g
                    End If
                    calc1.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the value found below, chiffre4h, with chiffre1b, again by the
            ' same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc1.chiffre5.Text = chiffre4h : calc1.chiffre6.Text = chiffre1b : calc1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calc1.chiffre5.Text = chiffre4h : calc1.chiffre6.Text = chiffre1b
                    Else
                        calc1.chiffre5.Text = chiffre1b : calc1.chiffre6.Text = chiffre4h
                    End If
                    calc1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc1.chiffre5.Text = chiffre4h : calc1.chiffre6.Text = chiffre1b
                    Else
                        calc1.chiffre5.Text = chiffre1b : calc1.chiffre6.Text = chiffre4h
                    End If
                    calc1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calc1.chiffre5.Text = chiffre4h : calc1.chiffre6.Text = chiffre1b
                    Else
                        calc1.chiffre5.Text = chiffre1b : calc1.chiffre6.Text = chiffre4h
                    End If
                    calc1.signe3.Text = ":"
                End If
            End If
            ' A row whose contact was not found shows "/" in both operands and in its result box.
            ' The result box is also disabled so nothing can be typed there.
            If trd1 = 0 Then
                calc1.chiffre3.Text = "/"
                calc1.chiffre4.Text = "/"
                calc1.resultat2.Text = "/" : calc1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc1.chiffre5.Text = "/"
                calc1.chiffre6.Text = "/"
                calc1.resultat3.Text = "/" : calc1.resultat3.Enabled = False
            End If
            ' With only the first row in use there is nothing to add up, so total is blanked and
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calc1.total.Text = "/" : calc1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used operand gets a label made of nombrechiffre
            ' followed by " x". m1 and m2 belong to the first row, which is always used. m3 to m6
            ' are set only for rows that were found.
            If chiffremultiple = 1 Then
                calc1.m1.Text = nombrechiffre & " x"
                calc1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc1.m3.Text = nombrechiffre & " x"
                    calc1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc1.m5.Text = nombrechiffre & " x"
                    calc1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Phase 2 runs only when the right-hand snap found no candidate; any rejection has already
        ' left the handler. It mirrors phase 1 using the slot 30 px left of a placed piece and
        ' that piece's "g" key.
        If trg1 = 0 Then
            ' on vérifie s'il n'y a pas aussi des possibilités sur la gauche
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is the same ±10 px window, now around ctrl.Left - 30. For
                                ' example, a candidate at Left 100 and the piece at Left 75 give
                                ' 75 - 70 = 5, so the piece snaps to Left 70.
                                If triangle37_3.Top - ctrl.Top <= 10 And triangle37_3.Top - ctrl.Top >= -10 And triangle37_3.Left - (ctrl.Left - 30) <= 10 And triangle37_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A couleur of 1 or 4 accepts. On this path only, gauche is
                                    ' set to 1 in addition to trg2.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        ' The piece is set exactly on the slot, at the candidate's
                                        ' Top and 30 px to its left, for the equality tests that
                                        ' follow.
                                        triangle37_3.Top = ctrl.Top
                                        triangle37_3.Left = ctrl.Left - 30
                                        triangle37_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' affecte à triangle37_3 les coordonnées d'origine de triangle37_2
                                        triangle37_3.Top = triangle37_2.Top : triangle37_3.Left = triangle37_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' vérifie si triangle37_3 à été déplacé sur triangle1_1,3_1 ou 1_3
            If trg2 = 1 Then
                ' The second contact lies on the piece's other side: a placed piece exactly 30 px
                ' further left at the same Top, read under its "d" key. A couleur of 2 or 4 stores
                ' chiffre3d and sets trd2.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_3.Left - 30 = ctrl2.Left And triangle37_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            ' appel de la procédure de chiffrage
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' affecte à triangle37_3 les coordonnées d'origine de triangle37_2
                                            triangle37_3.Top = triangle37_2.Top
                                            triangle37_3.Left = triangle37_2.Left
                                            ' The piece was disabled at the snap, so it is
                                            ' re-enabled here so it can be dragged again.
                                            triangle37_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third contact works as in phase 1: a placed piece 53 px below at the same Left.
            ' chiffre4h is shared with phase 1, but only one phase builds rows per drop, so the
            ' values never mix.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle37_3.Top + 53 = ctrl3.Top And triangle37_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            ' affecte à triangle37_3 les coordonnées d'origine de triangle37_2
                                            triangle37_3.Top = triangle37_2.Top
                                            triangle37_3.Left = triangle37_2.Left
                                            triangle37_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same occupied-slot check as in phase 1, applied to the position reached
            ' in phase 2.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_3.Top = ctrl4.Top And triangle37_3.Left = ctrl4.Left And ctrl4.Name <> "triangle37_3" Then
                                    triangle37_3.Enabled = True
                                    ' affecte à triangle37_3 les coordonnées d'origine de triangle37_2
                                    triangle37_3.Top = triangle37_2.Top
                                    triangle37_3.Left = triangle37_2.Left
                                    triangle37_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' si trg2=1, la chaine de couleur du chiffre à gauche du triangle muet est estimée selon l'opération demandée dans la variable couleur
            ' puis distribuées dans le couleur_trait destiné à la calculseul pour être affichée sur la
            ' calculseul selon l'opération
            If trg2 = 1 Then
                ' calc2 is built like calc1 but starts from the left contact. Row 1 is chiffre2g
                ' against chiffre1d, row 2 is chiffre3d against chiffre1g, and row 3 is chiffre4h
                ' against chiffre1b.
                calc2 = New calculseul
                calc2.Show()
                Timer2.Enabled = True : valide.Text = "1"
                ' The sign, the larger-first order for "-" and ":", and the random order for "x"
                ' follow the same rules as calc1.
                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g : calc2.chiffre2.Text = chiffre1d : calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g : calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d : calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g : calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d : calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g : calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d : calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d : calc2.chiffre4.Text = chiffre1g : calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d : calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g : calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d : calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g : calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d : calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g : calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4h : calc2.chiffre6.Text = chiffre1b : calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h : calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b : calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4h : calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b : calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h : calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b : calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = ":"
                    End If
                End If
                ' The same blanking rules as calc1 apply to rows whose contact is missing.
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/" : calc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/" : calc2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/" : calc2.total.Enabled = False
                End If
                ' The m labels follow the same chiffremultiple rule as calc1.
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' il n'y a pas de possibilités sur la gauche et il n'y a pas de possibilité sur la droite
        If trg1 = 0 And trg2 = 0 Then
            ' Phase 3 runs only when neither side snapped and nothing was rejected. The piece is
            ' tried directly above a placed piece, using that piece's "h" key.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' tile.Top - ctrl.Top + 53 is the offset from the slot 53 px above
                                ' the candidate. For example, a candidate at Top 300 and the piece
                                ' at Top 250 give 250 - 300 + 53 = 3, inside ±10, so the piece
                                ' snaps to Top 247 at the candidate's Left.
                                If triangle37_3.Top - ctrl.Top + 53 <= 10 And triangle37_3.Top - ctrl.Top + 53 >= -10 And triangle37_3.Left - ctrl.Left <= 10 And triangle37_3.Left - ctrl.Left >= -10 Then
                                    ' A couleur of 3 or 4 accepts, storing chiffre2h for calc3's
                                    ' first row, where it is paired with chiffre1b.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle37_3.Top = ctrl.Top - 53
                                        triangle37_3.Left = ctrl.Left
                                        triangle37_3.Enabled = False ' empêche à triangle37_3 d'être touché par le clic de la souris
                                        trg3 = 1
                                    Else
                                        ' affecte à triangle37_3 les coordonnées d'origine de triangle37_2
                                        triangle37_3.Top = triangle37_2.Top
                                        triangle37_3.Left = triangle37_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' vérifie si triangle37_3 à été déplacé sur triangle1_1,3_1 ou 1_3
            If trg3 = 1 Then
                ' Once the piece sits above, it is checked for a placed piece exactly 30 px to its
                ' left at the same Top. That piece is read under its "d" key into chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_3.Left - 30 = ctrl2.Left And triangle37_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            ' appel de la procédure de chiffrage
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' affecte à triangle37_3 les coordonnées d'origine de triangle37_2
                                            triangle37_3.Top = triangle37_2.Top
                                            triangle37_3.Left = triangle37_2.Left
                                            triangle37_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' vérifie si triangle37_3 à été déplacé sur triangle1_1,3_1 ou 1_3
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle37_3.Left + 30 = ctrl3.Left And triangle37_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            ' affecte à triangle37_3 les coordonnées d'origine de triangle37_2
                                            triangle37_3.Top = triangle37_2.Top
                                            triangle37_3.Left = triangle37_2.Left
                                            triangle37_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the occupied-slot check for the position reached in phase 3.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_3.Top = ctrl4.Top And triangle37_3.Left = ctrl4.Left And ctrl4.Name <> "triangle37_3" Then
                                    triangle37_3.Enabled = True
                                    ' affecte à triangle37_3 les coordonnées d'origine de triangle37_2
                                    triangle37_3.Top = triangle37_2.Top
                                    triangle37_3.Left = triangle37_2.Left
                                    triangle37_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' si trg3=1, la chaine de couleur du chiffre en haut du triangle muet est estimée selon l'opération demandée dans la variable couleur
            ' puis distribuées dans le couleur_trait destiné à la calculseul pour être affichée sur la
            ' calculseul selon l'opération
            If trg3 = 1 Then
                ' calc3 is created and filled like calc1 and calc2. Row 1 is chiffre2h against
                ' chiffre1b, and row 2 is chiffre3d against chiffre1g.
                calc3 = New calculseul
                calc3.Show()
                Timer2.Enabled = True : valide.Text = "1"
                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2h : calc3.chiffre2.Text = chiffre1b : calc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h : calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b : calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2h : calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b : calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h : calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b : calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d : calc3.chiffre4.Text = chiffre1g : calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d : calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g : calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d : calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g : calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d : calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g : calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4h : calc3.chiffre6.Text = chiffre1b : calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h : calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b : calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4h : calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b : calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h : calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b : calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and their result boxes disabled, as for the other
                ' calculators.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/" : calc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/" : calc3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/" : calc3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Any snap counts as one more placed piece, so a counter at 4 becomes 5. Rejections have
        ' already exited, so they never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
            ' sinon affecte à triangle37_3 les coordonnées d'origine de triangle37_2
        ElseIf trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' With no snap in any phase the piece was never disabled. It returns to triangle37_2's
            ' position still enabled, so it can be dragged again.
            triangle37_3.Top = triangle37_2.Top : triangle37_3.Left = triangle37_2.Left
        End If
    End Sub
End Class
