' Handles the mouse release on the draggable triangle40_5 piece. A right click swaps it for
' triangle40_6. A drop tries, in order, to snap the piece 30 pixels right of a disabled triangle,
' 30 pixels left of one, or 53 pixels above one. Each edge test sets couleur1 or chiffre, calls
' couleur_triangle or chiffrage, then reads couleur or one of chiffred, chiffreg and chiffreh, so
' that order of steps must be kept. A successful snap checks the piece's other neighbours, undoes
' the drop if a disabled odd-numbered triangle already sits on the same spot, opens a calculseul
' filled with one operand row per matching edge, and raises the placed-piece counter. A failed
' colour test, an overlap or no snap at all sends the piece back to triangle40_2's Top and Left.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Apart from the right-click branch, the handler ends in one of two ways: the piece is left
    ''' snapped and disabled next to placed triangles, or it is moved back to triangle40_2's Top and
    ''' Left. Every rejection leaves through Exit Sub at once, so no later phase ever sees a drop
    ''' that has only been partly checked.
    ''' </summary>
    Private Sub triangle40_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_5.MouseUpEvent
        ' There is one calculseul per kind of snap: calculseuleur for the slot right of a target,
        ' calculseuleur1 for the slot left of it, and calculseuleur2 for the slot above it. At
        ' most one is created per call, because each later phase runs only while the earlier flags
        ' are still 0.
        Dim calculseuleur As calculseul
        Dim calculseuleur1 As calculseul
        Dim calculseuleur2 As calculseul

        ' After a right click the handler does not go on with the checks below.
        If e.button = 2 Then 'on retourne le triangle qui a été cliqué droit
            ' triangle40_6 is shown at its own Top and Left, because this handler never moves it.
            ' BringToFront raises it above the other controls in Panel1's z-order.
            triangle40_5.Visible = False
            triangle40_6.Visible = True
            triangle40_6.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then 'on met notre bouton de la souris en fonction
            ' Only a left release clears _mouseDown. Any other button value, such as 4, still goes
            ' on to the fitting logic below with _mouseDown left unchanged.
            _mouseDown = False
        End If

        ' All nine flags are cleared on every release because they are not locals. A 1 left over
        ' from an earlier drop would make phases 2 and 3 skip, or fill operand rows for neighbours
        ' this drop never matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed edge values of this piece. In the rows built below, chiffre1g (7) is
        ' set against a value read from the triangle to its left, chiffre1d (8) against one to its
        ' right, and chiffre1b (8) against one 53 pixels below.
        chiffre1g = 7
        chiffre1d = 8
        chiffre1b = 8
        ' Targets are looked up by name, not by a single pass over Panel1. Row numbers 1 to 61 and
        ' columns 2, 4, 6 give 183 names, and Panel1.Controls is scanned in full for each one, so
        ' a name not present in the panel is simply skipped. Only even-numbered names can act as
        ' snap targets; the odd-numbered ones are used by the overlap test further down.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Example: a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is the same marker this handler puts on the piece when
                        ' it snaps it. The Top bound requires the target's top to lie more than
                        ' one triangle1_1 height above socle1's top; the neighbour searches that
                        ' follow have no such bound.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'on limite la recherche sur les triangles inferieur et désactivé
                            ' Mid starting at position 9 drops the eight characters of "triangle"
                            ' and keeps the row_column suffix, so "triangle12_4" becomes
                            ' "coul12_4d". The length of 12 only caps the copy and never shortens
                            ' a suffix this loop can produce.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every disabled, named candidate before the
                            ' distance test. couleur1 must already hold the key, and couleur is
                            ' read only when the drop turns out to be close enough.
                            couleur_triangle()
                            ' The snap window is 10 pixels on each axis around the slot 30 pixels
                            ' right of the target. Example: a target at Top 200, Left 100 with the
                            ' piece dropped at Top 205, Left 124 gives differences of 5 and -6,
                            ' both inside the window, so the piece moves to Top 200, Left 130.
                            If (triangle40_5.Top - ctrl.Top <= 10 And triangle40_5.Top - ctrl.Top >= -10) And (triangle40_5.Left - (ctrl.Left + 30) <= 10 And triangle40_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 3 or 4 accepts this edge. Any other value at a slot
                                ' within range rejects the whole drop at once, even if a later
                                ' candidate in the loop would have matched.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage runs with chiffre holding the same key as
                                    ' couleur1. chiffred is copied into chiffre2d straight away,
                                    ' because the next chiffrage call in the neighbour checks
                                    ' reuses the shared result fields.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece takes the target's exact coordinates plus 30. The
                                    ' neighbour tests below rely on this, because they compare
                                    ' with = and allow no tolerance.
                                    triangle40_5.Top = ctrl.Top
                                    triangle40_5.Left = ctrl.Left + 30
                                    ' Disabled is what every search in this handler treats as
                                    ' placed. It also lets the overlap test see this piece, which
                                    ' is why that test then has to exclude it by name.
                                    triangle40_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle40_2's Top and Left are the home position used for
                                    ' every rejection in this handler.
                                    triangle40_5.Top = triangle40_2.Top
                                    triangle40_5.Left = triangle40_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This runs only after a phase-1 snap. It looks for a placed triangle exactly 30 pixels to
        ' the right at the same Top and tests that triangle's "g" key.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then 'on limite la recherche sur les triangles inferieur et désactivé
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is enough because the snap copied coordinates
                                ' from a placed control. A neighbour that is off by even one pixel
                                ' is not found and simply leaves trd1 at 0.
                                If triangle40_5.Left + 30 = ctrl2.Left And triangle40_5.Top = ctrl2.Top Then
                                    ' couleur 2 or 4 accepts this neighbour, and its chiffreg
                                    ' becomes chiffre3g for operand row 2. A mismatch undoes the
                                    ' whole drop, not just this row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle40_5.Top = triangle40_2.Top
                                        triangle40_5.Left = triangle40_2.Left
                                        ' Enabled is restored because the snap had disabled the
                                        ' piece. Without this, the piece sent home would still
                                        ' look placed to these searches.
                                        triangle40_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This is the neighbour check below the piece, also only after a phase-1 snap. A placed
        ' triangle at Top + 53 with the same Left is tested on its "h" key with couleur 1 or 4,
        ' and a match fills chiffre4h for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then 'on limite la recherche sur les triangles inferieur et désactivé
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The vertical offset is 53, while the horizontal offset is 30
                                ' throughout. Both must agree with how placed triangles are laid
                                ' out in Panel1, or no neighbour is ever found.
                                If triangle40_5.Top + 53 = ctrl3.Top And triangle40_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle40_5.Top = triangle40_2.Top
                                        triangle40_5.Left = triangle40_2.Left
                                        triangle40_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '---------------------------------------------On teste les cases active--------------------------------------
        For h = 1 To 61 'on fait varier les lignes ou se trouvent les triangles inferieur
            ' This is the overlap test over odd-numbered names (columns 1, 3, 5). If a disabled
            ' one sits at exactly the piece's Top and Left, the drop is undone. It also runs when
            ' trg1 is 0, and then it compares against the piece's raw drop position.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then 'on limite la recherche sur les triangles inferieur et désactivé
                            ' The name check stops triangle40_5 from matching itself. Its own name
                            ' belongs to this odd-numbered set, and it is disabled after a snap.
                            If triangle40_5.Top = ctrl4.Top And triangle40_5.Left = ctrl4.Left And ctrl4.Name <> "triangle40_5" Then
                                triangle40_5.Enabled = True
                                triangle40_5.Top = triangle40_2.Top
                                triangle40_5.Left = triangle40_2.Left
                                triangle40_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '----------------------------------------------------------------------------------------------------
        If trg1 = 1 Then
            ' A new calculseul is shown for this snap and then filled row by row. Row 1 is always
            ' set from the target. Rows 2 and 3 are set only when trd1 or trh1 is 1, and are
            ' otherwise replaced with "/" further down.
            calculseuleur = New calculseul
            calculseuleur.Show()
            ' operation picks the sign and the operand order. 1 keeps the neighbour's value first;
            ' 2 and 4 put the value that compares greater first; 3 picks the order at random.
            If operation = 1 Then
                calculseuleur.chiffre1.Text = chiffre2d
                calculseuleur.chiffre2.Text = chiffre1g
                calculseuleur.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: in mode 2 with chiffre2d = 3 and chiffre1g = 7, the test fails, so the
                ' row reads 7 - 3 rather than 3 - 7.
                If chiffre2d > chiffre1g Then
                    calculseuleur.chiffre1.Text = chiffre2d
                    calculseuleur.chiffre2.Text = chiffre1g
                Else
                    calculseuleur.chiffre1.Text = chiffre1g
                    calculseuleur.chiffre2.Text = chiffre2d
                End If
                calculseuleur.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()                          ' Initialise le générateur de nombres aléatoires.
                ' Rnd returns a value from 0 up to but not including 1. Example: Rnd() = 0.73
                ' gives 2.46, so mul is 2 and chiffre1g is shown first; any Rnd() below 0.5 gives
                ' mul 1.
                mul = Int((2 * Rnd()) + 1)           ' Génére un nombre aléatoire compris entre 1 et 2.
                If mul = 1 Then
                    calculseuleur.chiffre1.Text = chiffre2d
                    calculseuleur.chiffre2.Text = chiffre1g
                Else
                    calculseuleur.chiffre1.Text = chiffre1g
                    calculseuleur.chiffre2.Text = chiffre2d
                End If
                calculseuleur.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first ordering as subtraction, and only the sign
                ' differs.
                If chiffre2d > chiffre1g Then
                    calculseuleur.chiffre1.Text = chiffre2d
                    calculseuleur.chiffre2.Text = chiffre1g
                Else
                    calculseuleur.chiffre1.Text = chiffre1g
                    calculseuleur.chiffre2.Text = chiffre2d
                End If
                calculseuleur.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's chiffre3g with chiffre1d, following the same
            ' four operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseuleur.chiffre3.Text = chiffre3g
                    calculseuleur.chiffre4.Text = chiffre1d
                    calculseuleur.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseuleur.chiffre3.Text = chiffre3g
                        calculseuleur.chiffre4.Text = chiffre1d
                    Else
                        calculseuleur.chiffre3.Text = chiffre1d
                        calculseuleur.chiffre4.Text = chiffre3g
                    End If
                    calculseuleur.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()                          ' Initialise le générateur de nombres aléatoires.
                    mul = Int((2 * Rnd()) + 1)           ' Génére un nombre aléatoire compris entre 1 et 2.
                    If mul = 1 Then
                        calculseuleur.chiffre3.Text = chiffre3g
                        calculseuleur.chiffre4.Text = chiffre1d
                    Else
                        calculseuleur.chiffre3.Text = chiffre1d
                        calculseuleur.chiffre4.Text = chiffre3g
                    End If
                    calculseuleur.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseuleur.chiffre3.Text = chiffre3g
                        calculseuleur.chiffre4.Text = chiffre1d
                    Else
                        calculseuleur.chiffre3.Text = chiffre1d
                        calculseuleur.chiffre4.Text = chiffre3g
                    End If
                    calculseuleur.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b, following the same four
            ' rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseuleur.chiffre5.Text = chiffre4h
                    calculseuleur.chiffre6.Text = chiffre1b
                    calculseuleur.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseuleur.chiffre5.Text = chiffre4h
                        calculseuleur.chiffre6.Text = chiffre1b
                    Else
                        calculseuleur.chiffre5.Text = chiffre1b
                        calculseuleur.chiffre6.Text = chiffre4h
                    End If
                    calculseuleur.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()                          ' Initialise le générateur de nombres aléatoires.
                    mul = Int((2 * Rnd()) + 1)           ' Génére un nombre aléatoire compris entre 1 et 2.
                    If mul = 1 Then
                        calculseuleur.chiffre5.Text = chiffre4h
                        calculseuleur.chiffre6.Text = chiffre1b
                    Else
                        calculseuleur.chiffre5.Text = chiffre1b
                        calculseuleur.chiffre6.Text = chiffre4h
                    End If
                    calculseuleur.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseuleur.chiffre5.Text = chiffre4h
                        calculseuleur.chiffre6.Text = chiffre1b
                    Else
                        calculseuleur.chiffre5.Text = chiffre1b
                        calculseuleur.chiffre6.Text = chiffre4h
                    End If
                    calculseuleur.signe3.Text = ":"
                End If
            End If

            ' A row with no matching neighbour shows "/" in both operands and in its result, and
            ' that result is disabled, so only filled rows stay enabled.
            If trd1 = 0 Then
                calculseuleur.chiffre3.Text = "/"
                calculseuleur.chiffre4.Text = "/"
                calculseuleur.resultat2.Text = "/"
                calculseuleur.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseuleur.chiffre5.Text = "/"
                calculseuleur.chiffre6.Text = "/"
                calculseuleur.resultat3.Text = "/"
                calculseuleur.resultat3.Enabled = False
            End If
            ' total stays enabled whenever at least one of rows 2 and 3 is filled. With row 1
            ' alone, it shows "/" and is disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseuleur.total.Text = "/"
                calculseuleur.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each filled row show nombrechiffre
            ' followed by " x"; for example, 3 gives "3 x". The labels for empty rows are left
            ' untouched.
            If chiffremultiple = 1 Then 'si le jouer  cocher la case chiffre multiple
                calculseuleur.m1.Text = nombrechiffre & " x" 'on affiche
                calculseuleur.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseuleur.m3.Text = nombrechiffre & " x" 'on affiche
                    calculseuleur.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseuleur.m5.Text = nombrechiffre & " x" 'on affiche
                    calculseuleur.m6.Text = nombrechiffre & " x"
                End If
            End If
            '---------------------------------------------------------------------------------------------
        End If

        ' Phase 2 runs only when phase 1 found no target. It follows the same steps mirrored: the
        ' piece snaps 30 pixels to the left of a placed target, whose "g" key is tested with
        ' couleur 2 or 4.
        If trg1 = 0 Then
            '---------------------------------------------------------
            '-----------------------------------------------coté droit du triangle
            For a = 1 To 61
                ' This uses the same 183-name scan over even-numbered triangles, and the same Top
                ' bound against socle1, as phase 1.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'on limite la recherche sur les triangles inferieur et désactivé
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a target at Top 200, Left 100 with the piece at Top
                                ' 195, Left 78 gives differences of -5 and 8, both within 10, so
                                ' the piece moves to Top 200, Left 70.
                                If (triangle40_5.Top - ctrl.Top <= 10 And triangle40_5.Top - ctrl.Top >= -10) And (triangle40_5.Left - (ctrl.Left - 30) <= 10 And triangle40_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        ' As in phase 1, exact coordinates are copied so the
                                        ' equality-based neighbour checks can find adjacent
                                        ' pieces.
                                        triangle40_5.Top = ctrl.Top
                                        triangle40_5.Left = ctrl.Left - 30
                                        triangle40_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this phase and is never cleared by
                                        ' this handler, so its value carries over from earlier
                                        ' drops.
                                        gauche = 1
                                    Else
                                        triangle40_5.Top = triangle40_2.Top
                                        triangle40_5.Left = triangle40_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This is the left-neighbour check after a phase-2 snap. A placed triangle at Left -
            ' 30 and the same Top is tested on its "d" key with couleur 3 or 4, and a match fills
            ' chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'on limite la recherche sur les triangles inferieur et désactivé
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Equality again relies on the exact snap, so a neighbour that
                                    ' is even slightly misaligned is just not counted.
                                    If (triangle40_5.Left - 30) = ctrl2.Left And triangle40_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle40_5.Top = triangle40_2.Top
                                            triangle40_5.Left = triangle40_2.Left
                                            triangle40_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The below-neighbour check is the same as in phase 1: Top + 53, "h" key, couleur 1 or
            ' 4, filling chiffre4h and setting trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'on limite la recherche sur les triangles inferieur et désactivé
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle40_5.Top + 53) = ctrl3.Top And triangle40_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then 'maintenant tout les test sont bon
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle40_5.Top = triangle40_2.Top
                                            triangle40_5.Left = triangle40_2.Left
                                            triangle40_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            For h = 1 To 61 'on fait varier les lignes ou se trouvent les triangles inferieur
                ' The same overlap test over odd-numbered names. It also runs when phase 2 did not
                ' snap, comparing the unmoved drop position.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then 'on limite la recherche sur les triangles inferieur et désactivé
                                If triangle40_5.Top = ctrl4.Top And triangle40_5.Left = ctrl4.Left And ctrl4.Name <> "triangle40_5" Then
                                    triangle40_5.Enabled = True
                                    triangle40_5.Top = triangle40_2.Top
                                    triangle40_5.Left = triangle40_2.Left
                                    triangle40_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second calculseul mirrors the first. Row 1 pairs chiffre2g with chiffre1d, row 2
            ' pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                calculseuleur1 = New calculseul
                calculseuleur1.Show()
                If operation = 1 Then
                    calculseuleur1.chiffre1.Text = chiffre2g
                    calculseuleur1.chiffre2.Text = chiffre1d
                    calculseuleur1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: in mode 2 with chiffre2g = 9 and chiffre1d = 8, the row reads 9 -
                    ' 8; if chiffre2g were 5, it would read 8 - 5.
                    If chiffre2g > chiffre1d Then
                        calculseuleur1.chiffre1.Text = chiffre2g
                        calculseuleur1.chiffre2.Text = chiffre1d
                    Else
                        calculseuleur1.chiffre1.Text = chiffre1d
                        calculseuleur1.chiffre2.Text = chiffre2g
                    End If
                    calculseuleur1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()                          ' Initialise le générateur de nombres aléatoires.
                    mul = Int((2 * Rnd()) + 1)           ' Génére un nombre aléatoire compris entre 1 et 2.
                    If mul = 1 Then
                        calculseuleur1.chiffre1.Text = chiffre2g
                        calculseuleur1.chiffre2.Text = chiffre1d
                    Else
                        calculseuleur1.chiffre1.Text = chiffre1d
                        calculseuleur1.chiffre2.Text = chiffre2g
                    End If
                    calculseuleur1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseuleur1.chiffre1.Text = chiffre2g
                        calculseuleur1.chiffre2.Text = chiffre1d
                    Else
                        calculseuleur1.chiffre1.Text = chiffre1d
                        calculseuleur1.chiffre2.Text = chiffre2g
                    End If
                    calculseuleur1.signe1.Text = ":"
                End If

                ' Row 2 of this window is filled only when a left neighbour matched during phase
                ' 2.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseuleur1.chiffre3.Text = chiffre3d
                        calculseuleur1.chiffre4.Text = chiffre1g
                        calculseuleur1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseuleur1.chiffre3.Text = chiffre3d
                            calculseuleur1.chiffre4.Text = chiffre1g
                        Else
                            calculseuleur1.chiffre3.Text = chiffre1g
                            calculseuleur1.chiffre4.Text = chiffre3d
                        End If
                        calculseuleur1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()                          ' Initialise le générateur de nombres aléatoires.
                        mul = Int((2 * Rnd()) + 1)           ' Génére un nombre aléatoire compris entre 1 et 2.
                        If mul = 1 Then
                            calculseuleur1.chiffre3.Text = chiffre3d
                            calculseuleur1.chiffre4.Text = chiffre1g
                        Else
                            calculseuleur1.chiffre3.Text = chiffre1g
                            calculseuleur1.chiffre4.Text = chiffre3d
                        End If
                        calculseuleur1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseuleur1.chiffre3.Text = chiffre3d
                            calculseuleur1.chiffre4.Text = chiffre1g
                        Else
                            calculseuleur1.chiffre3.Text = chiffre1g
                            calculseuleur1.chiffre4.Text = chiffre3d
                        End If
                        calculseuleur1.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when trh2 was set by the below-neighbour check.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseuleur1.chiffre5.Text = chiffre4h
                        calculseuleur1.chiffre6.Text = chiffre1b
                        calculseuleur1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseuleur1.chiffre5.Text = chiffre4h
                            calculseuleur1.chiffre6.Text = chiffre1b
                        Else
                            calculseuleur1.chiffre5.Text = chiffre1b
                            calculseuleur1.chiffre6.Text = chiffre4h
                        End If
                        calculseuleur1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()                          ' Initialise le générateur de nombres aléatoires.
                        mul = Int((2 * Rnd()) + 1)           ' Génére un nombre aléatoire compris entre 1 et 2.
                        If mul = 1 Then
                            calculseuleur1.chiffre5.Text = chiffre4h
                            calculseuleur1.chiffre6.Text = chiffre1b
                        Else
                            calculseuleur1.chiffre5.Text = chiffre1b
                            calculseuleur1.chiffre6.Text = chiffre4h
                        End If
                        calculseuleur1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseuleur1.chiffre5.Text = chiffre4h
                            calculseuleur1.chiffre6.Text = chiffre1b
                        Else
                            calculseuleur1.chiffre5.Text = chiffre1b
                            calculseuleur1.chiffre6.Text = chiffre4h
                        End If
                        calculseuleur1.signe3.Text = ":"
                    End If
                End If

                ' Empty rows are marked with "/" and have their results disabled, exactly as in
                ' the first window.
                If trd2 = 0 Then
                    calculseuleur1.chiffre3.Text = "/"
                    calculseuleur1.chiffre4.Text = "/"
                    calculseuleur1.resultat2.Text = "/"
                    calculseuleur1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseuleur1.chiffre5.Text = "/"
                    calculseuleur1.chiffre6.Text = "/"
                    calculseuleur1.resultat3.Text = "/"
                    calculseuleur1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseuleur1.total.Text = "/"
                    calculseuleur1.total.Enabled = False
                End If
                ' The multiple-number labels follow the same rule: m1 and m2 always, the others
                ' only for filled rows.
                If chiffremultiple = 1 Then 'si le jouer  cocher la case chiffre multiple
                    calculseuleur1.m1.Text = nombrechiffre & " x" 'on affiche
                    calculseuleur1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseuleur1.m3.Text = nombrechiffre & " x" 'on affiche
                        calculseuleur1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseuleur1.m5.Text = nombrechiffre & " x" 'on affiche
                        calculseuleur1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Phase 3 runs only when neither side fit. The piece snaps 53 pixels above a placed
        ' target, whose "h" key is tested with couleur 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            '-----------------------------------------
            '---------------test de la berge supérieur
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'on limite la recherche sur les triangles inferieur et désactivé
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: a target at Top 300, Left 100 with the piece at Top
                                ' 250, Left 104 gives 250 - 300 + 53 = 3 and 104 - 100 = 4, both
                                ' within 10, so the piece moves to Top 247, Left 100.
                                If (triangle40_5.Top - ctrl.Top + 53 <= 10 And triangle40_5.Top - ctrl.Top + 53 >= -10) And (triangle40_5.Left - ctrl.Left <= 10 And triangle40_5.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Top is set to 53 less than the target's, so the
                                        ' side-neighbour checks below compare against the piece's
                                        ' new row.
                                        triangle40_5.Top = ctrl.Top - 53
                                        triangle40_5.Left = ctrl.Left
                                        triangle40_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle40_5.Top = triangle40_2.Top
                                        triangle40_5.Left = triangle40_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                '-------------------------------------------------------------------
                '-------------------------coté droit du triangle
                For c = 1 To 61
                    ' After an upward snap both sides are checked. This loop looks at Left - 30
                    ' and that triangle's "d" key with couleur 3 or 4; a match fills chiffre3d and
                    ' sets trd3.
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'on limite la recherche sur les triangles inferieur et désactivé
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle40_5.Left - 30) = ctrl2.Left And triangle40_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle40_5.Top = triangle40_2.Top
                                            triangle40_5.Left = triangle40_2.Left
                                            triangle40_5.Enabled = True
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
                '------------------------------------------------------------------------------------
                '--------------------------------coté gauche du triangle
                For f = 1 To 61
                    ' This loop looks at Left + 30 and that triangle's "g" key with couleur 2 or
                    ' 4; a match fills chiffre3g and also sets trd3.
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'on limite la recherche sur les triangles inferieur et désactivé
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle40_5.Left + 30) = ctrl3.Left And triangle40_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then 'maintenant tout les test sont bon
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle40_5.Top = triangle40_2.Top
                                            triangle40_5.Left = triangle40_2.Left
                                            triangle40_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '------------------------------------------------------------------------
            '-------------------------------------------------------berge inferieur
            For h = 1 To 61 'on fait varier les lignes ou se trouvent les triangles inferieur
                ' The final overlap test. When phase 3 did not snap either, it compares the
                ' position where the piece was dropped.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then 'on limite la recherche sur les triangles inferieur et désactivé
                                If (triangle40_5.Top = ctrl4.Top) And (triangle40_5.Left = ctrl4.Left) And (ctrl4.Name <> "triangle40_5") Then
                                    triangle40_5.Enabled = True
                                    triangle40_5.Top = triangle40_2.Top
                                    triangle40_5.Left = triangle40_2.Left
                                    triangle40_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The third calculseul. Row 1 pairs the target's chiffre2h with chiffre1b, and row 2,
            ' when trd3 is 1, is written from chiffre3d and chiffre1g.
            If trg3 = 1 Then
                calculseuleur2 = New calculseul
                calculseuleur2.Show()
                If operation = 1 Then
                    calculseuleur2.chiffre1.Text = chiffre2h
                    calculseuleur2.chiffre2.Text = chiffre1b
                    calculseuleur2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: in mode 4 with chiffre2h = 2 and chiffre1b = 8, the row reads 8 :
                    ' 2.
                    If chiffre2h > chiffre1b Then
                        calculseuleur2.chiffre1.Text = chiffre2h
                        calculseuleur2.chiffre2.Text = chiffre1b
                    Else
                        calculseuleur2.chiffre1.Text = chiffre1b
                        calculseuleur2.chiffre2.Text = chiffre2h
                    End If
                    calculseuleur2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()                          ' Initialise le générateur de nombres aléatoires.
                    mul = Int((2 * Rnd()) + 1)           ' Génére un nombre aléatoire compris entre 1 et 2.
                    If mul = 1 Then
                        calculseuleur2.chiffre1.Text = chiffre2h
                        calculseuleur2.chiffre2.Text = chiffre1b
                    Else
                        calculseuleur2.chiffre1.Text = chiffre1b
                        calculseuleur2.chiffre2.Text = chiffre2h
                    End If
                    calculseuleur2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseuleur2.chiffre1.Text = chiffre2h
                        calculseuleur2.chiffre2.Text = chiffre1b
                    Else
                        calculseuleur2.chiffre1.Text = chiffre1b
                        calculseuleur2.chiffre2.Text = chiffre2h
                    End If
                    calculseuleur2.signe1.Text = ":"
                End If

                ' Row 2 uses the same four operation rules as rows 1 and 3.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseuleur2.chiffre3.Text = chiffre3d
                        calculseuleur2.chiffre4.Text = chiffre1g
                        calculseuleur2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseuleur2.chiffre3.Text = chiffre3d
                            calculseuleur2.chiffre4.Text = chiffre1g
                        Else
                            calculseuleur2.chiffre3.Text = chiffre1g
                            calculseuleur2.chiffre4.Text = chiffre3d
                        End If
                        calculseuleur2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()                          ' Initialise le générateur de nombres aléatoires.
                        mul = Int((2 * Rnd()) + 1)           ' Génére un nombre aléatoire compris entre 1 et 2.
                        If mul = 1 Then
                            calculseuleur2.chiffre3.Text = chiffre3d
                            calculseuleur2.chiffre4.Text = chiffre1g
                        Else
                            calculseuleur2.chiffre3.Text = chiffre1g
                            calculseuleur2.chiffre4.Text = chiffre3d
                        End If
                        calculseuleur2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseuleur2.chiffre3.Text = chiffre3d
                            calculseuleur2.chiffre4.Text = chiffre1g
                        Else
                            calculseuleur2.chiffre3.Text = chiffre1g
                            calculseuleur2.chiffre4.Text = chiffre3d
                        End If
                        calculseuleur2.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseuleur2.chiffre5.Text = chiffre4h
                        calculseuleur2.chiffre6.Text = chiffre1b
                        calculseuleur2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseuleur2.chiffre5.Text = chiffre4h
                            calculseuleur2.chiffre6.Text = chiffre1b
                        Else
                            calculseuleur2.chiffre5.Text = chiffre1b
                            calculseuleur2.chiffre6.Text = chiffre4h
                        End If
                        calculseuleur2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()                          ' Initialise le générateur de nombres aléatoires.
                        mul = Int((2 * Rnd()) + 1)           ' Génére un nombre aléatoire compris entre 1 et 2.
                        If mul = 1 Then
                            calculseuleur2.chiffre5.Text = chiffre4h
                            calculseuleur2.chiffre6.Text = chiffre1b
                        Else
                            calculseuleur2.chiffre5.Text = chiffre1b
                            calculseuleur2.chiffre6.Text = chiffre4h
                        End If
                        calculseuleur2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseuleur2.chiffre5.Text = chiffre4h
                            calculseuleur2.chiffre6.Text = chiffre1b
                        Else
                            calculseuleur2.chiffre5.Text = chiffre1b
                            calculseuleur2.chiffre6.Text = chiffre4h
                        End If
                        calculseuleur2.signe3.Text = ":"
                    End If
                End If
                ' Empty rows get "/" and a disabled result, as in the other two windows.
                If trd3 = 0 Then
                    calculseuleur2.chiffre3.Text = "/"
                    calculseuleur2.chiffre4.Text = "/"
                    calculseuleur2.resultat2.Text = "/"
                    calculseuleur2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseuleur2.chiffre5.Text = "/"
                    calculseuleur2.chiffre6.Text = "/"
                    calculseuleur2.resultat3.Text = "/"
                    calculseuleur2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseuleur2.total.Text = "/"
                    calculseuleur2.total.Enabled = False
                End If

                ' The m labels are set the same way as in the other windows, for filled rows only.
                If chiffremultiple = 1 Then 'si le jouer  cocher la case chiffre multiple
                    calculseuleur2.m1.Text = nombrechiffre & " x" 'on affiche
                    calculseuleur2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseuleur2.m3.Text = nombrechiffre & " x" 'on affiche
                        calculseuleur2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseuleur2.m5.Text = nombrechiffre & " x" 'on affiche
                        calculseuleur2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The counter rises by one only when some phase snapped and no later check rejected the
        ' drop, because every rejection leaves through Exit Sub before this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' All three flags are 0 only when no placed target lay within 10 pixels in any phase. The
        ' piece was never snapped, so its Enabled state is not changed here, and only its position
        ' is reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then 'si aucune transaction n'as été faite alors on le remet à sa place
            triangle40_5.Top = triangle40_2.Top
            triangle40_5.Left = triangle40_2.Left
        End If
    End Sub
End Class
