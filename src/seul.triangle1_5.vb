' Handles the mouse release on the draggable triangle piece triangle1_5 in Panel1. A right-button
' release swaps the piece for triangle1_6. Any other release tries three placements in turn, each
' tried only if the ones before it failed: beside an anchor's d side (trg1), beside its g side
' (trg2), or above its h side (trg3). Each placement reads side colours through couleur1,
' couleur_triangle and couleur, and reads side digits through chiffre and chiffrage, storing the
' results in shared class fields. It then opens a calculseul window with one to three operations
' pairing those digits with this piece's own values 6, 3 and 5. A refused colour or an exact
' overlap sends the piece back onto triangle1_2's position and leaves early; a completed placement
' raises compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle1_5. Flags and digits live in class fields rather
    ''' than locals, so an early Exit Sub keeps whatever was set up to that point. The counter at
    ''' the end is only reached when no check returned early.
    ''' </summary>
    Private Sub triangle1_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_5.MouseUpEvent
        ' A button value of 2 skips placement. It hides this piece, shows triangle1_6 on top of
        ' the z-order in its place, and returns before any flag is reset.
        If e.button = 2 Then
            triangle1_5.Visible = False
            triangle1_6.Visible = True
            triangle1_6.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. A release with any other value except 2 still goes
        ' through the placement checks, with _mouseDown left as it was.
        If e.button = 1 Then _mouseDown = False

        ' All nine flags are cleared on every release, so the result of an earlier drop cannot
        ' carry into this one. The digit 1, 2 or 3 names the placement mode, and g, d and h mark
        ' the anchor, the side neighbour and the neighbour below found in that mode.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the three numbers carried by this piece. Each calculator row pairs one of them
        ' with a neighbour's digit: chiffre1g with a d side, chiffre1d with a g side, and
        ' chiffre1b with an h side.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1b = 5

        'vérification et enregistrement des valeurs placées dans le triangle de l'opération 1

        For a = 1 To 61
            ' Only the even suffixes 2, 4 and 6 are searched, for rows 1 to 61. The odd-suffixed
            ' pieces, triangle1_5 among them, are only handled by the overlap scan further down.
            For b = 2 To 6 Step 2

                ' Builds names such as triangle12_4. A name that matches no control simply finds
                ' nothing in the scan below.
                triangle = "triangle" + a.ToString + "_" + b.ToString

                ' Panel1.Controls is scanned in full for each of the 183 names, and only direct
                ' children of Panel1 can match.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only a piece already locked in place (Enabled False) and lying more than
                        ' one triangle1_1 height above socle1 can act as anchor. For example, with
                        ' socle1.Top at 500 and a height of 50, the anchor's Top must be below
                        ' 450.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the suffix, so triangle12_4 gives coul12_4d. couleur1 is set just
                            ' before couleur_triangle runs, and couleur is tested right after it.
                            couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Accepts a drop within 10 pixels either way of the spot 30 px right
                            ' of the anchor. Example: an anchor at Left 100, Top 200 and the piece
                            ' at Left 137, Top 195 give offsets 7 and -5, so the piece snaps to
                            ' Left 130, Top 200.
                            If triangle1_5.Top - ctrl.Top <= 10 And triangle1_5.Top - ctrl.Top >= -10 And triangle1_5.Left - (ctrl.Left + 30) <= 10 And triangle1_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' Codes 2 and 4 accept this d-side match. Any other code moves the
                                ' piece back to triangle1_2's spot and ends the handler before any
                                ' calculator opens.
                                If couleur = 2 Or couleur = 4 Then

                                    ' chiffre names the side to read, and chiffrage leaves that
                                    ' side's digit in chiffred, which becomes the neighbour
                                    ' operand of row one.
                                    chiffre = "coul" + Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset matters because the neighbour
                                    ' searches below compare positions with = and no tolerance.
                                    triangle1_5.Top = ctrl.Top
                                    triangle1_5.Left = ctrl.Left + 30

                                    ' Disabling the piece marks it as placed, which is the same
                                    ' state the scans use to recognise other placed pieces.
                                    triangle1_5.Enabled = False

                                    ' trg1 both selects the first mode and blocks the second and
                                    ' third modes, which only run while it is 0.
                                    trg1 = 1

                                Else

                                    triangle1_5.Top = triangle1_2.Top
                                    triangle1_5.Left = triangle1_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With an anchor found, this looks for a second placed piece exactly 30 px to the right of
        ' triangle1_5 and reads its g side.
        If trg1 = 1 Then

            'affichage de l'opération 2 sur les chiffres placés dans le triangle de l'opération 1

            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" + c.ToString + "_" + d.ToString

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' An exact match is needed here. Example: a piece snapped to Left
                                ' 130, Top 200 only pairs with a placed piece at Left 160, Top
                                ' 200.
                                If triangle1_5.Left + 30 = ctrl2.Left And triangle1_5.Top = ctrl2.Top Then

                                    ' Codes 1 and 4 accept the g side. A refusal moves the piece
                                    ' home and re-enables it even though trg1 is already 1; the
                                    ' early exit means no calculator opens and the counter is not
                                    ' raised.
                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        ' trd1 decides whether the second calculator row is filled
                                        ' or shown as slashes.
                                        trd1 = 1

                                    Else

                                        triangle1_5.Top = triangle1_2.Top
                                        triangle1_5.Left = triangle1_2.Left

                                        triangle1_5.Enabled = True

                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next

                Next
            Next
        End If

        ' Looks for a placed piece directly below, 53 px lower at the same Left, and reads its h
        ' side.
        If trg1 = 1 Then

            'affichage de l'opération 3 sur les triangles placés dans le triangle de l'opération 1

            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" + f.ToString + "_" + g.ToString

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle1_5.Top + 53 = ctrl3.Top And triangle1_5.Left = ctrl3.Left Then

                                    ' Codes 3 and 4 accept the h side. A refusal undoes the
                                    ' placement the same way as the g-side check.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        ' trh1 decides whether the third calculator row is filled.
                                        trh1 = 1

                                    Else
                                        triangle1_5.Top = triangle1_2.Top
                                        triangle1_5.Left = triangle1_2.Left

                                        triangle1_5.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' Overlap check over the odd-suffixed pieces 1, 3 and 5. If another placed one sits at
        ' exactly the same Top and Left, the drop is undone and the handler leaves. It runs
        ' whatever trg1 is.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" + h.ToString + "_" & i.ToString

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name test is needed because triangle1_5 carries an odd suffix
                            ' and, once disabled by snapping, would otherwise match itself.
                            If triangle1_5.Top = ctrl4.Top And triangle1_5.Left = ctrl4.Left And ctrl4.Name <> "triangle1_5" Then

                                triangle1_5.Enabled = True

                                triangle1_5.Top = triangle1_2.Top
                                triangle1_5.Left = triangle1_2.Left

                                triangle1_5.Enabled = True

                                Exit Sub

                            End If
                        End If

                    End If

                Next
            Next

        Next

        ' Opens a calculseul window for the first mode and fills it from the digits collected
        ' above. Timer2 is started and valide is set to "1" at the same time.
        If trg1 = 1 Then

            Dim calc As New calculseul

            calc.Show()

            Timer2.Enabled = True

            valide.Text = "1"
            valide.Text = "1"

            'calculatrice texte partie gauche

            If operation = 1 Then
                ' operation selects the sign: 1 for +, 2 for -, 3 for x and 4 for :. For addition
                ' the neighbour's digit always comes first. Numbers assigned to Text are turned
                ' into strings by implicit conversion.
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction the larger value goes first, so 4 against 6 shows 6 - 4. On a
                ' tie the Else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then

                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g

                Else

                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d

                End If

                calc.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' For multiplication the order is random. Randomize reseeds from the system timer,
                ' and Int(2 * Rnd() + 1) gives 1 or 2 because Rnd returns values from 0 up to but
                ' not including 1.
                Randomize()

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

                ' Division also puts the larger value first, so 3 against 6 shows 6 : 3.
                If chiffre2d > chiffre1g Then

                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g

                Else

                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d

                End If

                calc.signe1.Text = ":"
            End If
            ' The second row is only written when the right-hand neighbour was found. It pairs
            ' chiffre3g with chiffre1d, using the same ordering rules as row one.
            If trd1 = 1 Then

                'calculatrice texte partie droite

                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then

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

            ' The third row pairs the digit below, chiffre4h, with chiffre1b, again with the same
            ' ordering rules.
            If trh1 = 1 Then

                'calculatrice texte partie centrale

                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4h
                    calc.chiffre6.Text = chiffre1b
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then

                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b

                    Else

                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h

                    End If

                    calc.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b

                    Else

                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h

                    End If

                    calc.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b

                    Else

                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h

                    End If

                    calc.signe3.Text = ":"
                End If
            End If

            ' A missing neighbour turns its row into slashes and disables the matching result box,
            ' so no answer can be typed there.
            If trd1 = 0 Then

                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False

            End If

            ' The same applies to the third row when nothing was found below the piece.
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If


            ' With neither extra row, the total box is disabled as well, leaving only row one to
            ' answer.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If

            'affichage des deux chiffres figurant à gauche du triangle de l'opé 1 si l'exercice est "chiffres multiples"
            If chiffremultiple = 1 Then

                ' In the multiple-digits exercise, each operand of a filled row gets nombrechiffre
                ' and " x" as a label. With nombrechiffre 3, m1 shows "3 x".
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If

        'si aucun triangle n'a été placé , vérification, enregistrement des chiffres des triangles de l'opération 2

        If trg1 = 0 Then

            ' Second mode, tried only when no d-side anchor took the piece. The piece may sit 30
            ' px left of a placed anchor, within the same 10 px window, and must match on the
            ' anchor's g side.
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a.ToString & "_" & b.ToString

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: an anchor at Left 100, Top 200 puts the target at Left
                                ' 70. A piece at Left 64, Top 204 gives offsets -6 and 4, so it
                                ' snaps to Left 70, Top 200.
                                If triangle1_5.Top - ctrl.Top <= 10 And triangle1_5.Top - ctrl.Top >= -10 And triangle1_5.Left - (ctrl.Left - 30) <= 10 And triangle1_5.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Codes 1 and 4 accept. Any other code sends the piece home
                                    ' and leaves the handler.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle1_5.Top = ctrl.Top
                                        triangle1_5.Left = ctrl.Left - 30

                                        triangle1_5.Enabled = False

                                        trg2 = 1

                                        gauche = 1

                                    Else

                                        triangle1_5.Top = triangle1_2.Top
                                        triangle1_5.Left = triangle1_2.Left

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If
                    Next
                Next
            Next

            'affichage du triangle de l'opération 2 avec les chiffres placés dans le triangle de l'opé 2
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c.ToString & "_" & d.ToString

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' The second neighbour lies on the far side, 30 px left of the
                                    ' piece, and is read on its d side, with codes 2 or 4
                                    ' accepted.
                                    If triangle1_5.Left - 30 = ctrl2.Left And triangle1_5.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle1_5.Top = triangle1_2.Top
                                            triangle1_5.Left = triangle1_2.Left

                                            triangle1_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next
            End If

            'affichage du triangle de l'opération 3 avec les chiffres placés dans le triangle de l'opération 2

            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f.ToString & "_" & g.ToString

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    ' The same check below the piece on its h side; chiffre4h and
                                    ' trh2 feed the third row.
                                    If triangle1_5.Top + 53 = ctrl3.Top And triangle1_5.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else

                                            triangle1_5.Top = triangle1_2.Top
                                            triangle1_5.Left = triangle1_2.Left

                                            triangle1_5.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as in the first mode. It runs whatever trg2 is, so an exact drop
            ' onto a placed odd-suffixed piece is always sent back.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + h.ToString + "_" & i.ToString

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle1_5.Top = ctrl4.Top And triangle1_5.Left = ctrl4.Left And ctrl4.Name <> "triangle1_5" Then

                                    triangle1_5.Enabled = True

                                    triangle1_5.Top = triangle1_2.Top
                                    triangle1_5.Left = triangle1_2.Left

                                    triangle1_5.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If

                    Next
                Next

            Next

            ' Calculator for the second mode. Row one pairs chiffre2g with chiffre1d, row two
            ' chiffre3d with chiffre1g, and row three chiffre4h with chiffre1b. Signs and ordering
            ' follow the first mode.
            If trg2 = 1 Then

                'affichage de la calculatrice, des chiffres, et des opérations de l'opération 1

                Dim calc As New calculseul

                calc.Show()

                Timer2.Enabled = True

                valide.Text = "1"
                valide.Text = "1"

                'partie gauche calculatrice

                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Larger value first for subtraction. A tie puts chiffre1d first.
                    If chiffre2g > chiffre1d Then

                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d

                    Else

                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g

                    End If

                    calc.signe1.Text = "-"

                ElseIf operation = 3 Then

                    ' Random order for multiplication, built the same way as in the first mode.
                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d

                    Else

                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g

                    End If

                    calc.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d

                    Else

                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g

                    End If

                    calc.signe1.Text = ":"
                End If
                ' Row two is only filled when the far-side neighbour matched its d side.
                If trd2 = 1 Then

                    'partie droite calcultrice

                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g

                        Else

                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d

                        End If

                        calc.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g

                        Else

                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d

                        End If

                        calc.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g

                        Else

                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d

                        End If

                        calc.signe2.Text = ":"
                    End If
                End If

                ' Row three is only filled when the neighbour below matched.
                If trh2 = 1 Then

                    'partie centrale calculatrice

                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b

                        Else

                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h

                        End If

                        calc.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b

                        Else

                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h

                        End If

                        calc.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b

                        Else

                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h

                        End If

                        calc.signe3.Text = ":"
                    End If
                End If

                ' Missing rows become slashes with disabled result boxes, and the total is
                ' disabled when both are missing.
                If trd2 = 0 Then

                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If


                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If

                ' Labels for the multiple-digits exercise, written only for rows that were filled.
                If chiffremultiple = 1 Then

                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If

        ' Third mode, tried only when both side placements failed. The piece may sit 53 px above a
        ' placed anchor and must match on the anchor's h side.
        If trg1 = 0 And trg2 = 0 Then

            'si aucun triangle n'a été placé, vérification et enregistrement des chiffres placés dans le triangle de l'opé 3

            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a.ToString & "_" & b.ToString

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Top - ctrl.Top + 53 is the offset from the spot 53 px above the
                                ' anchor. Example: an anchor at Top 300 and a piece at Top 250
                                ' give 3, so the piece snaps to Top 247 at the anchor's Left.
                                If triangle1_5.Top - ctrl.Top + 53 <= 10 And triangle1_5.Top - ctrl.Top + 53 >= -10 And triangle1_5.Left - ctrl.Left <= 10 And triangle1_5.Left - ctrl.Left >= -10 Then

                                    ' Codes 3 and 4 accept. Any other code sends the piece home
                                    ' and leaves.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle1_5.Top = ctrl.Top - 53
                                        triangle1_5.Left = ctrl.Left

                                        triangle1_5.Enabled = False

                                        trg3 = 1

                                    Else

                                        triangle1_5.Top = triangle1_2.Top
                                        triangle1_5.Left = triangle1_2.Left

                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Looks 30 px left of the snapped piece for a placed neighbour read on its d side, as
            ' in the second mode.
            If trg3 = 1 Then

                'affichage du triangle de l'opération 2 avec les chiffres placés dans le triangle de l'opé 3

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c.ToString & "_" & d.ToString

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle1_5.Left - 30 = ctrl2.Left And triangle1_5.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle1_5.Top = triangle1_2.Top
                                            triangle1_5.Left = triangle1_2.Left

                                            triangle1_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Also looks 30 px right of the piece for a placed neighbour read on its g side; codes
            ' 1 or 4 are accepted, and any other code sends the piece home and exits.
            If trg3 = 1 Then

                'affichage du triangle de l'opération 1 avec les chiffres placés dans celui-ci, venant de l'opération 2

                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f.ToString & "_" & g.ToString

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle1_5.Left + 30 = ctrl3.Left And triangle1_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else

                                            triangle1_5.Top = triangle1_2.Top
                                            triangle1_5.Left = triangle1_2.Left

                                            triangle1_5.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Overlap check again, so a drop onto an occupied odd-suffixed spot is sent back
            ' before any calculator opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + h.ToString + "_" & i.ToString

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle1_5.Top = ctrl4.Top And triangle1_5.Left = ctrl4.Left And ctrl4.Name <> "triangle1_5" Then

                                    triangle1_5.Enabled = True

                                    triangle1_5.Top = triangle1_2.Top
                                    triangle1_5.Left = triangle1_2.Left

                                    triangle1_5.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If

                    Next
                Next

            Next

            ' Calculator for the third mode. Row one pairs chiffre2h with chiffre1b; rows two and
            ' three use the same pairings and ordering rules as the second mode.
            If trg3 = 1 Then

                'affichage de la calculatrice,des chiffres et des opérations dans le triangle de l'opé 3

                Dim calc As New calculseul

                calc.Show()

                Timer2.Enabled = True

                valide.Text = "1"
                valide.Text = "1"

                'calculatrice partie gauche

                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2h
                    calc.chiffre2.Text = chiffre1b
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Larger value first for subtraction. A tie puts chiffre1b first.
                    If chiffre2h > chiffre1b Then

                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b

                    Else

                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h

                    End If

                    calc.signe1.Text = "-"

                ElseIf operation = 3 Then

                    ' Random order for multiplication, giving 1 or 2 exactly as above.
                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b

                    Else

                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h

                    End If

                    calc.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b

                    Else

                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h

                    End If

                    calc.signe1.Text = ":"
                End If
                ' Row two depends on trd3, which the neighbour searches of this mode set.
                If trd3 = 1 Then

                    'calculatrice partie droite

                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g

                        Else

                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d

                        End If

                        calc.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g

                        Else

                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d

                        End If

                        calc.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g

                        Else

                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d

                        End If

                        calc.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then

                    'calculatrice partie centrale

                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b

                        Else

                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h

                        End If

                        calc.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b

                        Else

                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h

                        End If

                        calc.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b

                        Else

                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h

                        End If

                        calc.signe3.Text = ":"
                    End If
                End If

                ' Missing rows become slashes with disabled result boxes, and the total is
                ' disabled when both are missing.
                If trd3 = 0 Then

                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If


                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If

                ' Labels for the multiple-digits exercise, only on filled rows.
                If chiffremultiple = 1 Then

                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then

                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If
        End If

        ' No mode matched, so the piece goes back onto triangle1_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            'si aucun triangle n'a été placé, on remet le triangle a sa boite

            triangle1_5.Top = triangle1_2.Top
            triangle1_5.Left = triangle1_2.Left

        End If

        ' compteurtriangle counts completed placements and is copied into compteur. Any early Exit
        ' Sub above skips this, so refused or overlapping drops are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub
End Class
