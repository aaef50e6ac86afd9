' Handles the release of the draggable triangle53_5 piece on the jeua2 form, either swapping it
' for triangle53_6 on a right click or trying to snap it next to an already placed triangle in
' Panel1. Placement is tried in a fixed order: to an anchor's right (trg1), then to its left
' (trg2), then above it (trg3), each followed by lookups of further neighbours and an occupancy
' check. A successful placement opens a calculseul form with one arithmetic pair per touching
' side, chosen by the shared operation value, and increments compteurtriangle. The method shares
' many form-level fields with couleur_triangle and chiffrage: it sets couleur1 or chiffre before
' each call and reads couleur, chiffred, chiffreg or chiffreh right after.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when the mouse is released over triangle53_5. Any failed rule puts the piece back at
    ''' triangle53_2's Top and Left and returns early, so a later step runs only if every earlier
    ''' check passed. This piece's own side values are set below to left 1, right 4 and base 1, and
    ''' each touching side of a neighbour is paired with one of them in the calculation form.
    ''' </summary>
    Private Sub triangle53_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle53_5.MouseUpEvent
        'trg1 = si triangle1_5 déplacé a gauche
        'trd1 = si triangle1_5 déplacé a droite
        'trh1 = si triangle1_5 déplacé a hauteur
        'trg2 = si triangle1_5 déplacé a gauche de gauche
        'trd2 = si triangle1_5 déplacé a droite de gauche
        'trh2 = si triangle1_5 déplacé a hauteur de gauche
        'trg3 = si triangle1_5 déplacé a gauche de droite
        'trd3 = si triangle1_5 déplacé a droite de droite
        'trh3 = si triangle1_5 déplacé a hauteur de droite

        If e.button = 2 Then
            ' A right click (button 2) replaces this piece with triangle53_6, brought to the top
            ' of the z-order, and skips all placement logic, so the piece's position stays as it
            ' was.
            triangle53_5.Visible = False
            triangle53_6.Visible = True
            triangle53_6.BringToFront()
            Exit Sub
        End If
        ' Button 1 is the left button; only then is the shared _mouseDown flag cleared, and a
        ' right release has already returned above.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These form-level flags record which placement succeeded (trg1 to trg3) and which extra
        ' neighbours were found for it (trd and trh). They must be reset on every release, or a
        ' previous drop would leak into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        'simule la gauche du triangle
        chiffre1g = 1
        'simule la droite du triangle
        chiffre1d = 4
        'simule la base du triangle
        chiffre1b = 1

        'vérifie que le triangle est à gauche dans sa case
        'variable pour trouver le triangle
        For a = 1 To 61
            ' Candidate anchors are named triangle1_2 through triangle61_6 with even suffixes 2, 4
            ' and 6 only, so 61 × 3 = 183 names are tried, each by a full pass over
            ' Panel1.Controls.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls 'trouve le triangle
                    If ctrl.Name = triangle Then
                        ' An anchor must already be placed, which this code marks with Enabled =
                        ' False. Its Top must also lie above socle1.Top minus one triangle1_1
                        ' height, so pieces resting at base level are not used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character "triangle" prefix: for
                            ' triangle12_4 the key is coul12_4d. The suffix d picks the anchor's
                            ' right side, which is the side this piece touches when placed to its
                            ' right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle works from couleur1; the code then reads couleur as
                            ' the colour code of that side.
                            Call couleur_triangle()
                            'si le premier triangle déplacé est a droite alors 
                            If triangle53_5.Top - ctrl.Top <= 10 And triangle53_5.Top - ctrl.Top >= -10 And triangle53_5.Left - (ctrl.Left + 30) <= 10 And triangle53_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Reached only when the piece lies within 10 pixels on both axes
                                ' of the slot 30 pixels right of the anchor. With the anchor at
                                ' Left 100, Top 200 and the piece at Left 137, Top 205, the
                                ' offsets are 7 and 5, so it snaps. A right side with colour 3 or
                                ' 4 accepts the piece; any other colour sends it home.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage reads chiffre and leaves the anchor's number in
                                    ' chiffred, which is copied to chiffre2d for the first row of
                                    ' the calculation.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece moves to exactly the slot position and is
                                    ' disabled. That marks it as placed for the exact-position
                                    ' neighbour tests below and for later drops of other pieces.
                                    triangle53_5.Top = ctrl.Top
                                    triangle53_5.Left = ctrl.Left + 30
                                    triangle53_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a rejected colour the piece returns to triangle53_2's
                                    ' position and the handler stops, so the counter is not
                                    ' changed and no form opens.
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

        'si déplacement a droite
        'triangle de droite
        'soustraction de la 1ere libre a droite et le 2eme déplacer a droite
        If trg1 = 1 Then
            ' With the piece now snapped, this looks for a placed triangle exactly one slot to its
            ' right (Left + 30, same Top), whose left side g meets this piece's right side. Exact
            ' equality works because the piece was just aligned to the anchor's grid.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle53_5.Left + 30 = ctrl2.Left And triangle53_5.Top = ctrl2.Top Then
                                    ' A left side must have colour 1 or 4, and the number read
                                    ' through chiffrage becomes chiffre3g for row two.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece is sent home and re-enabled, which undoes the
                                        ' disabling done at the snap so it can be dragged again.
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

        'si déplacement a hauteur
        'triangle de base
        'soustraction
        If trg1 = 1 Then
            ' Looks for a placed triangle exactly 53 pixels below this piece at the same Left,
            ' whose h side touches this piece's base.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls 'trouve le triangle
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle53_5.Top + 53 = ctrl3.Top And triangle53_5.Left = ctrl3.Left Then
                                    ' Any colour from 1 to 4 is accepted for an h side, and its
                                    ' number goes to chiffre4h for row three.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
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

        'si déplacement a gauche
        'vérifie si la place juste en dessous du triangle bougé est libre
        For h = 1 To 61
            ' Occupancy check over odd-suffixed names (1, 3, 5): if another disabled piece already
            ' sits at exactly this Top and Left, the slot is taken.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes this piece itself, which was disabled when it
                            ' snapped and would otherwise match its own position.
                            If triangle53_5.Top = ctrl4.Top And triangle53_5.Left = ctrl4.Left And ctrl4.Name <> "triangle53_5" Then
                                triangle53_5.Enabled = True
                                ' The piece is re-enabled and sent home. Returning here also keeps
                                ' the calculation form from opening for an occupied slot.
                                triangle53_5.Top = triangle53_2.Top
                                triangle53_5.Left = triangle53_2.Left 'si c'est pas libre on remet a la hauteur de la base
                                triangle53_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'si place libre
        'si déplacement a 
        'triangle de gauche
        'soustraction
        If trg1 = 1 Then
            ' A new calculseul form is created and shown for each successful drop. Its fields are
            ' filled after Show: row one from the anchor pair, rows two and three from the
            ' optional neighbours.
            Dim frm2 As calculseul
            frm2 = New calculseul
            frm2.Show()

            ' operation picks the symbol: 1 is +, 2 is -, 3 is x and 4 is :. With any other value
            ' no pair is written.
            If operation = 1 Then
                frm2.chiffre1.Text = chiffre2d
                frm2.chiffre2.Text = chiffre1g
                frm2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value by the > test is written first. With chiffre2d
                ' = 3 and chiffre1g = 1 the row reads 3 - 1, so the difference is not negative.
                If chiffre2d > chiffre1g Then
                    frm2.chiffre1.Text = chiffre2d
                    frm2.chiffre2.Text = chiffre1g
                Else
                    frm2.chiffre1.Text = chiffre1g
                    frm2.chiffre2.Text = chiffre2d
                End If
                frm2.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Int(2 * Rnd()) + 1 gives 1 or 2. For example, Rnd 0.7 gives Int(1.4) + 1 = 2,
                ' which writes the operands in swapped order. Randomize reseeds the generator
                ' before each draw.
                mul = Int((2 - 1 + 1) * Rnd()) + 1
                If mul = 1 Then
                    frm2.chiffre1.Text = chiffre2d
                    frm2.chiffre2.Text = chiffre1g
                Else
                    frm2.chiffre1.Text = chiffre1g
                    frm2.chiffre2.Text = chiffre2d
                End If
                frm2.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so the larger number
                ' is the dividend: 4 and 1 give 4 : 1.
                If chiffre2d > chiffre1g Then
                    frm2.chiffre1.Text = chiffre2d
                    frm2.chiffre2.Text = chiffre1g
                Else
                    frm2.chiffre1.Text = chiffre1g
                    frm2.chiffre2.Text = chiffre2d
                End If
                frm2.signe1.Text = ":"
            End If

            ' Row two is filled only when a right-hand neighbour was found. It pairs that
            ' neighbour's chiffre3g with this piece's right side chiffre1d, using the same
            ' operator and order rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    frm2.chiffre3.Text = chiffre3g
                    frm2.chiffre4.Text = chiffre1d
                    frm2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        frm2.chiffre3.Text = chiffre3g
                        frm2.chiffre4.Text = chiffre1d
                    Else
                        frm2.chiffre3.Text = chiffre1d
                        frm2.chiffre4.Text = chiffre3g
                    End If
                    frm2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd()) + 1
                    If mul = 1 Then
                        frm2.chiffre3.Text = chiffre3g
                        frm2.chiffre4.Text = chiffre1d
                    Else
                        frm2.chiffre3.Text = chiffre1d
                        frm2.chiffre4.Text = chiffre3g
                    End If
                    frm2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        frm2.chiffre3.Text = chiffre3g
                        frm2.chiffre4.Text = chiffre1d
                    Else
                        frm2.chiffre3.Text = chiffre1d
                        frm2.chiffre4.Text = chiffre3g
                    End If
                    frm2.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the lower neighbour's chiffre4h with this piece's base chiffre1b,
            ' and only when trh1 is set.
            If trh1 = 1 Then
                If operation = 1 Then
                    frm2.chiffre5.Text = chiffre4h
                    frm2.chiffre6.Text = chiffre1b
                    frm2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        frm2.chiffre5.Text = chiffre4h
                        frm2.chiffre6.Text = chiffre1b
                    Else
                        frm2.chiffre5.Text = chiffre1b
                        frm2.chiffre6.Text = chiffre4h
                    End If
                    frm2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd()) + 1
                    If mul = 1 Then
                        frm2.chiffre5.Text = chiffre4h
                        frm2.chiffre6.Text = chiffre1b
                    Else
                        frm2.chiffre5.Text = chiffre1b
                        frm2.chiffre6.Text = chiffre4h
                    End If
                    frm2.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        frm2.chiffre5.Text = chiffre4h
                        frm2.chiffre6.Text = chiffre1b
                    Else
                        frm2.chiffre5.Text = chiffre1b
                        frm2.chiffre6.Text = chiffre4h
                    End If
                    frm2.signe3.Text = ":"
                End If

            End If
            ' A missing neighbour leaves its row showing "/" with its result box disabled, so only
            ' rows with a real touching side can be answered.
            If trd1 = 0 Then
                frm2.chiffre3.Text = "/"
                frm2.chiffre4.Text = "/"
                frm2.resultat2.Text = "/"
                frm2.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                frm2.chiffre5.Text = "/"
                frm2.chiffre6.Text = "/"
                frm2.resultat3.Text = "/"
                frm2.resultat3.Enabled = False
            End If
            ' With only the anchor row present, total is disabled as well, leaving a single
            ' calculation.
            If trd1 = 0 And trh1 = 0 Then
                frm2.total.Text = "/"
                frm2.total.Enabled = False
            End If
            ' When chiffremultiple is 1, nombrechiffre followed by " x" is written into the
            ' row-one pair in every case. The row-two and row-three pairs get it only when those
            ' rows were filled.
            If chiffremultiple = 1 Then
                frm2.m1.Text = nombrechiffre & " x"
                frm2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    frm2.m3.Text = nombrechiffre & " x"
                    frm2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    frm2.m5.Text = nombrechiffre & " x"
                    frm2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, reached only when no right-side placement happened. The piece is tested
        ' against the slot 30 pixels left of each anchor, where the anchor's left side g touches
        ' this piece's right side.
        If trg1 = 0 Then
            'si déplacement a 
            'triangle de gauche
            'soustraction
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Uses the same 10-pixel window as the first attempt, but around
                                ' anchor.Left - 30. An anchor at Left 100 accepts the piece from
                                ' Left 60 to 80 when its Top is within 10 pixels. A left side
                                ' needs colour 1 or 4.
                                If triangle53_5.Top - ctrl.Top <= 10 And triangle53_5.Top - ctrl.Top >= -10 And triangle53_5.Left - (ctrl.Left - 30) <= 10 And triangle53_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The anchor's number goes to chiffre2g and is paired with
                                        ' chiffre1d in row one; the piece then snaps to exactly
                                        ' Left - 30 and is disabled.
                                        chiffre2g = chiffreg
                                        triangle53_5.Top = ctrl.Top
                                        triangle53_5.Left = ctrl.Left - 30
                                        triangle53_5.Enabled = False
                                        trg2 = 1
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
            'si déplacement a droite
            'triangle de droite
            'soustraction
            If trg2 = 1 Then
                ' Looks for a neighbour to the left of the snapped piece (Left - 30, same Top).
                ' Its right side d must have colour 3 or 4, and its number chiffre3d is paired
                ' with this piece's left side chiffre1g in row two.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle53_5.Left - 30 = ctrl2.Left And triangle53_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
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
            'si soustraction haut
            'triangle de hauteur
            'soustraction
            If trg2 = 1 Then
                ' The neighbour below at Top + 53 is accepted for any colour from 1 to 4 and
                ' paired with the base in row three, exactly as in the first attempt.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle53_5.Top + 53 = ctrl3.Top And triangle53_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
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
            'vérifie que la place juste en dessous du triangle bougé est libre
            For h = 1 To 61
                ' Same occupancy check as after the first attempt, run after the neighbour lookups
                ' and before the form is built.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_5.Top = ctrl4.Top And triangle53_5.Left = ctrl4.Left And ctrl4.Name <> "triangle53_5" Then
                                    triangle53_5.Enabled = True
                                    triangle53_5.Top = triangle53_2.Top
                                    triangle53_5.Left = triangle53_2.Left 'si c'est pas libre on remet a la hauteur de la base
                                    triangle53_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'si déplacement a droite
            If trg2 = 1 Then
                ' Form for the left-side placement: row one is chiffre2g with chiffre1d, row two
                ' chiffre3d with chiffre1g, and row three chiffre4h with chiffre1b. Operator and
                ' order rules match the first form.
                Dim frm3 As calculseul
                frm3 = New calculseul
                frm3.Show()

                If operation = 1 Then
                    frm3.chiffre1.Text = chiffre2g
                    frm3.chiffre2.Text = chiffre1d
                    frm3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger value first for subtraction: chiffre2g = 2 against chiffre1d = 4
                    ' fails the > test, so the row reads 4 - 2.
                    If chiffre2g > chiffre1d Then
                        frm3.chiffre1.Text = chiffre2g
                        frm3.chiffre2.Text = chiffre1d
                    Else
                        frm3.chiffre1.Text = chiffre1d
                        frm3.chiffre2.Text = chiffre2g
                    End If
                    frm3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd()) + 1
                    If mul = 1 Then
                        frm3.chiffre1.Text = chiffre2g
                        frm3.chiffre2.Text = chiffre1d
                    Else
                        frm3.chiffre1.Text = chiffre1d
                        frm3.chiffre2.Text = chiffre2g
                    End If
                    frm3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        frm3.chiffre1.Text = chiffre2g
                        frm3.chiffre2.Text = chiffre1d
                    Else
                        frm3.chiffre1.Text = chiffre1d
                        frm3.chiffre2.Text = chiffre2g
                    End If
                    frm3.signe1.Text = ":"
                End If

                ' Row two is filled only when a left-hand neighbour set trd2.
                If trd2 = 1 Then
                    If operation = 1 Then
                        frm3.chiffre3.Text = chiffre3d
                        frm3.chiffre4.Text = chiffre1g
                        frm3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            frm3.chiffre3.Text = chiffre3d
                            frm3.chiffre4.Text = chiffre1g
                        Else
                            frm3.chiffre3.Text = chiffre1g
                            frm3.chiffre4.Text = chiffre3d
                        End If
                        frm3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd()) + 1
                        If mul = 1 Then
                            frm3.chiffre3.Text = chiffre3d
                            frm3.chiffre4.Text = chiffre1g
                        Else
                            frm3.chiffre3.Text = chiffre1g
                            frm3.chiffre4.Text = chiffre3d
                        End If
                        frm3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            frm3.chiffre3.Text = chiffre3d
                            frm3.chiffre4.Text = chiffre1g
                        Else
                            frm3.chiffre3.Text = chiffre1g
                            frm3.chiffre4.Text = chiffre3d
                        End If
                        frm3.signe2.Text = ":"
                    End If

                End If
                ' Row three is filled only when a lower neighbour set trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        frm3.chiffre5.Text = chiffre4h
                        frm3.chiffre6.Text = chiffre1b
                        frm3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            frm3.chiffre5.Text = chiffre4h
                            frm3.chiffre6.Text = chiffre1b
                        Else
                            frm3.chiffre5.Text = chiffre1b
                            frm3.chiffre6.Text = chiffre4h
                        End If

                        frm3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd()) + 1
                        If mul = 1 Then
                            frm3.chiffre5.Text = chiffre4h
                            frm3.chiffre6.Text = chiffre1b
                        Else
                            frm3.chiffre5.Text = chiffre1b
                            frm3.chiffre6.Text = chiffre4h
                        End If
                        frm3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            frm3.chiffre5.Text = chiffre4h
                            frm3.chiffre6.Text = chiffre1b
                        Else
                            frm3.chiffre5.Text = chiffre1b
                            frm3.chiffre6.Text = chiffre4h
                        End If
                        frm3.signe3.Text = ":"
                    End If

                End If
                ' Rows whose neighbour is missing get the same "/" placeholders and disabled
                ' result boxes as in the first form.
                If trd2 = 0 Then
                    frm3.chiffre3.Text = "/"
                    frm3.chiffre4.Text = "/"
                    frm3.resultat2.Text = "/"
                    frm3.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    frm3.chiffre5.Text = "/"
                    frm3.chiffre6.Text = "/"
                    frm3.resultat3.Text = "/"
                    frm3.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    frm3.total.Text = "/"
                    frm3.total.Enabled = False
                End If
                ' Same nombrechiffre prefixing as the first form, limited to the rows that were
                ' filled.
                If chiffremultiple = 1 Then
                    frm3.m1.Text = nombrechiffre & " x"
                    frm3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        frm3.m3.Text = nombrechiffre & " x"
                        frm3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        frm3.m5.Text = nombrechiffre & " x"
                        frm3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Third attempt, reached only when neither side placement happened. The piece is tested
        ' against the slot 53 pixels above each anchor, where the anchor's top side h meets this
        ' piece's base.
        If trg1 = 0 And trg2 = 0 Then
            'vérifie que la place juste en dessous du triangle bougé est libre
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' The test measures distance from the slot at anchor.Top - 53.
                                ' With anchor Top 300 and piece Top 245, the value is 245 - 300 +
                                ' 53 = -2, which is within 10; Left must also be within 10 of the
                                ' anchor's Left. Any colour from 1 to 4 is accepted.
                                If triangle53_5.Top - ctrl.Top + 53 <= 10 And triangle53_5.Top - ctrl.Top + 53 >= -10 And triangle53_5.Left - ctrl.Left <= 10 And triangle53_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        ' The anchor's number goes to chiffre2h and pairs with
                                        ' chiffre1b. The piece snaps to exactly 53 pixels above
                                        ' the anchor and is disabled.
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

            'si déplacement a droite
            'triangle de droite
            'soustraction
            If trg3 = 1 Then
                ' Looks for a neighbour to the left at Left - 30. Its right side d, colour 3 or 4,
                ' meets this piece's left side, and its number chiffre3d feeds row two together
                ' with chiffre1g.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle53_5.Left - 30 = ctrl2.Left And triangle53_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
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

            'si déplacement a gauche
            'triangle de gauche
            'soustraction
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle53_5.Left + 30 = ctrl3.Left And triangle53_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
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

            'vérifie si la place juste en dessous du triangle bougé est libre
            For h = 1 To 61
                ' Occupancy check for the raised slot, using the same rule as the two earlier
                ' attempts.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_5.Top = ctrl4.Top And triangle53_5.Left = ctrl4.Left And ctrl4.Name <> "triangle53_5" Then
                                    triangle53_5.Enabled = True
                                    triangle53_5.Top = triangle53_2.Top
                                    triangle53_5.Left = triangle53_2.Left 'si c'est pas libre on remet a la hauteur de la base
                                    triangle53_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'si déplacement a hauteur
            'triangle de base
            'soustraction
            If trg3 = 1 Then
                ' Form for the raised placement: row one pairs the supporting triangle's chiffre2h
                ' with this piece's base chiffre1b, and row two pairs chiffre3d with chiffre1g.
                Dim frm4 As calculseul
                frm4 = New calculseul
                frm4.Show()

                If operation = 1 Then
                    frm4.chiffre1.Text = chiffre2h
                    frm4.chiffre2.Text = chiffre1b
                    frm4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division again put the larger value first: chiffre2h = 5 and
                    ' chiffre1b = 1 give 5 - 1.
                    If chiffre2h > chiffre1b Then
                        frm4.chiffre1.Text = chiffre2h
                        frm4.chiffre2.Text = chiffre1b
                    Else
                        frm4.chiffre1.Text = chiffre1b
                        frm4.chiffre2.Text = chiffre2h
                    End If
                    frm4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd()) + 1
                    If mul = 1 Then
                        frm4.chiffre1.Text = chiffre2h
                        frm4.chiffre2.Text = chiffre1b
                    Else
                        frm4.chiffre1.Text = chiffre1b
                        frm4.chiffre2.Text = chiffre2h
                    End If
                    frm4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        frm4.chiffre1.Text = chiffre2h
                        frm4.chiffre2.Text = chiffre1b
                    Else
                        frm4.chiffre1.Text = chiffre1b
                        frm4.chiffre2.Text = chiffre2h
                    End If
                    frm4.signe1.Text = ":"
                End If

                ' Row two is written only when trd3 is set, with the same operator and order rules
                ' as row one.
                If trd3 = 1 Then
                    If operation = 1 Then
                        frm4.chiffre3.Text = chiffre3d
                        frm4.chiffre4.Text = chiffre1g
                        frm4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            frm4.chiffre3.Text = chiffre3d
                            frm4.chiffre4.Text = chiffre1g
                        Else
                            frm4.chiffre3.Text = chiffre1g
                            frm4.chiffre4.Text = chiffre3d
                        End If
                        frm4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd()) + 1
                        If mul = 1 Then
                            frm4.chiffre3.Text = chiffre3d
                            frm4.chiffre4.Text = chiffre1g
                        Else
                            frm4.chiffre3.Text = chiffre1g
                            frm4.chiffre4.Text = chiffre3d
                        End If
                        frm4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            frm4.chiffre3.Text = chiffre3d
                            frm4.chiffre4.Text = chiffre1g
                        Else
                            frm4.chiffre3.Text = chiffre1g
                            frm4.chiffre4.Text = chiffre3d
                        End If
                        frm4.signe2.Text = ":"
                    End If

                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        frm4.chiffre5.Text = chiffre4h
                        frm4.chiffre6.Text = chiffre1b
                        frm4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            frm4.chiffre5.Text = chiffre4h
                            frm4.chiffre6.Text = chiffre1b
                        Else
                            frm4.chiffre5.Text = chiffre1b
                            frm4.chiffre6.Text = chiffre4h
                        End If

                        frm4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd()) + 1
                        If mul = 1 Then
                            frm4.chiffre5.Text = chiffre4h
                            frm4.chiffre6.Text = chiffre1b
                        Else
                            frm4.chiffre5.Text = chiffre1b
                            frm4.chiffre6.Text = chiffre4h
                        End If
                        frm4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            frm4.chiffre5.Text = chiffre4h
                            frm4.chiffre6.Text = chiffre1b
                        Else
                            frm4.chiffre5.Text = chiffre1b
                            frm4.chiffre6.Text = chiffre4h
                        End If
                        frm4.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour get "/" placeholders and disabled result boxes, and
                ' total is disabled when both are missing.
                If trd3 = 0 Then
                    frm4.chiffre3.Text = "/"
                    frm4.chiffre4.Text = "/"
                    frm4.resultat2.Text = "/"
                    frm4.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    frm4.chiffre5.Text = "/"
                    frm4.chiffre6.Text = "/"
                    frm4.resultat3.Text = "/"
                    frm4.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    frm4.total.Text = "/"
                    frm4.total.Enabled = False
                End If
                ' Same nombrechiffre prefixing as the other forms, limited to the rows that were
                ' filled.
                If chiffremultiple = 1 Then
                    frm4.m1.Text = nombrechiffre & " x"
                    frm4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        frm4.m3.Text = nombrechiffre & " x"
                        frm4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        frm4.m5.Text = nombrechiffre & " x"
                        frm4.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' A successful snap counts once, however many neighbours were found, and the new count is
        ' shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            'on ajoute 1 au compteur
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        'si pas de triangle a proximité alors on remet le triangle a la source
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No anchor was within reach, so the piece returns to triangle53_2's position. Enabled
            ' is left alone because no snap in this call disabled it.
            triangle53_5.Top = triangle53_2.Top
            triangle53_5.Left = triangle53_2.Left
        End If

    End Sub

End Class
