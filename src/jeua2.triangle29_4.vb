' Handles the mouse release on the draggable piece triangle29_4: a right click swaps it for
' triangle29_5, and any other release tries to attach it to a disabled piece in Panel1 named
' "triangle<n>_<1|3|5>". Three attempts run in order: to the right of a placed piece, then to its
' left, then below it. Each attempt snaps within 10 pixels only if the couleur value read after
' couleur_triangle() fits the touching side, then checks the neighbours around the snapped spot.
' An unfitting neighbour, or an even-suffixed piece already on that exact spot, sends the piece
' back to triangle29_1's position and ends the handler. A successful drop opens a calculseul form
' filled with one to three operand pairs for the current operation and raises the placement
' counter; data passes through class-level fields such as couleur1, couleur, chiffre,
' chiffred/chiffreg/chiffreb and operation.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fires on the ActiveX picture control's MouseUpEvent; e.button uses 1 for the left button and
    ''' 2 for the right.
    ''' </summary>
    Private Sub triangle29_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_4.MouseUpEvent
        ' calc, calc2 and calc3 are separate so that each attachment phase (right, left, below)
        ' fills its own calculseul form; at most one of them is created per release, because phase
        ' 2 runs only when phase 1 failed, and phase 3 only when both failed.
        Dim calc As calculseul
        Dim calc2 As calculseul
        Dim calc3 As calculseul
        ' A right click swaps triangle29_4 for triangle29_5. The placement checks below do not run
        ' afterwards.
        If e.button = 2 Then
            ' Hiding triangle29_4 and showing triangle29_5 in its place, brought to the front so
            ' it is drawn above the other panel controls.
            triangle29_4.Visible = False
            triangle29_5.Visible = True
            triangle29_5.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only on a left release; a middle or other button skips this but
        ' still runs the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        'on efface la valeur affichée avant
        trg1 = 0
        ' These flags are not declared in this handler, so they keep their values between calls;
        ' resetting all nine stops a previous drop's matches from opening a form or bumping the
        ' counter now. The digit names the phase: 1 for right-of, 2 for left-of, 3 for below.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        'on initialise chiffre utilisé pour positionner
        chiffre1g = 3
        ' These are triangle29_4's own side values for left, right and top, paired with neighbour
        ' values in the calculseul forms: chiffre1g goes with a piece on the left, chiffre1d with
        ' one on the right, chiffre1h with one above.
        chiffre1d = 7
        chiffre1h = 3
        ' Phase 1 scans the names triangle1_1 to triangle61_5 using only odd suffixes (1, 3, 5),
        ' giving 183 candidate names; for each name the whole Panel1.Controls collection is walked
        ' to find the matching control.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    ' Controls whose names are not built here are skipped; a name with no matching
                    ' control simply finds nothing.
                    If ctrl.Name = triangle Then
                        ' A disabled candidate counts as an already placed piece. The drop is only
                        ' considered while triangle29_4 sits higher than one triangle height above
                        ' socle1; for example, with socle1.Top = 500 and a height of 50, Top must
                        ' be below 450.
                        If ctrl.Enabled = False And triangle29_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character "triangle" prefix, so
                            ' "triangle12_3" gives "12_3" and couleur1 becomes "coul12_3d", the
                            ' right side of that piece; the length 12 just takes whatever remains.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call; couleur is read right after
                            ' it. Because this happens before the distance test, couleur is
                            ' refreshed for every placed candidate, not only the one near the
                            ' drop.
                            couleur_triangle()
                            ' Snap window: triangle29_4 must lie within 10 pixels, both ways, of
                            ' the spot 30 pixels right of the candidate at the same Top. Example:
                            ' candidate at Left 200, Top 100 and a drop at Left 235, Top 95 gives
                            ' differences 5 and -5, so it matches and snaps to Left 230, Top 100.
                            If triangle29_4.Top - ctrl.Top <= 10 And triangle29_4.Top - ctrl.Top >= -10 And triangle29_4.Left - (ctrl.Left + 30) <= 10 And triangle29_4.Left - (ctrl.Left + 30) >= -10 Then ' on test ici pour voir si la valeur de la case maitre est en accord avec le symbole du triangle
                                ' Only couleur 3 or 4 accepts a piece on this right side; 4 is
                                ' accepted by every phase and side check in this handler.
                                If couleur = 3 Or couleur = 4 Then 'on test ici pour déclencher le chiffrage d'un triangle libéré pour voir ou le mettre
                                    ' chiffre carries the same "coul<n>_<k>d" name into
                                    ' chiffrage(); the value for a right side is then read from
                                    ' chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" 'cette instruction met dans le chiffre la couleur du triangle
                                    chiffrage()
                                    ' chiffre2d holds the left neighbour's value, later paired
                                    ' with chiffre1g in the first operand pair of calc.
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the neighbour
                                    ' checks below use strict equality with offsets of 30 and 53.
                                    ' The scan does not stop here, so later candidates are
                                    ' compared with the snapped position.
                                    triangle29_4.Top = ctrl.Top
                                    triangle29_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, in the same way the
                                    ' scan recognises other placed pieces; the rejections in the
                                    ' neighbour checks set it back to True.
                                    triangle29_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A near piece with an unfitting right side sends triangle29_4
                                    ' back to triangle29_1's coordinates and ends the handler, so
                                    ' no later phase, form or counter change happens.
                                    triangle29_4.Top = triangle29_1.Top
                                    triangle29_4.Left = triangle29_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Phase 1 neighbour check: after snapping, a placed piece exactly 30 pixels to the right
        ' on the same row must show a left side (suffix "g") with couleur 2 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d ' on verifie sur la parte droite
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then 'si le triangle est libre (enabled =false) donc il a un triangle entre eux
                                ' Example: triangle2 = "triangle30_1" gives couleur1 =
                                ' "coul30_1g", the left side of that piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Strict equality is used here because triangle29_4 already sits
                                ' on exact coordinates after the snap.
                                If triangle29_4.Left + 30 = ctrl2.Left And triangle29_4.Top = ctrl2.Top Then 'si le triangle2 part cote droit
                                    ' Accepted colours for a left side are 2 or 4; its value is
                                    ' read from chiffreg and kept in chiffre3g for the second
                                    ' operand pair.
                                    If couleur = 2 Or couleur = 4 Then 'on test ici pour déclencher le chiffrage d'un triangle libéré pour voir ou le mettre
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" 'cette instruction met dans le chiffre la couleur du triangle
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On rejection the piece goes back to triangle29_1 and is
                                        ' enabled again, undoing the snap's Enabled = False so
                                        ' that it can still be dragged.
                                        triangle29_4.Top = triangle29_1.Top
                                        triangle29_4.Left = triangle29_1.Left
                                        triangle29_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The piece above must be exactly 53 pixels higher at the same Left, and its bottom side
        ' (suffix "b") must show couleur 1 or 4.
        If trg1 = 1 Then 'c'est la que l'on controle les triangles proches pour voir si il n'ont pas un triangle à rapporter ( la réserve centrale)
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    'il y a plusieurs technique la nous fixons sur un triangle mais nous testons pour chaque triangle en descendant
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then 'identifie le triangle voisin
                            If ctrl3.Enabled = False Then 'si ctrl3 = false cela veut dire qu'il y au'un triangle de a cote
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle() 'ici je demande la couleur du triangle
                                ' Example: triangle29_4 snapped at Top 153, Left 230 matches a
                                ' placed piece at Top 100, Left 230.
                                If triangle29_4.Top - 53 = ctrl3.Top And triangle29_4.Left = ctrl3.Left Then 'et ici je confirme qu'il est symétrique du triangle bas du milieu
                                    If couleur = 1 Or couleur = 4 Then 'je controle la couleur du triangle symetrique ( pour eviter d'avoir un triangle bas rouge au lieu de bleu par ex.
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b" ' jenvoie la couleur dans fonction chiffrage pour avoir la valeur ( le n°
                                        chiffrage() 'ici je fais un renvoie ( un retour) avec le return de la fonction pour donnée la valeur trouvée.( la couleur en N°
                                        ' chiffre4b feeds the third operand pair together with
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Same undo as the right-neighbour rejection: back to
                                        ' triangle29_1 coordinates, Enabled restored, and the
                                        ' handler stops.
                                        triangle29_4.Top = triangle29_1.Top
                                        triangle29_4.Left = triangle29_1.Left
                                        triangle29_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: the even suffixes 2, 4 and 6 are checked here, the set that triangle29_4
        ' itself belongs to. If another disabled one sits on exactly the same spot, the drop is
        ' cancelled. This guard runs even when phase 1 matched nothing.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle29_4 was disabled by the
                            ' snap and always has its own coordinates, so without it every
                            ' successful snap would cancel itself.
                            If triangle29_4.Top = ctrl4.Top And triangle29_4.Left = ctrl4.Left And ctrl4.Name <> "triangle29_4" Then
                                ' Enabled is set to True both before and after the move, so the
                                ' piece ends up draggable at triangle29_1's position.
                                triangle29_4.Enabled = True
                                triangle29_4.Top = triangle29_1.Top
                                triangle29_4.Left = triangle29_1.Left
                                triangle29_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next i
        Next h
        ' Only a phase 1 snap that survived every neighbour and overlap check reaches this point
        ' with trg1 = 1, so the form is shown only for a valid placement.
        If trg1 = 1 Then
            ' A fresh calculseul form is created and shown before its fields are filled; its
            ' controls are set directly from here.
            calc = New calculseul
            calc.Show()
            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". With any
            ' other value no operand is written for this pair.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first; for example, chiffre2d = 5 and
                ' chiffre1g = 3 give "5 - 3". On a tie the Else branch runs, which gives the same
                ' digits.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer before picking the operand order for
                ' multiplication.
                Randomize()
                ' Rnd() lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2 with
                ' about equal chance; for example, Rnd() = 0.7 gives Int(2.4) = 2, so chiffre1g is
                ' shown first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If

                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division follows the same larger-first rule as subtraction; for example, 6 and 3
                ' give "6 : 3". Nothing here checks that the first value divides evenly by the
                ' second.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If

                calc.signe1.Text = ":"
            End If
            ' The second pair is filled only when a matching right neighbour was found; it pairs
            ' chiffre3g with triangle29_4's own right value chiffre1d, which is 7.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre3g = 4 against chiffre1d = 7 takes the Else branch and shows
                    ' "7 - 4".
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If

                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If

                    calc.signe2.Text = ":"
                End If
            End If
            ' The third pair joins the value of the piece above (chiffre4b) with triangle29_4's
            ' top value chiffre1h, which is 3.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = ":"
                End If
            End If
            ' Pairs with no neighbour are shown as "/" and their result box is disabled, so the
            ' form takes input only for the pairs that exist.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' With neither extra pair present, the total box is disabled too, leaving only the
            ' first pair to answer.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each shown operand label gets a multiplier prefix; for
            ' example, nombrechiffre = 2 gives "2 x". The labels for missing pairs are left
            ' untouched.
            If chiffremultiple = 1 Then
                ' CType turns nombrechiffre into a String, so "+" joins text here instead of
                ' adding numbers.
                calc.m1.Text = (CType(nombrechiffre, String) + " x")
                calc.m2.Text = (CType(nombrechiffre, String) + " x")
                If trd1 = 1 Then
                    calc.m3.Text = (CType(nombrechiffre, String) + " x")
                    calc.m4.Text = (CType(nombrechiffre, String) + " x")
                End If
                If trh1 = 1 Then
                    calc.m5.Text = (CType(nombrechiffre, String) + " x")
                    calc.m6.Text = (CType(nombrechiffre, String) + " x")
                End If
            End If

        End If
        ' Phase 2 runs only if phase 1 did not attach, and mirrors it: triangle29_4 is tried 30
        ' pixels to the left of a placed piece, whose left side (suffix "g") must show couleur 2
        ' or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit against socle1 and triangle1_1 applies as in
                            ' phase 1.
                            If ctrl.Enabled = False And triangle29_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Snap window: within 10 pixels of the spot 30 pixels left of the
                                ' candidate. Example: candidate at Left 200 and a drop at Left 165
                                ' gives a difference of -5, so it snaps to Left 170.
                                If triangle29_4.Top - ctrl.Top <= 10 And triangle29_4.Top - ctrl.Top >= -10 And triangle29_4.Left - (ctrl.Left - 30) <= 10 And triangle29_4.Left - (ctrl.Left - 30) >= -10 Then ' on test ici pour voir si la valeur de la case maitre est en accord avec le symbole du triangle
                                    If couleur = 2 Or couleur = 4 Then 'on test ici pour déclencher le chiffrage d'un triangle libéré pour voir ou le mettre
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" 'cette instruction met dans le chiffre la couleur du triangle
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        ' The left-of snap stores the touched side's value from
                                        ' chiffreg in chiffre2g, which is later paired with
                                        ' chiffre1d.
                                        triangle29_4.Top = ctrl.Top
                                        triangle29_4.Left = ctrl.Left - 30
                                        triangle29_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this left-side snap; this
                                        ' handler never reads it or resets it to 0.
                                        gauche = 1
                                    Else
                                        triangle29_4.Top = triangle29_1.Top
                                        triangle29_4.Left = triangle29_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a left-of snap, the piece now to triangle29_4's left sits at Left - 30 on the
            ' same row, and its right side (suffix "d") must show couleur 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d ' on verifie sur la parte droite
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' Example: "triangle28_5" gives couleur1 = "coul28_5d", the
                                    ' right side of that piece.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle29_4.Left - 30 = ctrl2.Left And triangle29_4.Top = ctrl2.Top Then 'si le triangle2 part cote droit
                                        If couleur = 3 Or couleur = 4 Then 'on test ici pour déclencher le chiffrage d'un triangle libéré pour voir ou le mettre
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'cette instruction met dans le chiffre la couleur du triangle
                                            chiffrage()
                                            ' chiffre3d is shared with phase 3, which also writes
                                            ' it; only the phase that ran in this call fills a
                                            ' form from it.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle29_4.Top = triangle29_1.Top
                                            triangle29_4.Left = triangle29_1.Left
                                            triangle29_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece above is checked just as in phase 1, exactly 53 pixels higher at the same
            ' Left with a bottom side of couleur 1 or 4, and its value again goes to chiffre4b.
            If trg2 = 1 Then 'c'est la que l'on controle les triangles proches pour voir si il n'ont pas un triangle à rapporter ( la réserve centrale)
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        'il y a plusieurs technique la nous fixons sur un triangle mais nous testons pour chaque triangle en descendant
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then 'identifie le triangle voisin
                                If ctrl3.Enabled = False Then 'si ctrl3 = false cela veut dire qu'il y au'un triangle de a cote
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle() 'ici je demande la couleur du triangle
                                    ' Any mismatch here goes back to triangle29_1 and ends the
                                    ' handler, with no form and no change to the counter.
                                    If triangle29_4.Top - 53 = ctrl3.Top And triangle29_4.Left = ctrl3.Left Then 'et ici je confirme qu'il est symétrique du triangle bas du milieu
                                        If couleur = 1 Or couleur = 4 Then 'je controle la couleur du triangle symetrique ( pour eviter d'avoir un triangle bas rouge au lieu de bleu par ex.
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b" ' jenvoie la couleur dans fonction chiffrage pour avoir la valeur ( le n°
                                            chiffrage() 'ici je fais un renvoie ( un retour) avec le return de la fonction pour donnée la valeur trouvée.( la couleur en N°
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle29_4.Top = triangle29_1.Top
                                            triangle29_4.Left = triangle29_1.Left
                                            triangle29_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard as in phase 1, repeated for this phase's snapped position before
            ' calc2 is created.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The self-exclusion by name is again required, because the
                                ' snapped triangle29_4 is disabled and shares its own coordinates.
                                If triangle29_4.Top = ctrl4.Top And triangle29_4.Left = ctrl4.Left And ctrl4.Name <> "triangle29_4" Then
                                    triangle29_4.Enabled = True
                                    triangle29_4.Top = triangle29_1.Top
                                    triangle29_4.Left = triangle29_1.Left
                                    triangle29_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' calc2 pairs are laid out as in phase 1, with the sides swapped: the touched piece's
            ' chiffre2g goes with chiffre1d, the left neighbour's chiffre3d with chiffre1g, and
            ' the piece above with chiffre1h.
            If trg2 = 1 Then
                calc2 = New calculseul
                calc2.Show()
                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 2 against chiffre1d = 7 shows "7 - 2", keeping the
                    ' larger value first.
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If

                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If

                    calc2.signe1.Text = ":"
                End If
                ' The second pair appears only when the left neighbour matched in the check that
                ' set trd2.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        ' chiffre1g (3) is triangle29_4's left value and faces the left
                        ' neighbour's right side, whose value is in chiffre3d.
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If

                        calc2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If

                        calc2.signe2.Text = ":"
                    End If
                End If
                ' The third pair reuses chiffre4b and chiffre1h, exactly as in phase 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4b
                        calc2.chiffre6.Text = chiffre1h
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b

                        End If
                        calc2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b

                        End If
                        calc2.signe3.Text = ":"
                    End If
                End If
                ' Missing pairs get the same "/" placeholders and disabled result boxes as in
                ' calc.
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False

                End If

                ' The multiplier prefix rule repeats for calc2, marking only the pairs actually
                ' present.
                If chiffremultiple = 1 Then
                    calc2.m1.Text = (CType(nombrechiffre, String) + " x")
                    calc2.m2.Text = (CType(nombrechiffre, String) + " x")
                    If trd2 = 1 Then
                        calc2.m3.Text = (CType(nombrechiffre, String) + " x")
                        calc2.m4.Text = (CType(nombrechiffre, String) + " x")
                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = (CType(nombrechiffre, String) + " x")
                        calc2.m6.Text = (CType(nombrechiffre, String) + " x")
                    End If
                End If
            End If
        End If
        ' Phase 3 runs only when both side attachments failed, and tries to hang triangle29_4
        ' below a placed piece whose bottom side (suffix "b") shows couleur 1 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle29_4.Top < socle1.Top - triangle1_1.Height Then
                                ' Example: "triangle15_1" gives couleur1 = "coul15_1b", the bottom
                                ' side of that piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Snap window: the drop must be within 10 pixels of a spot 53
                                ' pixels below the candidate at the same Left. Example: candidate
                                ' at Top 100 and a drop at Top 158 gives 158 - 100 - 53 = 5, which
                                ' is in range.
                                If triangle29_4.Top - ctrl.Top - 53 <= 10 And triangle29_4.Top - ctrl.Top - 53 >= -10 And triangle29_4.Left - ctrl.Left <= 10 And triangle29_4.Left - ctrl.Left >= -10 Then ' on test ici pour voir si la valeur de la case maitre est en accord avec le symbole du triangle
                                    If couleur = 1 Or couleur = 4 Then 'on test ici pour déclencher le chiffrage d'un triangle libéré pour voir ou le mettre
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b" 'cette instruction met dans le chiffre la couleur du triangle
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap puts triangle29_4 exactly 53 pixels below the
                                        ' candidate, the same vertical step the other phases use
                                        ' for the piece above.
                                        triangle29_4.Top = ctrl.Top + 53
                                        triangle29_4.Left = ctrl.Left
                                        triangle29_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle29_4.Top = triangle29_1.Top
                                        triangle29_4.Left = triangle29_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After the below-snap, the piece on the left must sit at Left - 30 on the same row
            ' with a right side (suffix "d") of couleur 3 or 4; its value goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d ' on verifie sur la parte droite
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Equality holds only because the snap set exact coordinates,
                                    ' just as in the other phases.
                                    If triangle29_4.Left - 30 = ctrl2.Left And triangle29_4.Top = ctrl2.Top Then 'si le triangle2 part cote droit
                                        If couleur = 3 Or couleur = 4 Then 'on test ici pour déclencher le chiffrage d'un triangle libéré pour voir ou le mettre
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'cette instruction met dans le chiffre la couleur du triangle
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle29_4.Top = triangle29_1.Top
                                            triangle29_4.Left = triangle29_1.Left
                                            triangle29_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Here the third check looks right instead of up: a piece at Left + 30 on the same row
            ' needs a left side (suffix "g") of couleur 2 or 4.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        'il y a plusieurs technique la nous fixons sur un triangle mais nous testons pour chaque triangle en descendant
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then 'identifie le triangle voisin
                                If ctrl3.Enabled = False Then 'si ctrl3 = false cela veut dire qu'il y au'un triangle de a cote
                                    ' The suffix is "g" here, not "b" as in the third check of
                                    ' phases 1 and 2, because this neighbour lies to the right.
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle() 'ici je demande la couleur du triangle
                                    If triangle29_4.Left + 30 = ctrl3.Left And triangle29_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then 'je controle la couleur du triangle symetrique ( pour eviter d'avoir un triangle bas rouge au lieu de bleu par ex.
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g" ' jenvoie la couleur dans fonction chiffrage pour avoir la valeur ( le n°
                                            chiffrage() 'ici je fais un renvoie ( un retour) avec le return de la fonction pour donnée la valeur trouvée.( la couleur en N°
                                            ' The right neighbour's value goes to chiffre4g, which
                                            ' calc3 pairs with chiffre1d.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle29_4.Top = triangle29_1.Top
                                            triangle29_4.Left = triangle29_1.Left
                                            triangle29_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap guard for the below-snap, identical to the earlier ones; a clash sends the
            ' piece back to triangle29_1 before any form opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The name exclusion again stops the disabled, snapped
                                ' triangle29_4 from matching itself.
                                If triangle29_4.Top = ctrl4.Top And triangle29_4.Left = ctrl4.Left And ctrl4.Name <> "triangle29_4" Then
                                    triangle29_4.Enabled = True
                                    triangle29_4.Top = triangle29_1.Top
                                    triangle29_4.Left = triangle29_1.Left
                                    triangle29_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' calc3 pairs: the piece above (chiffre2b) with chiffre1h, the left neighbour
            ' (chiffre3d) with chiffre1g, and the right neighbour (chiffre4g) with chiffre1d.
            If trg3 = 1 Then
                calc3 = New calculseul
                calc3.Show()
                If operation = 1 Then
                    ' Example: operation = 1 with chiffre2b = 4 shows "4 + 3", since chiffre1h is
                    ' 3.
                    calc3.chiffre1.Text = chiffre2b
                    calc3.chiffre2.Text = chiffre1h
                    calc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If

                    calc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If

                    calc3.signe1.Text = ":"
                End If
                ' The second pair appears only when the left neighbour matched, giving trd3 = 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If

                        calc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If

                        calc3.signe2.Text = ":"
                    End If
                End If
                ' In this phase trh3 marks the right neighbour, not a piece above, so the third
                ' pair uses chiffre4g and chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4g
                        calc3.chiffre6.Text = chiffre1d
                        calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' Example: chiffre4g = 9 against chiffre1d = 7 shows "9 - 7"; with 5 it
                        ' becomes "7 - 5".
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g

                        End If
                        calc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g

                        End If
                        calc3.signe3.Text = ":"
                    End If
                End If
                ' Placeholders and disabled boxes are handled as in calc and calc2 for any missing
                ' pair.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False

                End If
                ' The multiplier prefix applies to calc3 in the same way, only on the pairs that
                ' were filled.
                If chiffremultiple = 1 Then
                    calc3.m1.Text = (CType(nombrechiffre, String) + " x")
                    calc3.m2.Text = (CType(nombrechiffre, String) + " x")
                    If trd3 = 1 Then
                        calc3.m3.Text = (CType(nombrechiffre, String) + " x")
                        calc3.m4.Text = (CType(nombrechiffre, String) + " x")
                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = (CType(nombrechiffre, String) + " x")
                        calc3.m6.Text = (CType(nombrechiffre, String) + " x")
                    End If
                End If
            End If
        End If
        ' No phase attached: either nothing placed was within reach or the piece was too low, so
        ' triangle29_4 goes back to triangle29_1's coordinates and its Enabled state is left
        ' unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle29_4.Top = triangle29_1.Top
            triangle29_4.Left = triangle29_1.Left
        End If
        ' Reaching this point with a phase flag set means that phase passed its neighbour and
        ' overlap checks, because every rejection exits the handler earlier.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' compteurtriangle goes up by exactly one per accepted drop, since at most one phase
            ' can attach.
            compteurtriangle = compteurtriangle + 1
            ' The count is shown in the compteur control through an implicit conversion of the
            ' number to text.
            compteur.Text = compteurtriangle

        End If
    End Sub
End Class
