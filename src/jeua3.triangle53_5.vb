' Handles the mouse release on the draggable piece triangle53_5 inside Panel1. It tries to snap
' the piece beside or on top of a piece that is already placed (disabled), checks the neighbours'
' edge codes, and opens a calculseul form showing one operation per touching edge. Three snap
' attempts run in a fixed order: left neighbour, then right neighbour, then the piece underneath.
' Each later attempt runs only if the earlier ones found nothing. Each attempt sets couleur1 and
' calls couleur_triangle before testing couleur, then sets chiffre and calls chiffrage before
' reading chiffred, chiffreg or chiffreh. The class values operation, chiffremultiple and
' nombrechiffre decide how the form is filled. A refused drop returns the piece to triangle53_2's
' coordinates, while an accepted one increments compteurtriangle and shows it in compteur.
Imports System.Media
Imports System.Runtime.InteropServices
Imports AxTransPicture
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every refusal inside an attempt leaves through Exit Sub, so on those paths no calculseul
    ''' form opens and compteurtriangle is not incremented. The reset at the bottom of the routine
    ''' only covers a drop that snapped nowhere.
    ''' </summary>
    Private Sub triangle53_5_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle53_5.MouseUpEvent
        ' Right button (2) hides this piece and shows triangle53_6 on top in its place. The
        ' placement search below does not run.
        If e.button = 2 Then
            triangle53_5.Visible = False
            triangle53_6.Visible = True
            triangle53_6.BringToFront()
            Exit Sub
        End If
        ' A left-button release (1) clears _mouseDown. Any button value other than 2 falls through
        ' to the placement search, so other buttons also run it without touching _mouseDown.
        If e.button = 1 Then
            _mouseDown = False
        End If
        'recherche trg1tr
        trg1 = 0
        ' All nine match flags are zeroed before searching. Later blocks test them to pick the
        ' branch and decide which rows of the form are filled, so a value left from an earlier
        ' drop would open the wrong branch or fill a row.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed edge values of this piece. chiffre1g is paired with a left neighbour's
        ' value, chiffre1d with a right neighbour's, and chiffre1b with the value read from the
        ' piece below or underneath. Changing them alters only the numbers shown in the form, not
        ' where the piece snaps.
        chiffre1g = 1
        chiffre1d = 4
        chiffre1b = 1
        ' Candidate neighbours are found by name: a runs 1 to 61 and b takes 2, 4 and 6, giving
        ' triangle1_2 through triangle61_6. Each name triggers a full scan of Panel1.Controls, so
        ' the search makes 183 passes over the panel. Names with no matching control are simply
        ' never hit.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed, and only those whose Top is
                        ' above socle1.Top minus the height of triangle1_1. A disabled piece at or
                        ' below that line is never a snap target.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'si non enabled
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_4 gives the key "coul12_4d". The trailing letter selects
                            ' which edge of the neighbour is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" ' couleur du triangle testé
                            couleur_triangle()
                            ' The piece must lie within 10 pixels, either way, of the spot 30
                            ' pixels right of the candidate on the same Top. Example: a candidate
                            ' at Left 200, Top 100 and a drop at Left 235, Top 95 give 235 - 230 =
                            ' 5 and 95 - 100 = -5. Both are inside the window, so the piece snaps
                            ' to Left 230, Top 100.
                            If (triangle53_5.Top - ctrl.Top <= 10) And (triangle53_5.Top - ctrl.Top >= -10) And (triangle53_5.Left - (ctrl.Left + 30) <= 10) And (triangle53_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Against a left neighbour only couleur 3 or 4 is accepted. Any
                                ' other value inside the snap window sends the piece straight back
                                ' and ends the routine.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" 'chiffre du triangle
                                    chiffrage()
                                    ' chiffre2d holds the left neighbour's value for row 1 of the
                                    ' form.
                                    chiffre2d = chiffred
                                    ' Snapping writes exact coordinates. This is what lets the
                                    ' later neighbour searches and the overlap check use plain
                                    ' equality instead of a tolerance.
                                    triangle53_5.Top = ctrl.Top
                                    triangle53_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The later refusal paths
                                    ' in this attempt enable it again so it can be dragged once
                                    ' more.
                                    triangle53_5.Enabled = False
                                    ' trg1 = 1 stops the second and third attempts from running
                                    ' and opens the form for this drop.
                                    trg1 = 1
                                Else
                                    ' This is a refusal at the snap stage. The piece goes back to
                                    ' triangle53_2's coordinates, and Enabled is not changed on
                                    ' this path.
                                    triangle53_5.Top = triangle53_2.Top
                                    triangle53_5.Left = triangle53_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next
        'recherche trd1
        If trg1 = 1 Then
            ' With the left side snapped, the piece may also touch a placed piece on its right.
            ' This search looks for one at exactly Left + 30 on the same row and reads that
            ' neighbour's "g" key.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then 'si non enabled
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" ' couleur du triangle testé
                                couleur_triangle()
                                ' Exact comparison: a piece snapped to Left 230, Top 100 matches
                                ' only a placed piece at Left 260, Top 100.
                                If (triangle53_5.Left + 30 = ctrl2.Left) And (triangle53_5.Top = ctrl2.Top) Then
                                    ' On that edge only couleur 1 or 4 is accepted.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" 'chiffre du triangle
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was already snapped and disabled, so a
                                        ' mismatch here undoes the snap. It returns to
                                        ' triangle53_2's position and is enabled again.
                                        triangle53_5.Top = triangle53_2.Top
                                        triangle53_5.Left = triangle53_2.Left
                                        triangle53_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'recherche trh1
        If trg1 = 1 Then
            ' The third neighbour is a placed piece exactly 53 pixels lower at the same Left, read
            ' through its "h" key. Example: a piece at Top 100, Left 230 looks for one at Top 153,
            ' Left 230.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then 'si non enabled
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" ' couleur du triangle testé
                                couleur_triangle()
                                If (triangle53_5.Top + 53 = ctrl3.Top) And (triangle53_5.Left = ctrl3.Left) Then
                                    ' Any couleur from 1 to 4 is accepted below. Any other value
                                    ' undoes the snap, as in the right-neighbour search.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h" 'chiffre du triangle
                                        chiffrage()
                                        ' chiffre4h feeds row 3 and is the same member in all
                                        ' three attempts.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle53_5.Top = triangle53_2.Top
                                        triangle53_5.Left = triangle53_2.Left
                                        triangle53_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'controles qu'il est bien placé
        For h = 1 To 61
            ' The overlap check walks the odd-numbered names triangle1_1 through triangle61_5 (i =
            ' 1, 3, 5). If one of them is placed at exactly the snapped coordinates, the drop is
            ' refused.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then 'si non enabled
                            ' triangle53_5 is itself in this name set and is disabled after a
                            ' snap. Without the name test, the piece would always match its own
                            ' position and be refused.
                            If (triangle53_5.Top = ctrl4.Top) And (triangle53_5.Left = ctrl4.Left) And (ctrl4.Name <> "triangle53_5") Then
                                ' This refusal comes after a successful snap but before the form
                                ' opens. No calculseul is shown and the counter is not
                                ' incremented.
                                triangle53_5.Enabled = True
                                'l'unité est déplacé dans sa position originale

                                triangle53_5.Top = triangle53_2.Top ' recentrage au niveau du cadre unité
                                triangle53_5.Left = triangle53_2.Left
                                triangle53_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'calcul position
        'calcul position =2

        If trg1 = 1 Then
            ' One calculseul form is opened per accepted drop. Row 1 pairs the left neighbour's
            ' chiffre2d with chiffre1g, row 2 the right neighbour's chiffre3g with chiffre1d, and
            ' row 3 the piece below with chiffre1b.
            Dim dernierecalcul4 As New calculseul
            dernierecalcul4.Show()
            ' operation selects the sign. For a value outside 1 to 4, this code writes nothing to
            ' row 1.
            If operation = 1 Then 'si addition
                dernierecalcul4.chiffre1.Text = chiffre2d
                dernierecalcul4.chiffre2.Text = chiffre1g
                dernierecalcul4.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the greater value first by the > comparison. Example: chiffre2d
                ' = 3 and chiffre1g = 7 give chiffre1 = 7 and chiffre2 = 3. Equal values take the
                ' Else branch and show the same pair.
                If chiffre2d > chiffre1g Then
                    dernierecalcul4.chiffre1.Text = chiffre2d
                    dernierecalcul4.chiffre2.Text = chiffre1g
                Else
                    dernierecalcul4.chiffre1.Text = chiffre1g
                    dernierecalcul4.chiffre2.Text = chiffre2d
                End If
                dernierecalcul4.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. That coin flip decides which factor is written first. Randomize reseeds
                ' from the system timer before each flip.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    dernierecalcul4.chiffre1.Text = chiffre2d
                    dernierecalcul4.chiffre2.Text = chiffre1g
                Else
                    dernierecalcul4.chiffre1.Text = chiffre1g
                    dernierecalcul4.chiffre2.Text = chiffre2d
                End If
                dernierecalcul4.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same greater-first ordering as subtraction, with ":" as its
                ' sign.
                If chiffre2d > chiffre1g Then
                    dernierecalcul4.chiffre1.Text = chiffre2d
                    dernierecalcul4.chiffre2.Text = chiffre1g
                Else
                    dernierecalcul4.chiffre1.Text = chiffre1g
                    dernierecalcul4.chiffre2.Text = chiffre2d
                End If
                dernierecalcul4.signe1.Text = ":"

            End If
            ' Row 2 is filled only when the right-neighbour search matched. Otherwise it receives
            ' placeholders further down.
            If trd1 = 1 Then
                If operation = 1 Then 'si addition
                    dernierecalcul4.chiffre3.Text = chiffre3g
                    dernierecalcul4.chiffre4.Text = chiffre1d
                    dernierecalcul4.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        dernierecalcul4.chiffre3.Text = chiffre3g
                        dernierecalcul4.chiffre4.Text = chiffre1d
                    Else
                        dernierecalcul4.chiffre3.Text = chiffre1d
                        dernierecalcul4.chiffre4.Text = chiffre3g
                    End If
                    dernierecalcul4.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        dernierecalcul4.chiffre3.Text = chiffre3g
                        dernierecalcul4.chiffre4.Text = chiffre1d
                    Else
                        dernierecalcul4.chiffre3.Text = chiffre1d
                        dernierecalcul4.chiffre4.Text = chiffre3g
                    End If
                    dernierecalcul4.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        dernierecalcul4.chiffre3.Text = chiffre3g
                        dernierecalcul4.chiffre4.Text = chiffre1d
                    Else
                        dernierecalcul4.chiffre3.Text = chiffre1d
                        dernierecalcul4.chiffre4.Text = chiffre3g
                    End If
                    dernierecalcul4.signe2.Text = ":"

                End If
            End If
            ' Row 3 is filled only when a placed piece was found directly below.
            If trh1 = 1 Then
                If operation = 1 Then 'si addition
                    dernierecalcul4.chiffre5.Text = chiffre4h
                    dernierecalcul4.chiffre6.Text = chiffre1b
                    dernierecalcul4.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        dernierecalcul4.chiffre5.Text = chiffre4h
                        dernierecalcul4.chiffre6.Text = chiffre1b
                    Else
                        dernierecalcul4.chiffre5.Text = chiffre1b
                        dernierecalcul4.chiffre6.Text = chiffre4h
                    End If
                    dernierecalcul4.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        dernierecalcul4.chiffre5.Text = chiffre4h
                        dernierecalcul4.chiffre6.Text = chiffre1b
                    Else
                        dernierecalcul4.chiffre5.Text = chiffre1b
                        dernierecalcul4.chiffre6.Text = chiffre4h
                    End If
                    dernierecalcul4.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        dernierecalcul4.chiffre5.Text = chiffre4h
                        dernierecalcul4.chiffre6.Text = chiffre1b
                    Else
                        dernierecalcul4.chiffre5.Text = chiffre1b
                        dernierecalcul4.chiffre6.Text = chiffre4h
                    End If
                    dernierecalcul4.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows "/" in its numbers and result box, and the result
            ' box is disabled.
            If trd1 = 0 Then
                dernierecalcul4.chiffre3.Text = "/"
                dernierecalcul4.chiffre4.Text = "/"
                dernierecalcul4.resultat2.Text = "/"
                dernierecalcul4.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                dernierecalcul4.chiffre5.Text = "/"
                dernierecalcul4.chiffre6.Text = "/"
                dernierecalcul4.resultat3.Text = "/"
                dernierecalcul4.resultat3.Enabled = False
            End If
            ' When neither extra neighbour was found, the total field is also set to "/" and
            ' disabled, leaving only row 1 active.
            If trd1 = 0 And trh1 = 0 Then
                dernierecalcul4.total.Text = "/"
                dernierecalcul4.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row gets prefix labels of nombrechiffre
            ' followed by " x". For nombrechiffre = 10 they read "10 x". The labels of placeholder
            ' rows are left untouched.
            If chiffremultiple = 1 Then
                dernierecalcul4.m1.Text = nombrechiffre & " x"
                dernierecalcul4.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    dernierecalcul4.m3.Text = nombrechiffre & " x"
                    dernierecalcul4.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    dernierecalcul4.m5.Text = nombrechiffre & " x"
                    dernierecalcul4.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        'si triangle 2
        If trg1 = 0 Then
            ' The second attempt runs only if no left neighbour was found. The piece is tested
            ' against the spot 30 pixels left of a placed piece, so the candidate becomes its
            ' right neighbour and its "g" key is read.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'si non enabled
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" ' couleur du triangle testé
                                couleur_triangle()
                                ' Example: a candidate at Left 200, Top 100 gives a target of Left
                                ' 170. A drop at Left 178, Top 104 is 8 and 4 pixels off, so it
                                ' snaps to Left 170, Top 100.
                                If (triangle53_5.Top - ctrl.Top <= 10) And (triangle53_5.Top - ctrl.Top >= -10) And (triangle53_5.Left - (ctrl.Left - 30) <= 10) And (triangle53_5.Left - (ctrl.Left - 30) >= -10) Then
                                    ' Against a right neighbour only couleur 1 or 4 is accepted,
                                    ' the same rule as the right-side search of the first attempt.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" 'chiffre du triangle
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle53_5.Top = ctrl.Top
                                        triangle53_5.Left = ctrl.Left - 30
                                        triangle53_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is written to 1 only on this branch, and this
                                        ' handler never resets it.
                                        gauche = 1
                                    Else

                                        triangle53_5.Top = triangle53_2.Top
                                        triangle53_5.Left = triangle53_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            'recherche trd2
            If trg2 = 1 Then
                ' Next comes the other side: a placed piece exactly 30 pixels left on the same
                ' row, read through its "d" key and accepted only for couleur 3 or 4.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'si non enabled
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" ' couleur du triangle testé
                                    couleur_triangle()
                                    If (triangle53_5.Left - 30 = ctrl2.Left) And (triangle53_5.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'chiffre du triangle
                                            chiffrage()
                                            ' chiffre3d feeds row 2 of the form, paired with
                                            ' chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle53_5.Top = triangle53_2.Top
                                            triangle53_5.Left = triangle53_2.Left
                                            triangle53_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'recherchetrh2
            If trg2 = 1 Then
                ' This is the same search below as in the first attempt, writing chiffre4h and
                ' trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'si non enabled
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" ' couleur du triangle testé
                                    couleur_triangle()
                                    If (triangle53_5.Top + 53 = ctrl3.Top) And (triangle53_5.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h" 'chiffre du triangle
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle53_5.Top = triangle53_2.Top
                                            triangle53_5.Left = triangle53_2.Left
                                            triangle53_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'controles qu'il est bien placé
            For h = 1 To 61
                ' This is the same overlap refusal as after the first attempt, again excluding the
                ' piece's own name.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then 'si non enabled
                                If (triangle53_5.Top = ctrl4.Top) And (triangle53_5.Left = ctrl4.Left) And (ctrl4.Name <> "triangle53_5") Then
                                    triangle53_5.Enabled = True
                                    'l'unité est déplacé dans sa position originale

                                    triangle53_5.Top = triangle53_2.Top ' recentrage au niveau du cadre unité
                                    triangle53_5.Left = triangle53_2.Left
                                    triangle53_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'calcul position
            'calcul position =2
            If trg2 = 1 Then
                ' The pairing differs from the first attempt. Row 1 uses the right neighbour's
                ' chiffre2g with chiffre1d, and row 2 the left neighbour's chiffre3d with
                ' chiffre1g.
                Dim dernierecalcul4 As New calculseul
                dernierecalcul4.Show()
                If operation = 1 Then 'si addition
                    dernierecalcul4.chiffre1.Text = chiffre2g
                    dernierecalcul4.chiffre2.Text = chiffre1d
                    dernierecalcul4.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 9 and chiffre1d = 4 give 9 - 4. With chiffre2g = 2, the
                    ' Else branch shows 4 - 2.
                    If chiffre2g > chiffre1d Then
                        dernierecalcul4.chiffre1.Text = chiffre2g
                        dernierecalcul4.chiffre2.Text = chiffre1d
                    Else
                        dernierecalcul4.chiffre1.Text = chiffre1d
                        dernierecalcul4.chiffre2.Text = chiffre2g
                    End If
                    dernierecalcul4.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' The same coin flip as in the first attempt decides the order of the two
                    ' factors.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        dernierecalcul4.chiffre1.Text = chiffre2g
                        dernierecalcul4.chiffre2.Text = chiffre1d
                    Else
                        dernierecalcul4.chiffre1.Text = chiffre1d
                        dernierecalcul4.chiffre2.Text = chiffre2g
                    End If
                    dernierecalcul4.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        dernierecalcul4.chiffre1.Text = chiffre2g
                        dernierecalcul4.chiffre2.Text = chiffre1d
                    Else
                        dernierecalcul4.chiffre1.Text = chiffre1d
                        dernierecalcul4.chiffre2.Text = chiffre2g
                    End If
                    dernierecalcul4.signe1.Text = ":"

                End If
                If trd2 = 1 Then
                    If operation = 1 Then 'si addition
                        dernierecalcul4.chiffre3.Text = chiffre3d
                        dernierecalcul4.chiffre4.Text = chiffre1g
                        dernierecalcul4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            dernierecalcul4.chiffre3.Text = chiffre3d
                            dernierecalcul4.chiffre4.Text = chiffre1g
                        Else
                            dernierecalcul4.chiffre3.Text = chiffre1g
                            dernierecalcul4.chiffre4.Text = chiffre3d
                        End If
                        dernierecalcul4.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            dernierecalcul4.chiffre3.Text = chiffre3d
                            dernierecalcul4.chiffre4.Text = chiffre1g
                        Else
                            dernierecalcul4.chiffre3.Text = chiffre1g
                            dernierecalcul4.chiffre4.Text = chiffre3d
                        End If
                        dernierecalcul4.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            dernierecalcul4.chiffre3.Text = chiffre3d
                            dernierecalcul4.chiffre4.Text = chiffre1g
                        Else
                            dernierecalcul4.chiffre3.Text = chiffre1g
                            dernierecalcul4.chiffre4.Text = chiffre3d
                        End If
                        dernierecalcul4.signe2.Text = ":"

                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then 'si addition
                        dernierecalcul4.chiffre5.Text = chiffre4h
                        dernierecalcul4.chiffre6.Text = chiffre1b
                        dernierecalcul4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            dernierecalcul4.chiffre5.Text = chiffre4h
                            dernierecalcul4.chiffre6.Text = chiffre1b
                        Else
                            dernierecalcul4.chiffre5.Text = chiffre1b
                            dernierecalcul4.chiffre6.Text = chiffre4h
                        End If
                        dernierecalcul4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            dernierecalcul4.chiffre5.Text = chiffre4h
                            dernierecalcul4.chiffre6.Text = chiffre1b
                        Else
                            dernierecalcul4.chiffre5.Text = chiffre1b
                            dernierecalcul4.chiffre6.Text = chiffre4h
                        End If
                        dernierecalcul4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            dernierecalcul4.chiffre5.Text = chiffre4h
                            dernierecalcul4.chiffre6.Text = chiffre1b
                        Else
                            dernierecalcul4.chiffre5.Text = chiffre1b
                            dernierecalcul4.chiffre6.Text = chiffre4h
                        End If
                        dernierecalcul4.signe3.Text = ":"
                    End If
                End If
                ' Placeholder handling mirrors the first attempt, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    dernierecalcul4.chiffre3.Text = "/"
                    dernierecalcul4.chiffre4.Text = "/"
                    dernierecalcul4.resultat2.Text = "/"
                    dernierecalcul4.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    dernierecalcul4.chiffre5.Text = "/"
                    dernierecalcul4.chiffre6.Text = "/"
                    dernierecalcul4.resultat3.Text = "/"
                    dernierecalcul4.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    dernierecalcul4.total.Text = "/"
                    dernierecalcul4.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as in the first attempt, keyed on
                ' trd2 and trh2.
                If chiffremultiple = 1 Then
                    dernierecalcul4.m1.Text = nombrechiffre & " x"
                    dernierecalcul4.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        dernierecalcul4.m3.Text = nombrechiffre & " x"
                        dernierecalcul4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        dernierecalcul4.m5.Text = nombrechiffre & " x"
                        dernierecalcul4.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If
        'trg3
        If trg1 = 0 And trg2 = 0 Then
            ' The third attempt runs only when neither side matched. The piece sits on top of a
            ' placed piece, snapping 53 pixels above it at the same Left, and reads the
            ' candidate's "h" key.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'si non enabled
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" ' couleur du triangle testé
                                couleur_triangle()
                                ' Example: a candidate at Top 200, Left 120 and a drop at Top 150,
                                ' Left 125 give 150 - 200 + 53 = 3 and 125 - 120 = 5, both within
                                ' 10. The piece snaps to Top 147, Left 120.
                                If (triangle53_5.Top - ctrl.Top + 53 <= 10) And (triangle53_5.Top - ctrl.Top + 53 >= -10) And (triangle53_5.Left - ctrl.Left <= 10) And (triangle53_5.Left - ctrl.Left >= -10) Then
                                    ' Any couleur from 1 to 4 accepts the piece underneath.
                                    ' Otherwise the piece returns to triangle53_2's position.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h" 'chiffre du triangle
                                        chiffrage()
                                        ' chiffre2h becomes row 1's first value in this attempt,
                                        ' paired with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle53_5.Top = ctrl.Top - 53
                                        triangle53_5.Left = ctrl.Left
                                        triangle53_5.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle53_5.Top = triangle53_2.Top
                                        triangle53_5.Left = triangle53_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            'recherche trd3
            If trg3 = 1 Then
                ' After snapping on top, the code looks for a placed piece exactly 30 pixels left
                ' on the same row. It reads that piece's "d" key and accepts it for couleur 3 or
                ' 4.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'si non enabled
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" ' couleur du triangle testé
                                    couleur_triangle()
                                    If (triangle53_5.Left - 30 = ctrl2.Left) And (triangle53_5.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'chiffre du triangle
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle53_5.Top = triangle53_2.Top
                                            triangle53_5.Left = triangle53_2.Left
                                            triangle53_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'recherche trg3
            If trg3 = 1 Then
                ' The code then looks for a placed piece exactly 30 pixels right, read through its
                ' "g" key and accepted for couleur 1 or 4. A match stores chiffre3g and also sets
                ' trd3.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'si non enabled
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" ' couleur du triangle testé
                                    couleur_triangle()
                                    If (triangle53_5.Left + 30 = ctrl3.Left) And (triangle53_5.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g" 'chiffre du triangle
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle53_5.Top = triangle53_2.Top
                                            triangle53_5.Left = triangle53_2.Left
                                            triangle53_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'controles qu'il est bien placé
            For h = 1 To 61
                ' This is the same overlap refusal as in the other two attempts.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then 'si non enabled
                                If (triangle53_5.Top = ctrl4.Top) And (triangle53_5.Left = ctrl4.Left) And (ctrl4.Name <> "triangle53_5") Then
                                    triangle53_5.Enabled = True
                                    'l'unité est déplacé dans sa position originale

                                    triangle53_5.Top = triangle53_2.Top ' recentrage au niveau du cadre unité
                                    triangle53_5.Left = triangle53_2.Left
                                    triangle53_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'calcul position
            'calcul position =2
            If trg3 = 1 Then
                ' Row 1 pairs chiffre2h, from the piece underneath, with chiffre1b. When trd3 is
                ' 1, row 2 pairs chiffre3d with chiffre1g.
                Dim dernierecalcul4 As New calculseul
                dernierecalcul4.Show()
                If operation = 1 Then 'si addition
                    dernierecalcul4.chiffre1.Text = chiffre2h
                    dernierecalcul4.chiffre2.Text = chiffre1b
                    dernierecalcul4.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2h = 5 and chiffre1b = 1 give chiffre1 = 5 and chiffre2 = 1
                    ' with the "-" sign.
                    If chiffre2h > chiffre1b Then
                        dernierecalcul4.chiffre1.Text = chiffre2h
                        dernierecalcul4.chiffre2.Text = chiffre1b
                    Else
                        dernierecalcul4.chiffre1.Text = chiffre1b
                        dernierecalcul4.chiffre2.Text = chiffre2h
                    End If
                    dernierecalcul4.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        dernierecalcul4.chiffre1.Text = chiffre2h
                        dernierecalcul4.chiffre2.Text = chiffre1b
                    Else
                        dernierecalcul4.chiffre1.Text = chiffre1b
                        dernierecalcul4.chiffre2.Text = chiffre2h
                    End If
                    dernierecalcul4.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        dernierecalcul4.chiffre1.Text = chiffre2h
                        dernierecalcul4.chiffre2.Text = chiffre1b
                    Else
                        dernierecalcul4.chiffre1.Text = chiffre1b
                        dernierecalcul4.chiffre2.Text = chiffre2h
                    End If
                    dernierecalcul4.signe1.Text = ":"

                End If
                If trd3 = 1 Then
                    If operation = 1 Then 'si addition
                        dernierecalcul4.chiffre3.Text = chiffre3d
                        dernierecalcul4.chiffre4.Text = chiffre1g
                        dernierecalcul4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            dernierecalcul4.chiffre3.Text = chiffre3d
                            dernierecalcul4.chiffre4.Text = chiffre1g
                        Else
                            dernierecalcul4.chiffre3.Text = chiffre1g
                            dernierecalcul4.chiffre4.Text = chiffre3d
                        End If
                        dernierecalcul4.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            dernierecalcul4.chiffre3.Text = chiffre3d
                            dernierecalcul4.chiffre4.Text = chiffre1g
                        Else
                            dernierecalcul4.chiffre3.Text = chiffre1g
                            dernierecalcul4.chiffre4.Text = chiffre3d
                        End If
                        dernierecalcul4.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            dernierecalcul4.chiffre3.Text = chiffre3d
                            dernierecalcul4.chiffre4.Text = chiffre1g
                        Else
                            dernierecalcul4.chiffre3.Text = chiffre1g
                            dernierecalcul4.chiffre4.Text = chiffre3d
                        End If
                        dernierecalcul4.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then 'si addition
                        dernierecalcul4.chiffre5.Text = chiffre4h
                        dernierecalcul4.chiffre6.Text = chiffre1b
                        dernierecalcul4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            dernierecalcul4.chiffre5.Text = chiffre4h
                            dernierecalcul4.chiffre6.Text = chiffre1b
                        Else
                            dernierecalcul4.chiffre5.Text = chiffre1b
                            dernierecalcul4.chiffre6.Text = chiffre4h
                        End If
                        dernierecalcul4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            dernierecalcul4.chiffre5.Text = chiffre4h
                            dernierecalcul4.chiffre6.Text = chiffre1b
                        Else
                            dernierecalcul4.chiffre5.Text = chiffre1b
                            dernierecalcul4.chiffre6.Text = chiffre4h
                        End If
                        dernierecalcul4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            dernierecalcul4.chiffre5.Text = chiffre4h
                            dernierecalcul4.chiffre6.Text = chiffre1b
                        Else
                            dernierecalcul4.chiffre5.Text = chiffre1b
                            dernierecalcul4.chiffre6.Text = chiffre4h
                        End If
                        dernierecalcul4.signe3.Text = ":"
                    End If
                End If
                ' Missing rows get "/" and a disabled result box, as in the other attempts.
                If trd3 = 0 Then
                    dernierecalcul4.chiffre3.Text = "/"
                    dernierecalcul4.chiffre4.Text = "/"
                    dernierecalcul4.resultat2.Text = "/"
                    dernierecalcul4.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    dernierecalcul4.chiffre5.Text = "/"
                    dernierecalcul4.chiffre6.Text = "/"
                    dernierecalcul4.resultat3.Text = "/"
                    dernierecalcul4.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    dernierecalcul4.total.Text = "/"
                    dernierecalcul4.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    dernierecalcul4.m1.Text = nombrechiffre & " x"
                    dernierecalcul4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        dernierecalcul4.m3.Text = nombrechiffre & " x"
                        dernierecalcul4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        dernierecalcul4.m5.Text = nombrechiffre & " x"
                        dernierecalcul4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If
        'affiche ok
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            'compteur triangles trouvés
            compteurtriangle = compteurtriangle + 1
            ' Only a snap that passed every colour and overlap check reaches this point. Each such
            ' drop adds one to compteurtriangle and shows the new value in compteur.
            compteur.Text = compteurtriangle

        End If

        'récolage non trouvé
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No attempt found a placed piece within its snap window, so the piece returns to
            ' triangle53_2's coordinates. Enabled is not changed here.
            triangle53_5.Top = triangle53_2.Top
            triangle53_5.Left = triangle53_2.Left
        End If
    End Sub
End Class
