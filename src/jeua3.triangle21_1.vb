' Handles the mouse release on the draggable piece triangle21_1 inside Panel1. It either snaps the
' piece against an already placed piece whose touching edge has an accepted colour code, or sends
' it back to triangle21_2's position. Placed pieces are found by their generated names and by
' being disabled, and a snapped piece is disabled in turn. Three placement rules are tried in a
' fixed order: beside an anchor on its left, then beside one on its right, then above one. After
' each rule, exact neighbours are checked, with edge colours and numbers read through
' couleur_triangle and chiffrage via the shared fields couleur1, couleur and chiffre. A successful
' placement opens a calculseul form with one operation row per touching edge, fills it from the
' shared operation, chiffremultiple and nombrechiffre values, and advances compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every Exit Sub after the first block leaves the calculseul form unopened and
    ''' compteurtriangle unchanged, even when a trg flag is already 1. Only a run that reaches the
    ''' end can show a form and count the placement.
    ''' </summary>
    Private Sub triangle21_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_1.MouseUpEvent

        ' The right button hides this triangle and brings triangle21_2 to the front. The checks
        ' below do not run for triangle21_1.
        If e.button = 2 Then
            triangle21_1.Visible = False
            triangle21_2.Visible = True
            triangle21_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag. Any button other than 2 still goes through
        ' all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge values of this piece. chiffre1g is paired with a neighbour's right-edge ("d")
        ' number, chiffre1d with a left-edge ("g") number and chiffre1b with a top-edge ("h")
        ' number when the calculation rows are filled.
        chiffre1g = 5
        chiffre1d = 7
        chiffre1b = 2
        ' VERIF TRIANGLE GAUCHE 1 - Décollement 

        For a = 1 To 61
            ' Only names ending in _2, _4 or _6 are searched, for numbers 1 to 61. Each name costs
            ' a full pass over Panel1.Controls, so this search alone makes 183 passes per release.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, which is the state a piece is given once
                        ' snapped. Its Top must also be less than socle1.Top minus triangle1_1's
                        ' height. This height filter applies only to the anchor searches, not to
                        ' the neighbour checks that follow.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the numeric suffix, so "triangle14_4" gives couleur1 "coul14_4d".
                            ' The 12 is only an upper length, so two-digit numbers pass through
                            ' whole.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 has to be set before this call, and the test below reads
                            ' couleur right after it. The edge to look up and the code that
                            ' decides the match are therefore passed only through these shared
                            ' fields.
                            couleur_triangle()
                            ' Tolerance is 10 pixels each way, measured against the spot 30 pixels
                            ' right of the anchor. Example: an anchor at Left 200, Top 100 gives a
                            ' target Left of 230. A drop at Left 238, Top 95 differs by 8 and -5,
                            ' so it is in range and snaps to Left 230, Top 100.
                            If triangle21_1.Top - ctrl.Top <= 10 And triangle21_1.Top - ctrl.Top >= -10 And triangle21_1.Left - (ctrl.Left + 30) <= 10 And triangle21_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' A right ("d") edge accepts codes 2 and 4. The same pattern
                                ' recurs below with 3 or 4 for "g" edges and 1 or 4 for "h" edges,
                                ' so code 4 matches on every side.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage gets the same edge name as the colour lookup. The
                                    ' number for a right edge is read back from chiffred and kept
                                    ' in chiffre2d for the first calculation row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle21_1.Top = ctrl.Top
                                    triangle21_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, so it now qualifies for
                                    ' the disabled-piece checks. That includes the odd-suffix
                                    ' overlap check, which therefore has to skip its own name.
                                    triangle21_1.Enabled = False
                                    ' The loops keep going after a match. A later anchor that is
                                    ' also within range can move the piece again and overwrite
                                    ' chiffre2d, and a later near anchor with a wrong colour still
                                    ' rejects the drop.
                                    trg1 = 1
                                Else
                                    ' A near anchor with a wrong edge colour rejects the drop: the
                                    ' piece goes back to triangle21_2's position and the handler
                                    ' ends before any form or count.
                                    triangle21_1.Top = triangle21_2.Top
                                    triangle21_1.Left = triangle21_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Vérif triangle 2DROITE 1 Collage
        If trg1 = 1 Then
            ' Runs only after a left-side anchor. It looks for a placed piece exactly 30 pixels to
            ' the right at the same Top, whose left ("g") edge must carry 3 or 4. There is no
            ' tolerance and no socle1 height filter here.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the suffix gets "g" because the neighbour touches with its
                                ' left edge, so its value comes back in chiffreg and is stored in
                                ' chiffre3g.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Positions are compared exactly, which relies on placed pieces
                                ' sitting on the same 30 and 53 pixel offsets used when snapping.
                                ' For example, a piece snapped to Left 230, Top 100 matches a
                                ' neighbour at Left 260, Top 100.
                                If triangle21_1.Left + 30 = ctrl2.Left And triangle21_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle21_1.Top = triangle21_2.Top
                                        triangle21_1.Left = triangle21_2.Left
                                        triangle21_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Vérif triangle haut 1 Collage

        If trg1 = 1 Then
            ' Looks for a placed piece directly below: its Top must be exactly 53 pixels lower at
            ' the same Left, and its top ("h") edge needs 1 or 4. The value is stored in chiffre4h
            ' for the third row.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: this piece at Top 100, Left 230 matches a placed piece
                                ' at Top 153, Left 230.
                                If triangle21_1.Top + 53 = ctrl3.Top And triangle21_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle21_1.Top = triangle21_2.Top
                                        triangle21_1.Left = triangle21_2.Left
                                        triangle21_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next
                Next

            Next
        End If
        ' Rejects a drop that sits exactly on a placed piece with an odd suffix (_1, _3, _5). It
        ' runs before the form is built, so an overlap cancels the form and the count even after a
        ' successful anchor.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle21_1 itself, which is disabled and
                            ' would otherwise always match its own position once snapped.
                            If triangle21_1.Top = ctrl4.Top And triangle21_1.Left = ctrl4.Left And ctrl4.Name <> "triangle21_1" Then
                                ' Re-enabling undoes the snap from the anchor pass. Exiting here
                                ' leaves trg1 at 1, but no form is shown and nothing is counted.
                                triangle21_1.Enabled = True
                                triangle21_1.Top = triangle21_2.Top
                                triangle21_1.Left = triangle21_2.Left
                                triangle21_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul window is created and shown before its fields are filled. Each
        ' successful release opens another one, and nothing in this method closes earlier windows.
        If trg1 = 1 Then
            ' On crée la nouvelle form
            Dim calcul As New calculseul
            ' On affiche la nouvelle form
            calcul.Show()

            ' Remplissage des cases dans calculseul
            If operation = 1 Then
                ' First row: the anchor's right-edge value chiffre2d against chiffre1g. operation
                ' picks the sign (1 "+", 2 "-", 3 "x", 4 ":"), and any other value writes nothing
                ' to the row.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first, and on a tie chiffre1g goes first.
                ' Example: chiffre2d 3 and chiffre1g 5 give chiffre1 "5", chiffre2 "3", signe1
                ' "-".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication order is random. Rnd() is in [0, 1), so Int(2 * Rnd() + 1) is 1
                ' for values below 0.5 and 2 otherwise, each choosing one order. Randomize with no
                ' argument reseeds from the system timer.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction. For example, 2 and 8
                ' give "8 : 2".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' The second row exists only when a right-hand neighbour was found. It pairs that
            ' neighbour's left-edge value chiffre3g with chiffre1d, using the same sign and
            ' ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If

            ' Third row: the lower neighbour's top-edge value chiffre4h against chiffre1b, with
            ' the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows "/" in both operand boxes and in its answer box, and
            ' the answer box is disabled.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            ' Same placeholder treatment for the third row when no lower neighbour was found.
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' With neither extra row present, the total box is disabled too, leaving only the
            ' first row's operation in use.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' Remplissage des m1 m2 EN MULTIPLICATION
            If chiffremultiple = 1 Then
                ' Only when chiffremultiple is 1: each row that exists gets the label
                ' nombrechiffre followed by " x" in its two m boxes. The m boxes of missing rows
                ' are not written. Example: nombrechiffre 3 gives "3 x" in m1 and m2.
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If
        ' VERIF TRIANGLE DROITE 1 - Décollement 
        If trg1 = 0 Then
            ' Tried only when no left-side anchor was placed. It mirrors the first pass with the
            ' anchor on the right: the target spot is 30 pixels left of it, and the anchor's left
            ' ("g") edge must carry 3 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same anchor conditions as the first pass: disabled, and Top less
                            ' than socle1.Top minus triangle1_1's height.
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 200, Top 100 gives a target Left of
                                ' 170. A drop at Left 165, Top 108 differs by -5 and 8, so it
                                ' snaps to Left 170, Top 100.
                                If triangle21_1.Top - ctrl.Top <= 10 And triangle21_1.Top - ctrl.Top >= -10 And triangle21_1.Left - (ctrl.Left - 30) <= 10 And triangle21_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's left-edge value is kept in chiffre2g and
                                        ' paired with chiffre1d in the first row.
                                        chiffre2g = chiffreg
                                        triangle21_1.Top = ctrl.Top
                                        triangle21_1.Left = ctrl.Left - 30
                                        triangle21_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path. This method
                                        ' neither reads it nor clears it at the start.
                                        gauche = 1 ' de quel cote part le haut du 2D ?
                                    Else
                                        triangle21_1.Top = triangle21_2.Top
                                        triangle21_1.Left = triangle21_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Vérif triangle 2 DROITE Collage
            If trg2 = 1 Then
                ' The extra side neighbour here lies exactly 30 pixels to the left, and its right
                ' ("d") edge needs 2 or 4. Its value goes to chiffre3d for the second row.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_1.Left - 30 = ctrl2.Left And triangle21_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle21_1.Top = triangle21_2.Top
                                            triangle21_1.Left = triangle21_2.Left
                                            triangle21_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Vérif triangle haut 1 Collage

            If trg2 = 1 Then
                ' Lower-neighbour check identical to the first pass, storing into chiffre4h and
                ' setting trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle21_1.Top + 53 = ctrl3.Top And triangle21_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle21_1.Top = triangle21_2.Top
                                            triangle21_1.Left = triangle21_2.Left
                                            triangle21_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next
                    Next

                Next
            End If
            ' Same overlap rejection as after the first pass. It also runs when trg2 stayed 0,
            ' though then the final block would return the piece anyway.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_1.Top = ctrl4.Top And triangle21_1.Left = ctrl4.Left And ctrl4.Name <> "triangle21_1" Then
                                    triangle21_1.Enabled = True
                                    triangle21_1.Top = triangle21_2.Top
                                    triangle21_1.Left = triangle21_2.Left
                                    triangle21_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form is filled as in the first pass: chiffre2g against chiffre1d in the first
            ' row, chiffre3d against chiffre1g in the second, and chiffre4h against chiffre1b in
            ' the third.
            If trg2 = 1 Then
                ' On crée la nouvelle form
                Dim calcul2 As New calculseul
                ' On affiche la nouvelle form
                calcul2.Show()

                ' Remplissage des cases dans calculseul
                If operation = 1 Then
                    ' For addition the anchor's value is always written first and this piece's
                    ' second.
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If

                ' The second row appears only if the left-hand neighbour with a matching "d" edge
                ' was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If

                ' The third row appears only if the lower neighbour with a matching "h" edge was
                ' found.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour get the same "/" placeholders and disabled boxes as in
                ' the first pass.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' Remplissage des m1 m2 EN MULTIPLICATION
                If chiffremultiple = 1 Then
                    ' The multiplication labels follow the same rule: m3/m4 and m5/m6 are written
                    ' only for rows that exist.
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' VERIF TRIANGLE DROITE1
        If trg1 = 0 And trg2 = 0 Then
            ' Last rule, used when neither side anchor matched: place the piece above a placed
            ' piece. The target Top is 53 pixels above the anchor at the same Left, and the
            ' anchor's top ("h") edge must carry 1 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 measures against the spot above the anchor. Example:
                                ' an anchor at Top 300, Left 200 and a drop at Top 250, Left 204
                                ' give 250 - 300 + 53 = 3 and 4, both in range, so the piece snaps
                                ' to Top 247, Left 200.
                                If triangle21_1.Top - ctrl.Top + 53 <= 10 And triangle21_1.Top - ctrl.Top + 53 >= -10 And triangle21_1.Left - ctrl.Left <= 10 And triangle21_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The anchor's top-edge value chiffre2h is paired with
                                        ' chiffre1b in the first row.
                                        chiffre2h = chiffreh
                                        triangle21_1.Top = ctrl.Top - 53
                                        triangle21_1.Left = ctrl.Left
                                        triangle21_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle21_1.Top = triangle21_2.Top
                                        triangle21_1.Left = triangle21_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Vérif triangle 2DROITE 3 Collage
            If trg3 = 1 Then
                ' Side neighbours of the piece placed above come first: a piece exactly 30 pixels
                ' to the left whose "d" edge needs 2 or 4, stored in chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_1.Left - 30 = ctrl2.Left And triangle21_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle21_1.Top = triangle21_2.Top
                                            triangle21_1.Left = triangle21_2.Left
                                            triangle21_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Vérif triangle 2 GAUCHE Collage
            If trg3 = 1 Then
                ' Then a piece exactly 30 pixels to the right whose "g" edge needs 3 or 4, stored
                ' in chiffre3g. Both checks set the same flag, trd3.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle21_1.Left + 30 = ctrl3.Left And triangle21_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle21_1.Top = triangle21_2.Top
                                            triangle21_1.Left = triangle21_2.Left
                                            triangle21_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Vérif triangle 3 Collage

            For h = 1 To 61
                ' Same overlap rejection, applied after the third pass.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_1.Top = ctrl4.Top And triangle21_1.Left = ctrl4.Left And ctrl4.Name <> "triangle21_1" Then
                                    triangle21_1.Enabled = True
                                    triangle21_1.Top = triangle21_2.Top
                                    triangle21_1.Left = triangle21_2.Left
                                    triangle21_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the third pass. The first row pairs chiffre2h with chiffre1b under the
            ' usual sign and ordering rules.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If

                ' The second row is built from chiffre3d and chiffre1g whichever of the two side
                ' checks set trd3.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If

                ' In this method trh3 is only ever assigned 0, so this row stays unfilled unless
                ' its value changes elsewhere. Otherwise the "/" block below fills it.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' Placeholder rows and disabled boxes for the third pass, with the same rules as
                ' the first two passes.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' Remplissage des m1 m2 EN MULTIPLICATION
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' Every placement that got this far adds one to compteurtriangle and shows the count in
        ' compteur. Rejected drops have already left through Exit Sub and are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor in any pass: the piece goes back to triangle21_2's position, and its Enabled
        ' state is not changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle21_1.Top = triangle21_2.Top
            triangle21_1.Left = triangle21_2.Left
        End If
    End Sub
End Class
