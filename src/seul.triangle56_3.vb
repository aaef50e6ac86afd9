' Handles the release of the triangle56_3 picture over Panel1. A right click swaps it for
' triangle56_4. A left release tries to snap it beside a placed triangle and read the digits on
' the edges that touch. Three placements are tried in order, each only when the earlier ones found
' nothing: to the right of a placed piece, to its left, then above it. Each placement looks for
' more placed neighbours, and rejects the drop when a colour code does not fit or another placed
' piece holds the same spot. Otherwise it opens a calculseul window with one arithmetic row per
' matched edge. Values pass to and from couleur_triangle and chiffrage through shared variables,
' so each input must be set just before its call.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' At most one calculseul window opens per release. The left-of placement runs only when the
    ''' right-of placement set nothing, and the above placement runs only when neither did. So
    ''' fenetre1, fenetre2 and fenetre3 are never created in the same call.
    ''' </summary>
    Private Sub triangle56_3_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_3.MouseUpEvent
        Dim fenetre1 As calculseul
        Dim fenetre2 As calculseul
        Dim fenetre3 As calculseul
        ' The button codes are 1 for left and 2 for right. A right click shows triangle56_4 in place
        ' of triangle56_3, and the placement checks below do not run on triangle56_3.
        If e.button = 2 Then
            triangle56_3.Visible = False
            triangle56_4.Visible = True
            ' BringToFront draws triangle56_4 above any picture it overlaps in Panel1. Exit Sub
            ' leaves the tr flags, the counter and the position of triangle56_3 as they were.
            triangle56_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A button code that is neither 1 nor 2 still runs
        ' the placement checks below but leaves _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The flags are reset on every release so results from an earlier drop cannot carry over.
        ' The …1 set belongs to the right-of placement, …2 to the left-of placement and …3 to the
        ' above placement. Each flag is only ever 0 or 1.
        trg1 = 0    'triangle droit "chiffre 1" haut gauche
        trd1 = 0    'triangle gauche "chiffre 3" haut droit
        trh1 = 0	'triangle haut "chiffre 5" bas

        trg2 = 0    'triangle droit "chiffre 1" haut droit
        trd2 = 0     'triangle gauche "chiffre 3" haut gauche
        trh2 = 0	'triangle haut "chiffre 5" bas

        trg3 = 0    'triangle droit "chiffre 1" bas
        trd3 = 0     'triangle gauche "chiffre 3" haut droit
        trh3 = 0	'triangle haut "chiffre 5" bas
        'vérification triangle 1er chiffre

        'le 1er chiffre est obligatoirement à gauche, et le second chiffre à droite
        chiffre1g = 2
        ' chiffre1g, chiffre1d and chiffre1b are this piece's own digits. Each is paired with the
        ' digit of a neighbour on its left, right or lower side when the window rows are built.
        chiffre1d = 3
        chiffre1b = 4
        ' The scan builds the names triangle1_2 up to triangle61_6, using only the suffixes 2, 4
        ' and 6, which makes 183 names. Odd suffixes are never built, so this scan cannot match
        ' triangle56_3 itself.
        a = 1
        Do While a <= 61
            b = 2
            Do While b <= 6
                triangle = "triangle" & a & "_" & b
                ' For each of the 183 names, every control in Panel1 is walked, and the name
                ' comparison picks out the one control that matches.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, which is how this method marks a piece as
                        ' placed. Its Top must also lie above socle1 by more than the height of
                        ' triangle1_1. For example, with socle1.Top 500 and a height of 50, only
                        ' controls with Top below 450 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" has eight characters, so Mid from position 9 keeps the
                            ' suffix. triangle12_4 gives "12_4", and couleur1 becomes "coul12_4d".
                            ' Length 12 only caps the slice.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, and couleur is read only
                            ' after it. Swapping these two steps would test the previous piece's
                            ' code.
                            couleur_triangle()
                            ' This accepts a drop within 10 pixels of the spot just right of the
                            ' anchor. With the anchor at Left 100, Top 200, a drop at Left 137,
                            ' Top 195 gives 137 - 130 = 7 and 195 - 200 = -5. Both are in range,
                            ' so the drop matches.
                            If (triangle56_3.Top - ctrl.Top <= 10 And triangle56_3.Top - ctrl.Top >= -10) And
                                (triangle56_3.Left - (ctrl.Left + 30) <= 10 And triangle56_3.Left - (ctrl.Left + 30) >= -10) Then
                                'lorsque le triangle passe derriere, la position 2d est validé.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage takes its input from chiffre and leaves its answer
                                    ' in chiffred. The answer is copied at once because the later
                                    ' checks call chiffrage again and overwrite the shared result.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is snapped to the exact spot: Top 200, Left 130 in
                                    ' the example. The neighbour and overlap checks below use
                                    ' exact equality, so they only work after this snap.
                                    triangle56_3.Top = ctrl.Top
                                    triangle56_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. This is why the
                                    ' overlap check below must skip its own name.
                                    triangle56_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On rejection the piece goes back to the spot of
                                    ' triangle56_2. Exit Sub then skips the window, the counter
                                    ' and the final reset.
                                    triangle56_3.Top = triangle56_2.Top
                                    triangle56_3.Left = triangle56_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
                b = b + 2
            Loop
            a = a + 1
        Loop
        ' With an anchor found, the next check looks for a placed even-suffixed piece exactly 30
        ' pixels to the right on the same Top. Its "g" code is read, and only codes 1 to 4 are
        ' accepted.
        If trg1 = 1 Then
            c = 1
            Do While c <= 61
                d = 2
                Do While d <= 6
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is used here. With the piece snapped to Left 130,
                                ' Top 200, only a control at Left 160, Top 200 qualifies.
                                If triangle56_3.Left + 30 = ctrl2.Left And triangle56_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 later fills the second row of the window, pairing
                                        ' chiffre3g with chiffre1d.
                                        trd1 = 1
                                    Else
                                        ' A bad code undoes the placement. The piece was disabled
                                        ' when it snapped, so it must be enabled again or it would
                                        ' stay marked as placed at its old spot.
                                        triangle56_3.Top = triangle56_2.Top
                                        triangle56_3.Left = triangle56_2.Left
                                        triangle56_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    d = d + 2
                Loop
                c = c + 1
            Loop
        End If
        'vérification triangle 5ème chiffre
        If trg1 = 1 Then
            ' The lower neighbour is looked for exactly 53 pixels below on the same Left. For a
            ' piece at Top 200, a control at Top 253 matches. Its "h" code must be 3 or 4.
            f = 1
            Do While f <= 61
                g = 2
                Do While g <= 6
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle56_3.Top + 53 = ctrl3.Top And triangle56_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is shared by all three placements for the
                                        ' third window row, always paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle56_3.Top = triangle56_2.Top
                                        triangle56_3.Left = triangle56_2.Left
                                        triangle56_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    g = g + 2
                Loop
                f = f + 1
            Loop
        End If
        'vérification triangle supérieur gauche
        h = 1
        Do While h <= 61
            i = 1
            Do While i <= 5
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle56_3 has suffix 3 and may
                            ' have just been disabled by the snap. Without the test, it would
                            ' match itself and reject every valid placement.
                            If triangle56_3.Top = ctrl4.Top And triangle56_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle56_3" Then
                                triangle56_3.Enabled = True
                                triangle56_3.Top = triangle56_2.Top
                                triangle56_3.Left = triangle56_2.Left
                                triangle56_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                i = i + 2
            Loop
            h = h + 1
        Loop
        ' A window opens only when an anchor was found. Timer2 is switched on and valide.Text set
        ' to "1" each time a window opens.
        If trg1 = 1 Then
            fenetre1 = New calculseul
            fenetre1.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            'affichage des opérations selon opération effectué.
            If operation = 1 Then
                ' For addition, the neighbour's digit comes first and this piece's digit second,
                ' with no reordering.
                fenetre1.chiffre1.Text = chiffre2d
                fenetre1.chiffre2.Text = chiffre1g
                fenetre1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the larger digit comes first. With chiffre2d 5, the row reads 5
                ' - 2. With chiffre2d 1, the test fails and the row reads 2 - 1.
                If chiffre2d > chiffre1g Then
                    fenetre1.chiffre1.Text = chiffre2d
                    fenetre1.chiffre2.Text = chiffre1g
                Else
                    fenetre1.chiffre1.Text = chiffre1g
                    fenetre1.chiffre2.Text = chiffre2d
                End If
                fenetre1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator. Rnd returns a value in [0, 1), so Int(2 * Rnd()
                ' + 1) is 1 or 2. For example, Rnd 0.7 gives Int(2.4) = 2, and this piece's digit
                ' goes first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fenetre1.chiffre1.Text = chiffre2d
                    fenetre1.chiffre2.Text = chiffre1g
                Else
                    fenetre1.chiffre1.Text = chiffre1g
                    fenetre1.chiffre2.Text = chiffre2d
                End If
                fenetre1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the pair the same way as subtraction, larger digit first.
                If chiffre2d > chiffre1g Then
                    fenetre1.chiffre1.Text = chiffre2d
                    fenetre1.chiffre2.Text = chiffre1g
                Else
                    fenetre1.chiffre1.Text = chiffre1g
                    fenetre1.chiffre2.Text = chiffre2d
                End If
                fenetre1.signe1.Text = ":"
            End If
            ' The second row is filled only when the right neighbour matched. It pairs chiffre3g
            ' with chiffre1d, using the same four operation rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetre1.chiffre3.Text = chiffre3g
                    fenetre1.chiffre4.Text = chiffre1d
                    fenetre1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetre1.chiffre3.Text = chiffre3g
                        fenetre1.chiffre4.Text = chiffre1d
                    Else
                        fenetre1.chiffre3.Text = chiffre1d
                        fenetre1.chiffre4.Text = chiffre3g
                    End If
                    fenetre1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre1.chiffre3.Text = chiffre3g
                        fenetre1.chiffre4.Text = chiffre1d
                    Else
                        fenetre1.chiffre3.Text = chiffre1d
                        fenetre1.chiffre4.Text = chiffre3g
                    End If
                    fenetre1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetre1.chiffre3.Text = chiffre3g
                        fenetre1.chiffre4.Text = chiffre1d
                    Else
                        fenetre1.chiffre3.Text = chiffre1d
                        fenetre1.chiffre4.Text = chiffre3g
                    End If
                    fenetre1.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only when the lower neighbour matched, pairing chiffre4h
            ' with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetre1.chiffre5.Text = chiffre4h
                    fenetre1.chiffre6.Text = chiffre1b
                    fenetre1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        fenetre1.chiffre5.Text = chiffre4h
                        fenetre1.chiffre6.Text = chiffre1b
                    Else
                        fenetre1.chiffre5.Text = chiffre1b
                        fenetre1.chiffre6.Text = chiffre4h
                    End If
                    fenetre1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre1.chiffre5.Text = chiffre4h
                        fenetre1.chiffre6.Text = chiffre1b
                    Else
                        fenetre1.chiffre5.Text = chiffre1b
                        fenetre1.chiffre6.Text = chiffre4h
                    End If
                    fenetre1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        fenetre1.chiffre5.Text = chiffre4h
                        fenetre1.chiffre6.Text = chiffre1b
                    Else
                        fenetre1.chiffre5.Text = chiffre1b
                        fenetre1.chiffre6.Text = chiffre4h
                    End If
                    fenetre1.signe3.Text = ":"
                End If
            End If
            ' When a side had no neighbour, its row shows "/" and the answer box for that row is
            ' disabled, so it cannot be filled in.
            If trd1 = 0 Then
                fenetre1.chiffre3.Text = "/"
                fenetre1.chiffre4.Text = "/"
                fenetre1.resultat2.Text = "/"
                fenetre1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fenetre1.chiffre5.Text = "/"
                fenetre1.chiffre6.Text = "/"
                fenetre1.resultat3.Text = "/"
                fenetre1.resultat3.Enabled = False
            End If
            ' The total is disabled only when both extra rows are missing. With one extra row, the
            ' total stays active.
            If trd1 = 0 And trh1 = 0 Then
                fenetre1.total.Text = "/"
                fenetre1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels get nombrechiffre followed by " x". The
            ' labels of rows 2 and 3 are set only if those rows exist.
            If chiffremultiple = 1 Then
                fenetre1.m1.Text = nombrechiffre & " x"
                fenetre1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fenetre1.m3.Text = nombrechiffre & " x"
                    fenetre1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fenetre1.m5.Text = nombrechiffre & " x"
                    fenetre1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' The left-of placement mirrors the right-of placement. This piece sits 30 pixels left of
        ' the anchor and reads the anchor's "g" code.
        If trg1 = 0 Then
            a = 1
            Do While a <= 61
                b = 2
                Do While b <= 6
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Around the spot ctrl.Left - 30: with the anchor at Left 100, Top
                                ' 200, a drop at Left 65, Top 205 gives 65 - 70 = -5 and 205 - 200
                                ' = 5. Both are in range, so the piece snaps to Left 70.
                                If (triangle56_3.Top - ctrl.Top <= 10 And triangle56_3.Top - ctrl.Top >= -10) And (triangle56_3.Left - (ctrl.Left - 30) <= 10 And triangle56_3.Left - (ctrl.Left - 30) >= -10) Then
                                    ' Any "g" code from 1 to 4 is accepted, as in the
                                    ' right-neighbour check of the first placement.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle56_3.Top = ctrl.Top
                                        triangle56_3.Left = ctrl.Left - 30
                                        triangle56_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement and is never reset
                                        ' in this method.
                                        gauche = 1
                                    Else
                                        triangle56_3.Top = triangle56_2.Top
                                        triangle56_3.Left = triangle56_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop
            ' This looks for a placed piece exactly 30 pixels further left. Its "d" code must be 2
            ' or 4, and its digit will pair with chiffre1g.
            If trg2 = 1 Then
                c = 1
                Do While c <= 61
                    d = 2
                    Do While d <= 6
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle56_3.Left - 30 = ctrl2.Left And triangle56_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle56_3.Top = triangle56_2.Top
                                            triangle56_3.Left = triangle56_2.Left
                                            triangle56_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If
            'vérification triangle 5ème chiffre
            If trg2 = 1 Then
                ' The lower neighbour check is the same as in the first placement: 53 pixels down,
                ' "h" code 3 or 4.
                f = 1
                Do While f <= 61
                    g = 2
                    Do While g <= 6
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle56_3.Top + 53 = ctrl3.Top And triangle56_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle56_3.Top = triangle56_2.Top
                                            triangle56_3.Left = triangle56_2.Left
                                            triangle56_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If
            ' This repeats the overlap rejection of the first placement. The name test again keeps
            ' the snapped triangle56_3 from matching itself.
            h = 1
            Do While h <= 61
                i = 1
                Do While i <= 5
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle56_3.Top = ctrl4.Top And triangle56_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle56_3" Then
                                    triangle56_3.Enabled = True
                                    triangle56_3.Top = triangle56_2.Top
                                    triangle56_3.Left = triangle56_2.Left
                                    triangle56_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop
            ' The rows mirror the first window. chiffre2g pairs with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4h with chiffre1b.
            If trg2 = 1 Then
                fenetre2 = New calculseul
                fenetre2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                'affichage des opérations selon opération effectué.
                If operation = 1 Then
                    ' The digits come from the "g" code of the anchor on the right, paired with
                    ' this piece's right digit.
                    fenetre2.chiffre1.Text = chiffre2g
                    fenetre2.chiffre2.Text = chiffre1d
                    fenetre2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        ' The left neighbour's "d" digit meets this piece's left digit, chiffre1g.
                        fenetre2.chiffre3.Text = chiffre3d
                        fenetre2.chiffre4.Text = chiffre1g
                        fenetre2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        fenetre2.chiffre5.Text = chiffre4h
                        fenetre2.chiffre6.Text = chiffre1b
                        fenetre2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetre2.chiffre5.Text = chiffre4h
                            fenetre2.chiffre6.Text = chiffre1b
                        Else
                            fenetre2.chiffre5.Text = chiffre1b
                            fenetre2.chiffre6.Text = chiffre4h
                        End If
                        fenetre2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre2.chiffre5.Text = chiffre4h
                            fenetre2.chiffre6.Text = chiffre1b
                        Else
                            fenetre2.chiffre5.Text = chiffre1b
                            fenetre2.chiffre6.Text = chiffre4h
                        End If
                        fenetre2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            fenetre2.chiffre5.Text = chiffre4h
                            fenetre2.chiffre6.Text = chiffre1b
                        Else
                            fenetre2.chiffre5.Text = chiffre1b
                            fenetre2.chiffre6.Text = chiffre4h
                        End If
                        fenetre2.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    fenetre2.chiffre3.Text = "/"
                    fenetre2.chiffre4.Text = "/"
                    fenetre2.resultat2.Text = "/"
                    fenetre2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fenetre2.chiffre5.Text = "/"
                    fenetre2.chiffre6.Text = "/"
                    fenetre2.resultat3.Text = "/"
                    fenetre2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fenetre2.total.Text = "/"
                    fenetre2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    fenetre2.m1.Text = nombrechiffre & " x"
                    fenetre2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenetre2.m3.Text = nombrechiffre & " x"
                        fenetre2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fenetre2.m5.Text = nombrechiffre & " x"
                        fenetre2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The above placement is tried only when neither side placement found an anchor. Here the
        ' piece sits on top of a placed piece and meets the anchor's "h" code with its own
        ' chiffre1b.
        If trg1 = 0 And trg2 = 0 Then
            a = 1
            Do While a <= 61
                b = 2
                Do While b <= 6
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The expression is near zero when the piece's Top is near
                                ' ctrl.Top - 53. With the anchor at Top 300 and a drop at Top 250,
                                ' 250 - 300 + 53 = 3 is in range, so the piece snaps to Top 247 on
                                ' the same Left.
                                If (triangle56_3.Top - ctrl.Top + 53 <= 10 And triangle56_3.Top - ctrl.Top + 53 >= -10) And (triangle56_3.Left - ctrl.Left <= 10 And triangle56_3.Left - ctrl.Left >= -10) Then
                                    ' As in the lower-neighbour checks, only "h" codes 3 or 4 are
                                    ' accepted.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle56_3.Top = ctrl.Top - 53
                                        triangle56_3.Left = ctrl.Left
                                        triangle56_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle56_3.Top = triangle56_2.Top
                                        triangle56_3.Left = triangle56_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop
            ' The left neighbour is looked for at exactly Left - 30 on the snapped Top, with "d"
            ' code 2 or 4. The result is stored in chiffre3d and trd3.
            If trg3 = 1 Then
                c = 1
                Do While c <= 61
                    d = 2
                    Do While d <= 6
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle56_3.Left - 30 = ctrl2.Left And triangle56_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle56_3.Top = triangle56_2.Top
                                            triangle56_3.Left = triangle56_2.Left
                                            triangle56_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If
            'vérification triangle 5ème chiffre
            If trg3 = 1 Then
                ' This block looks at Left + 30 with the "g" code and accepts 1 to 4. It stores
                ' chiffre3g and sets trd3.
                f = 1
                Do While f <= 61
                    g = 2
                    Do While g <= 6
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle56_3.Left + 30 = ctrl3.Left And triangle56_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle56_3.Top = triangle56_2.Top
                                            triangle56_3.Left = triangle56_2.Left
                                            triangle56_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If
            ' The same overlap rejection runs once more for the above placement.
            h = 1
            Do While h <= 61
                i = 1
                Do While i <= 5
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle56_3.Top = ctrl4.Top And triangle56_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle56_3" Then
                                    triangle56_3.Enabled = True
                                    triangle56_3.Top = triangle56_2.Top
                                    triangle56_3.Left = triangle56_2.Left
                                    triangle56_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop
            ' Row 1 pairs the anchor's chiffre2h with chiffre1b. The other rows follow the trd3
            ' and trh3 flags, with the same per-operation ordering.
            If trg3 = 1 Then
                fenetre3 = New calculseul
                fenetre3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                'affichage des opérations selon opération effectué.
                If operation = 1 Then
                    fenetre3.chiffre1.Text = chiffre2h
                    fenetre3.chiffre2.Text = chiffre1b
                    fenetre3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        fenetre3.chiffre1.Text = chiffre2h
                        fenetre3.chiffre2.Text = chiffre1b
                    Else
                        fenetre3.chiffre1.Text = chiffre1b
                        fenetre3.chiffre2.Text = chiffre2h
                    End If
                    fenetre3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre3.chiffre1.Text = chiffre2h
                        fenetre3.chiffre2.Text = chiffre1b
                    Else
                        fenetre3.chiffre1.Text = chiffre1b
                        fenetre3.chiffre2.Text = chiffre2h
                    End If
                    fenetre3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        fenetre3.chiffre1.Text = chiffre2h
                        fenetre3.chiffre2.Text = chiffre1b
                    Else
                        fenetre3.chiffre1.Text = chiffre1b
                        fenetre3.chiffre2.Text = chiffre2h
                    End If
                    fenetre3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        ' Row 2 of this window uses chiffre3d against chiffre1g.
                        fenetre3.chiffre3.Text = chiffre3d
                        fenetre3.chiffre4.Text = chiffre1g
                        fenetre3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        fenetre3.chiffre5.Text = chiffre4h
                        fenetre3.chiffre6.Text = chiffre1b
                        fenetre3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetre3.chiffre5.Text = chiffre4h
                            fenetre3.chiffre6.Text = chiffre1b
                        Else
                            fenetre3.chiffre5.Text = chiffre1b
                            fenetre3.chiffre6.Text = chiffre4h
                        End If
                        fenetre3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre3.chiffre5.Text = chiffre4h
                            fenetre3.chiffre6.Text = chiffre1b
                        Else
                            fenetre3.chiffre5.Text = chiffre1b
                            fenetre3.chiffre6.Text = chiffre4h
                        End If
                        fenetre3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            fenetre3.chiffre5.Text = chiffre4h
                            fenetre3.chiffre6.Text = chiffre1b
                        Else
                            fenetre3.chiffre5.Text = chiffre1b
                            fenetre3.chiffre6.Text = chiffre4h
                        End If
                        fenetre3.signe3.Text = ":"
                    End If
                End If
                ' The rows and the total without a matched flag get the same "/" placeholders and
                ' disabled boxes as the other two windows.
                If trd3 = 0 Then
                    fenetre3.chiffre3.Text = "/"
                    fenetre3.chiffre4.Text = "/"
                    fenetre3.resultat2.Text = "/"
                    fenetre3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fenetre3.chiffre5.Text = "/"
                    fenetre3.chiffre6.Text = "/"
                    fenetre3.resultat3.Text = "/"
                    fenetre3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fenetre3.total.Text = "/"
                    fenetre3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    fenetre3.m1.Text = nombrechiffre & " x"
                    fenetre3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenetre3.m3.Text = nombrechiffre & " x"
                        fenetre3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fenetre3.m5.Text = nombrechiffre & " x"
                        fenetre3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' At most one of the three anchor flags can be 1, so each accepted release raises
        ' compteurtriangle by exactly one, and the label shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' A left release that found no anchor in any placement leaves the piece unplaced, so it is
        ' sent back to the spot of triangle56_2.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle56_3.Top = triangle56_2.Top
            triangle56_3.Left = triangle56_2.Left
        End If

    End Sub
End Class
