' Handles the release of the draggable piece triangle8_4 on Panel1. A right-button release swaps
' it for triangle8_5, and a left-button release tries to fit it against placed pieces whose names
' end in an odd number. Three fitting attempts run in a fixed order, each only when the earlier
' ones found nothing: a placed piece on its left, then one on its right, then one above it. The
' first attempt that succeeds snaps and disables the piece, then tests its two other sides through
' the shared helpers couleur_triangle() (fed by couleur1, read back through couleur) and
' chiffrage() (fed by chiffre, read back through chiffreg, chiffred or chiffreb), so each name
' must be set before its call. A fit that lands exactly on another placed even-numbered piece is
' undone, and an accepted fit opens a new calculseul window with one arithmetic line per matched
' side and raises compteurtriangle.
Partial Public Class jeua3
    Inherits Form

    Private Sub triangle8_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) _
        Handles triangle8_4.MouseUpEvent

        ' The right-button branch leaves the handler, so the fit checks below do not run on a
        ' right-button release. That is the right click that has just hidden this piece and shown
        ' triangle8_5.
        If (e.button = 2) Then '' rotation du triangle si clic droit
            ' Swapping visibility and bringing triangle8_5 to the front makes the other piece take
            ' over at the same spot; this piece keeps its position and enabled state.
            triangle8_4.Visible = False
            triangle8_5.Visible = True
            triangle8_5.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears the shared drag flag; a middle-button release leaves
        ' _mouseDown as it was but still runs every fit check below.
        If (e.button = 1) Then
            _mouseDown = False
        End If

        '' 1/ Initialisation des variables 
        trg1 = 0
        ' These nine flags record which side matched in each of the three attempts (g for the
        ' first fit, d and h for the two follow-up sides). They are shared fields, so they must be
        ' zeroed here or a previous drop's flags would open a result window or raise the counter
        ' for this drop.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The three edge digits of this piece are fixed: 2 on its left edge, 1 on its right edge,
        ' 7 on its top edge. Every arithmetic line below pairs one of these with a digit read from
        ' a neighbour.
        chiffre1g = 2 '' chiffres du triangle giré
        chiffre1d = 1
        chiffre1h = 7

        '' 2/ Vérification des règles du jeu
        ''' A -  vérification de l'encastrement gauche
        For a = 1 To 61 Step +1
            ' Rows 1 to 61 with columns 1, 3 and 5 give 183 candidate names, and each name is
            ' compared against every control in Panel1, so the cost grows with both the grid and
            ' the panel size.
            For b = 1 To 5 Step +2
                ' Example: a = 12, b = 3 gives "triangle12_3". Names with no matching control are
                ' simply skipped by the inner loop.
                triangle = "triangle" & a & "_" & b
                ''triangleVide de la ligne a et de la colonne b
                For Each ctrl In Panel1.Controls
                    ' Matching by Name means only a control named exactly like the built string is
                    ' examined; this piece's own name ends in an even number and is never a
                    ' candidate here.
                    If ctrl.Name = triangle Then
                        ' A disabled control is taken as a piece already placed on the board. The
                        ' second test requires the dropped piece to be higher than the socle by
                        ' more than one triangle height; for example with socle1.Top = 500 and a
                        ' height of 60, Top must be below 440.
                        If ctrl.Enabled = False And triangle8_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the 8 letters of "triangle", so
                            ' "triangle12_3" becomes "coul12_3d". The "d" suffix asks about the
                            ' right edge of the placed piece, the edge that faces this piece when
                            ' it sits on the right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"  ''couleur du triangleVide 
                            ' couleur1 must be set before this call; the test below reads couleur
                            ' afterwards.
                            couleur_triangle()
                            '' vérification de la condution positionnelle
                            If triangle8_4.Top - ctrl.Top <= 10 And triangle8_4.Top - ctrl.Top >= -10 And (triangle8_4.Left) - (ctrl.Left + 30) <= 10 And (triangle8_4.Left) - (ctrl.Left + 30) >= -10 Then
                                ' Reached when the drop is within 10 px of the slot 30 px right of
                                ' the placed piece. Example: placed piece at Top 100, Left 200 and
                                ' a drop at Top 106, Left 222 gives differences 6 and -8, both in
                                ' range, so the piece snaps to Top 100, Left 230. Only couleur
                                ' values 3 and 4 are accepted for this side.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"  '' détermination de la valeur du chiffre côté gauche
                                    chiffrage()
                                    ' chiffre must hold the name before chiffrage(); its
                                    ' right-edge result chiffred is copied into chiffre2d, the
                                    ' neighbour digit that will face this piece's left digit 2.
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters: the follow-up side
                                    ' checks and the overlap check below compare positions with
                                    ' strict equality, with no tolerance.
                                    triangle8_4.Top = ctrl.Top
                                    triangle8_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same state the
                                    ' loops use to recognise placed pieces, and it also keeps the
                                    ' overlap check from treating it as a free piece.
                                    triangle8_4.Enabled = False ''' désactivation du triangle bougé pour qu'il n'apparaisse plus par la suite 
                                    ' The loops keep scanning after a match, so a later slot that
                                    ' also passes the tests would overwrite chiffre2d and the
                                    ' position set here.
                                    trg1 = 1
                                Else 'retour du triangle dans sa position d'origine
                                    ' A drop near a placed piece whose edge has the wrong couleur
                                    ' is sent back to triangle8_1's position and the handler ends,
                                    ' so no other attempt or counter update runs.
                                    triangle8_4.Top = triangle8_1.Top
                                    triangle8_4.Left = triangle8_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ''' B -  vérification de l'encastrement droit
        If trg1 = 1 Then
            ' This follow-up runs only after the left-side fit, when the piece now sits at exact
            ' coordinates.
            For c = 1 To 61 Step +1
                For d = 1 To 5 Step +2
                    ' Same name scan as the fit itself, here looking for a placed piece directly
                    ' to the right of this one.
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The "g" suffix asks about the left edge of the candidate, which
                                ' faces this piece's right digit 1.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"  ''couleur du triangleVide 
                                couleur_triangle()
                                '' vérification de la condution positionnelle
                                If triangle8_4.Left + 30 = ctrl2.Left And triangle8_4.Top = ctrl2.Top Then
                                    ' Reached only when the candidate sits exactly 30 px to the
                                    ' right at the same Top; no tolerance applies since this piece
                                    ' was just snapped. Accepted colours are 2 and 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"  '' détermination de la valeur du chiffre côté gauche
                                        chiffrage()
                                        ' chiffreg, produced by chiffrage() from the name in
                                        ' chiffre, becomes the right-side neighbour digit
                                        ' chiffre3g, later paired with this piece's digit 1.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else 'retour du triangle dans sa position d'origine
                                        ' A colour clash on this side undoes the whole fit: the
                                        ' piece goes back to triangle8_1's position and is
                                        ' re-enabled, because the left-side fit had already
                                        ' disabled it.
                                        triangle8_4.Top = triangle8_1.Top
                                        triangle8_4.Left = triangle8_1.Left
                                        triangle8_4.Enabled = True
                                        ' Leaving here skips the result window and the counter, so
                                        ' a partly matching placement counts for nothing.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ''' C -  vérification de l'encastrement haut 
        If trg1 = 1 Then
            ' The top check also depends only on trg1, not on whether the right side matched, so a
            ' piece can be accepted with its top matched and its right side empty.
            For f = 1 To 61 Step +1
                For g = 1 To 5 Step +2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The "b" suffix asks about the edge of the piece above that faces
                                ' this piece's top digit 7.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"  ''couleur du triangleVide 
                                couleur_triangle()
                                '' vérification de la condution positionnelle
                                If triangle8_4.Top - 53 = ctrl3.Top And triangle8_4.Left = ctrl3.Left Then
                                    ' Reached only when the candidate sits exactly 53 px higher at
                                    ' the same Left; accepted colours are 1 and 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"  '' détermination de la valeur du chiffre côté haut
                                        chiffrage()
                                        ' chiffreb from chiffrage() is kept in chiffre4b, which
                                        ' all three attempts use for a match above this piece.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else 'retour du triangle dans sa position d'origine
                                        triangle8_4.Top = triangle8_1.Top
                                        triangle8_4.Left = triangle8_1.Left
                                        triangle8_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ''3/ Vérification que les triangles enabled = true sont bien dans leur position d'origine
        For h = 1 To 61 Step +1
            ' Columns 2, 4 and 6 select pieces whose names end in an even number, like this one;
            ' this step looks for one already placed at the same spot.
            For i = 2 To 6 Step +2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes this piece itself, which is disabled after a
                            ' fit and would otherwise always match its own position.
                            If triangle8_4.Top = ctrl4.Top And triangle8_4.Left = ctrl4.Left And ctrl4.Name <> "triangle8_4" Then
                                ' An exact overlap puts the piece back at triangle8_1's position,
                                ' enabled again, and ends the handler before any window or counter
                                ' update, which is why this check runs before step 4.
                                triangle8_4.Enabled = True
                                triangle8_4.Top = triangle8_1.Top
                                triangle8_4.Left = triangle8_1.Left
                                triangle8_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ''''' 4/ Résultats obtenus 
        If trg1 = 1 Then
            ' A new calculseul window is created and shown for every accepted drop; nothing here
            ' closes earlier ones.
            Dim calculseul2 As New calculseul()
            calculseul2.Show()

            ' operation selects the sign for every line of the window: 1 is "+", 2 is "-", 3 is
            ' "x", 4 is ":". Any other value leaves the first line's digits and sign unset.
            If operation = 1 Then
                calculseul2.chiffre1.Text = chiffre2d
                calculseul2.chiffre2.Text = chiffre1g
                calculseul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the larger value goes first. Example: chiffre2d = 5 against this
                ' piece's 2 gives "5 - 2"; chiffre2d = 1 gives "2 - 1".
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd() lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2 with
                ' equal chance. Example: Rnd() = 0.7 gives 2.4, so mul = 2 and this piece's own
                ' digit goes first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = ":"
            End If

            ' The second line pairs the right-side neighbour digit chiffre3g with this piece's
            ' right digit 1, using the same ordering rules as the first line.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul2.chiffre3.Text = chiffre3g
                    calculseul2.chiffre4.Text = chiffre1d
                    calculseul2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = ":"
                End If
            End If

            ' The third line pairs the digit of the piece above, chiffre4b, with this piece's top
            ' digit 7.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul2.chiffre5.Text = chiffre4b
                    calculseul2.chiffre6.Text = chiffre1h
                    calculseul2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                    Else
                        calculseul2.chiffre5.Text = chiffre1h
                        calculseul2.chiffre6.Text = chiffre4b
                    End If
                    calculseul2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                    Else
                        calculseul2.chiffre5.Text = chiffre1h
                        calculseul2.chiffre6.Text = chiffre4b
                    End If
                    calculseul2.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                    Else
                        calculseul2.chiffre5.Text = chiffre1h
                        calculseul2.chiffre6.Text = chiffre4b
                    End If
                    calculseul2.signe3.Text = ":"
                End If
            End If

            ' With no right-side match the second line is filled with "/" and its answer box
            ' resultat2 is disabled, so only matched sides can be answered.
            If trd1 = 0 Then '' rien dans à droite 
                calculseul2.chiffre3.Text = "/"
                calculseul2.chiffre4.Text = "/"
                calculseul2.resultat2.Text = "/"
                calculseul2.resultat2.Enabled = False
            End If

            ' The same treatment for the top line and its answer box resultat3.
            If trh1 = 0 Then
                calculseul2.chiffre5.Text = "/"
                calculseul2.chiffre6.Text = "/"
                calculseul2.resultat3.Text = "/"
                calculseul2.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra lines are empty, leaving a window
            ' with a single line and no total.
            If trd1 = 0 And trh1 = 0 Then '' rien à droite et rien à haut
                calculseul2.total.Text = "/"
                calculseul2.total.Enabled = False
            End If

            ' When chiffremultiple is 1 each shown digit gets a prefix "n x" built from
            ' nombrechiffre, but only on lines that actually have a match.
            If chiffremultiple = 1 Then
                calculseul2.m1.Text = nombrechiffre & " x"
                calculseul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul2.m3.Text = nombrechiffre & " x"
                    calculseul2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul2.m5.Text = nombrechiffre & " x"
                    calculseul2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, tried only when no placed piece was found on the left: it looks for a
        ' placed odd-numbered piece on the right and snaps this piece 30 px to its left.
        If trg1 = 0 Then
            ''' retest à partir de A > À GAUCHE
            For a = 1 To 61 Step +1
                For b = 1 To 5 Step +2
                    triangle = "triangle" & a & "_" & b
                    ''triangleVide de la ligne a et de la colonne b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same placement preconditions as the first attempt: a placed
                            ' candidate and a drop higher than the socle by more than one triangle
                            ' height.
                            If ctrl.Enabled = False And triangle8_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The "g" suffix now asks about the candidate's left edge, the
                                ' edge facing this piece's right digit 1.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"  ''couleur du triangleVide 
                                couleur_triangle()
                                '' vérification de la condution positionnelle
                                If triangle8_4.Top - ctrl.Top <= 10 And triangle8_4.Top - ctrl.Top >= -10 And (triangle8_4.Left) - (ctrl.Left - 30) <= 10 And (triangle8_4.Left) - (ctrl.Left - 30) >= -10 Then
                                    ' Reached when the drop lies within 10 px of the slot 30 px
                                    ' left of the candidate. Example: candidate at Top 100, Left
                                    ' 200 and a drop at Top 95, Left 175 gives differences -5 and
                                    ' 5, so the piece snaps to Top 100, Left 170. Accepted colours
                                    ' are 2 and 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"  '' détermination de la valeur du chiffre côté gauche
                                        chiffrage()
                                        ' chiffreg becomes chiffre2g, the first line's neighbour
                                        ' digit, paired below with this piece's right digit 1
                                        ' rather than its left digit.
                                        chiffre2g = chiffreg
                                        triangle8_4.Top = ctrl.Top
                                        triangle8_4.Left = ctrl.Left - 30
                                        triangle8_4.Enabled = False ''' désactivation du triangle bougé pour qu'il n'apparaisse plus par la suite 
                                        trg2 = 1
                                        ' gauche is a shared flag set only by this attempt;
                                        ' nothing in this handler reads it or resets it.
                                        gauche = 1
                                    Else 'retour du triangle dans sa position d'origine
                                        triangle8_4.Top = triangle8_1.Top
                                        triangle8_4.Left = triangle8_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ''' B -  vérification de l'encastrement droit
            If trg2 = 1 Then
                ' With this piece now on the left of its neighbour, the follow-up looks for a
                ' placed piece on its other side, 30 px further left.
                For c = 1 To 61 Step +1
                    For d = 1 To 5 Step +2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' The "d" suffix asks about the candidate's right edge, facing
                                    ' this piece's left digit 2.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"  ''couleur du triangleVide 
                                    couleur_triangle()
                                    '' vérification de la condution positionnelle
                                    If triangle8_4.Left - 30 = ctrl2.Left And triangle8_4.Top = ctrl2.Top Then
                                        ' Reached only when the candidate sits exactly 30 px to
                                        ' the left at the same Top; accepted colours are 3 and 4,
                                        ' the same pair as for a right edge in the first attempt.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"  '' détermination de la valeur du chiffre côté gauche
                                            chiffrage()
                                            ' chiffred becomes chiffre3d, paired below with this
                                            ' piece's left digit 2.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else 'retour du triangle dans sa position d'origine
                                            triangle8_4.Top = triangle8_1.Top
                                            triangle8_4.Left = triangle8_1.Left
                                            triangle8_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ''' C -  vérification de l'encastrement haut 
            If trg2 = 1 Then
                ' The top follow-up is identical to the first attempt's: a placed piece exactly 53
                ' px higher at the same Left, with colours 1 or 4.
                For f = 1 To 61 Step +1
                    For g = 1 To 5 Step +2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"  ''couleur du triangleVide 
                                    couleur_triangle()
                                    '' vérification de la condution positionnelle
                                    If triangle8_4.Top - 53 = ctrl3.Top And triangle8_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"  '' détermination de la valeur du chiffre côté haut
                                            chiffrage()
                                            ' chiffre4b and chiffrage() are shared with the first
                                            ' attempt, which did not write chiffre4b this time
                                            ' because it never matched.
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else 'retour du triangle dans sa position d'origine
                                            triangle8_4.Top = triangle8_1.Top
                                            triangle8_4.Left = triangle8_1.Left
                                            triangle8_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ''3/ Vérification que les triangles enabled = true sont bien dans leur position d'origine
            For h = 1 To 61 Step +1
                ' The same overlap check as in the first attempt, run again because this attempt
                ' moved the piece to a new exact position.
                For i = 2 To 6 Step +2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' A match against any other placed even-numbered piece at the same
                                ' Top and Left undoes the placement and ends the handler before
                                ' the window and counter.
                                If triangle8_4.Top = ctrl4.Top And triangle8_4.Left = ctrl4.Left And ctrl4.Name <> "triangle8_4" Then
                                    triangle8_4.Enabled = True
                                    triangle8_4.Top = triangle8_1.Top
                                    triangle8_4.Left = triangle8_1.Left
                                    triangle8_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ''''' 4/ Résultats obtenus 
            If trg2 = 1 Then
                ' This window mirrors the first attempt's, with each side paired against the edge
                ' of this piece that faces it.
                Dim calculseul4 As New calculseul()
                calculseul4.Show()

                ' operation again selects "+", "-", "x" or ":" for all lines, with the larger
                ' value first for "-" and ":" and a random order for "x".
                If operation = 1 Then
                    ' First line: chiffre2g from the neighbour on the right against this piece's
                    ' right digit 1. Example with operation 4 and chiffre2g = 6: 6 > 1, so the
                    ' line reads "6 : 1".
                    calculseul4.chiffre1.Text = chiffre2g
                    calculseul4.chiffre2.Text = chiffre1d
                    calculseul4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul4.chiffre1.Text = chiffre2g
                        calculseul4.chiffre2.Text = chiffre1d
                    Else
                        calculseul4.chiffre1.Text = chiffre1d
                        calculseul4.chiffre2.Text = chiffre2g
                    End If
                    calculseul4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul4.chiffre1.Text = chiffre2g
                        calculseul4.chiffre2.Text = chiffre1d
                    Else
                        calculseul4.chiffre1.Text = chiffre1d
                        calculseul4.chiffre2.Text = chiffre2g
                    End If
                    calculseul4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul4.chiffre1.Text = chiffre2g
                        calculseul4.chiffre2.Text = chiffre1d
                    Else
                        calculseul4.chiffre1.Text = chiffre1d
                        calculseul4.chiffre2.Text = chiffre2g
                    End If
                    calculseul4.signe1.Text = ":"
                End If

                ' The second line pairs chiffre3d from the piece further left with this piece's
                ' left digit 2.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul4.chiffre3.Text = chiffre3d
                        ' chiffre1g is 2, so with operation 2 and chiffre3d = 2 the comparison is
                        ' false and the line reads "2 - 2" with this piece's digit first.
                        calculseul4.chiffre4.Text = chiffre1g
                        calculseul4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = ":"
                    End If
                End If

                ' The third line is the same top pairing as in the first attempt: chiffre4b
                ' against digit 7.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul4.chiffre5.Text = chiffre4b
                        calculseul4.chiffre6.Text = chiffre1h
                        calculseul4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul4.chiffre5.Text = chiffre4b
                            calculseul4.chiffre6.Text = chiffre1h
                        Else
                            calculseul4.chiffre5.Text = chiffre1h
                            calculseul4.chiffre6.Text = chiffre4b
                        End If
                        calculseul4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul4.chiffre5.Text = chiffre4b
                            calculseul4.chiffre6.Text = chiffre1h
                        Else
                            calculseul4.chiffre5.Text = chiffre1h
                            calculseul4.chiffre6.Text = chiffre4b
                        End If
                        calculseul4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul4.chiffre5.Text = chiffre4b
                            calculseul4.chiffre6.Text = chiffre1h
                        Else
                            calculseul4.chiffre5.Text = chiffre1h
                            calculseul4.chiffre6.Text = chiffre4b
                        End If
                        calculseul4.signe3.Text = ":"
                    End If
                End If

                ' Sides that did not match are shown as "/" with their answer boxes disabled,
                ' exactly as in the first attempt.
                If trd2 = 0 Then '' rien dans à droite 
                    calculseul4.chiffre3.Text = "/"
                    calculseul4.chiffre4.Text = "/"
                    calculseul4.resultat2.Text = "/"
                    calculseul4.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul4.chiffre5.Text = "/"
                    calculseul4.chiffre6.Text = "/"
                    calculseul4.resultat3.Text = "/"
                    calculseul4.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then ''a droite et à haut
                    calculseul4.total.Text = "/"
                    calculseul4.total.Enabled = False
                End If

                ' The prefix rule for chiffremultiple also matches the first attempt: always on
                ' the first line, on the others only when they matched.
                If chiffremultiple = 1 Then
                    calculseul4.m1.Text = nombrechiffre & " x"
                    calculseul4.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul4.m3.Text = nombrechiffre & " x"
                        calculseul4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul4.m5.Text = nombrechiffre & " x"
                        calculseul4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ''RETEST A PARTIR DE B > EN HAUT
        If trg1 = 0 And trg2 = 0 Then
            ''' A -  vérification de l'encastrement gauche
            For a = 1 To 61 Step +1
                ' Third attempt, tried only when neither side attempt found a neighbour: it looks
                ' for a placed odd-numbered piece above this one.
                For b = 1 To 5 Step +2
                    ' The same 183 names of rows 1 to 61 and columns 1, 3 and 5 are scanned.
                    triangle = "triangle" & a & "_" & b
                    ''triangleVide de la ligne a et de la colonne b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same preconditions: the candidate must be placed and the drop must
                            ' be higher than the socle by more than one triangle height.
                            If ctrl.Enabled = False And triangle8_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The "b" suffix asks about the candidate's edge facing this
                                ' piece's top digit 7.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"  ''couleur du triangleVide 
                                couleur_triangle()
                                '' vérification de la condution positionnelle
                                If triangle8_4.Top - ctrl.Top - 53 <= 10 And triangle8_4.Top - ctrl.Top - 53 >= -10 And (triangle8_4.Left - ctrl.Left) <= 10 And (triangle8_4.Left - ctrl.Left) >= -10 Then
                                    ' Reached when the drop lies within 10 px of the spot 53 px
                                    ' below the candidate. Example: candidate at Top 100, Left 200
                                    ' and a drop at Top 160, Left 195 gives 160 - 100 - 53 = 7 and
                                    ' -5, so the piece snaps to Top 153, Left 200. Accepted
                                    ' colours are 1 and 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"  '' détermination de la valeur du chiffre côté gauche
                                        chiffrage()
                                        ' chiffreb becomes chiffre2b, paired below with this
                                        ' piece's top digit 7.
                                        chiffre2b = chiffreb
                                        ' Exact coordinates here let the side checks below use
                                        ' strict equality.
                                        triangle8_4.Top = ctrl.Top + 53
                                        triangle8_4.Left = ctrl.Left
                                        triangle8_4.Enabled = False ''' désactivation du triangle bougé pour qu'il n'apparaisse plus par la suite 
                                        ' Only trg3 marks this attempt; the side matches below use
                                        ' trd3 for the left neighbour and trh3 for the right
                                        ' neighbour.
                                        trg3 = 1
                                    Else 'retour du triangle dans sa position d'origine
                                        triangle8_4.Top = triangle8_1.Top
                                        triangle8_4.Left = triangle8_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ''' B -  vérification de l'encastrement droit
            If trg3 = 1 Then
                ' After a fit below a piece, the left side is checked: a placed piece exactly 30
                ' px to the left at the same Top.
                For c = 1 To 61 Step +1
                    For d = 1 To 5 Step +2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' The "d" suffix asks about the left neighbour's right edge,
                                    ' facing this piece's left digit 2.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"  ''couleur du triangleVide 
                                    couleur_triangle()
                                    '' vérification de la condution positionnelle
                                    If triangle8_4.Left - 30 = ctrl2.Left And triangle8_4.Top = ctrl2.Top Then
                                        ' Accepted colours are 3 and 4; any other colour undoes
                                        ' the fit and re-enables the piece, since the fit had
                                        ' disabled it.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"  '' détermination de la valeur du chiffre côté gauche
                                            chiffrage()
                                            ' chiffred becomes chiffre3d, shared with the second
                                            ' attempt and paired with this piece's left digit 2.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else 'retour du triangle dans sa position d'origine
                                            triangle8_4.Top = triangle8_1.Top
                                            triangle8_4.Left = triangle8_1.Left
                                            triangle8_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ''' C -  vérification de l'encastrement haut 
            If trg3 = 1 Then
                ' In this attempt the last check looks to the right instead of above, because the
                ' top side was already used for the fit.
                For f = 1 To 61 Step +1
                    For g = 1 To 5 Step +2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    ' The "g" suffix asks about the right neighbour's left edge,
                                    ' facing this piece's right digit 1.
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"  ''couleur du triangleVide 
                                    couleur_triangle()
                                    '' vérification de la condution positionnelle
                                    If triangle8_4.Left + 30 = ctrl3.Left And triangle8_4.Top = ctrl3.Top Then
                                        ' Reached only when the candidate sits exactly 30 px to
                                        ' the right at the same Top; accepted colours are 2 and 4.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"  '' détermination de la valeur du chiffre côté gauche
                                            chiffrage()
                                            ' chiffreg is kept in chiffre4g, which only this
                                            ' attempt uses, for the window's third line.
                                            chiffre4g = chiffreg
                                            ' trh3 marks the right-side match even though its
                                            ' letter is the one the other attempts use for the top
                                            ' side.
                                            trh3 = 1
                                        Else 'retour du triangle dans sa position d'origine
                                            triangle8_4.Top = triangle8_1.Top
                                            triangle8_4.Left = triangle8_1.Left
                                            triangle8_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ''3/ Vérification que les triangles enabled = true sont bien dans leur position d'origine
            For h = 1 To 61 Step +1
                ' The overlap check runs a third time for the position set by this attempt.
                For i = 2 To 6 Step +2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' As before, this piece is excluded by name, and any other placed
                                ' even-numbered piece at the exact same spot sends it back to
                                ' triangle8_1's position.
                                If triangle8_4.Top = ctrl4.Top And triangle8_4.Left = ctrl4.Left And ctrl4.Name <> "triangle8_4" Then
                                    triangle8_4.Enabled = True
                                    triangle8_4.Top = triangle8_1.Top
                                    triangle8_4.Left = triangle8_1.Left
                                    triangle8_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ''''' 4/ Résultats obtenus 
            If trg3 = 1 Then
                ' This window's lines come from the top fit, the left neighbour and the right
                ' neighbour, in that order.
                Dim calculseul6 As New calculseul()
                calculseul6.Show()

                If operation = 1 Then
                    ' First line: chiffre2b from the piece above against this piece's top digit 7.
                    calculseul6.chiffre1.Text = chiffre2b
                    ' For "-" and ":" the comparison decides the order. Example: chiffre2b = 9
                    ' gives "9 - 7", chiffre2b = 3 gives "7 - 3".
                    calculseul6.chiffre2.Text = chiffre1h
                    calculseul6.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul6.chiffre1.Text = chiffre2b
                        calculseul6.chiffre2.Text = chiffre1h
                    Else
                        calculseul6.chiffre1.Text = chiffre1h
                        calculseul6.chiffre2.Text = chiffre2b
                    End If
                    calculseul6.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul6.chiffre1.Text = chiffre2b
                        calculseul6.chiffre2.Text = chiffre1h
                    Else
                        calculseul6.chiffre1.Text = chiffre1h
                        calculseul6.chiffre2.Text = chiffre2b
                    End If
                    calculseul6.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul6.chiffre1.Text = chiffre2b
                        calculseul6.chiffre2.Text = chiffre1h
                    Else
                        calculseul6.chiffre1.Text = chiffre1h
                        calculseul6.chiffre2.Text = chiffre2b
                    End If
                    calculseul6.signe1.Text = ":"
                End If

                ' The second line pairs chiffre3d from the left neighbour with this piece's left
                ' digit 2.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul6.chiffre3.Text = chiffre3d
                        calculseul6.chiffre4.Text = chiffre1g
                        calculseul6.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul6.chiffre3.Text = chiffre3d
                            calculseul6.chiffre4.Text = chiffre1g
                        Else
                            calculseul6.chiffre3.Text = chiffre1g
                            calculseul6.chiffre4.Text = chiffre3d
                        End If
                        calculseul6.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul6.chiffre3.Text = chiffre3d
                            calculseul6.chiffre4.Text = chiffre1g
                        Else
                            calculseul6.chiffre3.Text = chiffre1g
                            calculseul6.chiffre4.Text = chiffre3d
                        End If
                        calculseul6.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul6.chiffre3.Text = chiffre3d
                            calculseul6.chiffre4.Text = chiffre1g
                        Else
                            calculseul6.chiffre3.Text = chiffre1g
                            calculseul6.chiffre4.Text = chiffre3d
                        End If
                        calculseul6.signe2.Text = ":"
                    End If
                End If

                ' The third line pairs chiffre4g from the right neighbour with this piece's right
                ' digit 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        ' For "x" the order is random, as in the other lines; the Int(2 * Rnd() +
                        ' 1) draw gives 1 or 2.
                        calculseul6.chiffre5.Text = chiffre4g
                        ' chiffre1d is 1, so with operation 4 any chiffre4g above 1 is placed
                        ' first, as in "4 : 1".
                        calculseul6.chiffre6.Text = chiffre1d
                        calculseul6.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul6.chiffre5.Text = chiffre4g
                            calculseul6.chiffre6.Text = chiffre1d
                        Else
                            calculseul6.chiffre5.Text = chiffre1d
                            calculseul6.chiffre6.Text = chiffre4g
                        End If
                        calculseul6.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul6.chiffre5.Text = chiffre4g
                            calculseul6.chiffre6.Text = chiffre1d
                        Else
                            calculseul6.chiffre5.Text = chiffre1d
                            calculseul6.chiffre6.Text = chiffre4g
                        End If
                        calculseul6.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul6.chiffre5.Text = chiffre4g
                            calculseul6.chiffre6.Text = chiffre1d
                        Else
                            calculseul6.chiffre5.Text = chiffre1d
                            calculseul6.chiffre6.Text = chiffre4g
                        End If
                        calculseul6.signe3.Text = ":"
                    End If
                End If

                ' An unmatched side shows "/" and disables its answer box, here keyed on trd3 and
                ' trh3.
                If trd3 = 0 Then '' rien dans à droite 
                    calculseul6.chiffre3.Text = "/"
                    calculseul6.chiffre4.Text = "/"
                    calculseul6.resultat2.Text = "/"
                    calculseul6.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul6.chiffre5.Text = "/"
                    calculseul6.chiffre6.Text = "/"
                    calculseul6.resultat3.Text = "/"
                    calculseul6.resultat3.Enabled = False
                End If

                ' The total box is disabled only when neither side matched after the fit below a
                ' piece.
                If trd3 = 0 And trh3 = 0 Then ''a droite et à haut
                    calculseul6.total.Text = "/"
                    calculseul6.total.Enabled = False
                End If

                ' Multiplier prefixes follow the same rule as in the other two attempts.
                If chiffremultiple = 1 Then
                    calculseul6.m1.Text = nombrechiffre & " x"
                    calculseul6.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul6.m3.Text = nombrechiffre & " x"
                        calculseul6.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul6.m5.Text = nombrechiffre & " x"
                        calculseul6.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ''COMPTEUR QUAND rien n'a été trouvé 
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' When no attempt found a neighbour the piece returns to triangle8_1's position and
            ' keeps its enabled state, so it can be dragged again.
            triangle8_4.Top = triangle8_1.Top '' retour du triangle en position d'origine 
            triangle8_4.Left = triangle8_1.Left
        End If

        '' incrémentation du compteur 
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Reached only by an accepted fit, since every rejection above leaves the handler
            ' first; each accepted drop adds exactly one, whichever attempt matched.
            compteurtriangle = compteurtriangle + 1
            ' The counter is shown through the compteur control's text; compteurtriangle is the
            ' shared running total.
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
