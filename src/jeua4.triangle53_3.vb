' Decides where the piece triangle53_3 lands when a mouse button is released over it, and opens a
' calculseul exercise for the edges it now touches. A right release swaps it for triangle53_4. Any
' other release runs up to three placement attempts in order: right of, left of, then above a
' placed even-numbered triangle, each tried only when the earlier ones did not snap. Every attempt
' reads edge colours through couleur_triangle and edge numbers through chiffrage, both fed by the
' shared couleur1 and chiffre strings. Any colour mismatch or overlap sends the piece back to
' triangle53_2's position, and a successful attempt raises compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over the piece. e.button is compared with 2 and 1 below, and
    ''' any other value skips both tests and goes straight into the placement checks.
    ''' </summary>
    Private Sub triangle53_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle53_3.MouseUpEvent
        ' Button 2 hides this piece and shows triangle53_4 in front of the other controls. The
        ' handler then returns before any placement logic, so a right release never snaps or
        ' scores.
        If e.button = 2 Then
            triangle53_3.Visible = False
            triangle53_4.Visible = True
            triangle53_4.BringToFront()
            Exit Sub

        End If


        If e.button = 1 Then
            ' Only a left release clears _mouseDown. Other non-right buttons leave it as it was
            ' while still running the placement checks.
            _mouseDown = False
        End If
        ' Zeroes the nine flags before any loop reads them. trg1 to trg3 record whether attempt 1,
        ' 2 or 3 snapped the piece, and trd and trh record whether a side neighbour and a bottom
        ' neighbour also matched in that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are this piece's own edge numbers: 4 on the left edge (g), 1 on the right (d) and
        ' 1 on the bottom (b). Each exercise row pairs one of them with the number on the touching
        ' edge of a neighbour.
        chiffre1g = 4
        chiffre1d = 1
        chiffre1b = 1

        ' Attempt 1 looks for a placed anchor on the piece's left. Names are built as
        ' triangle{a}_{b}, with a from 1 to 61 and b equal to 2, 4 or 6. That gives 183 names,
        ' each searched for by a full pass over Panel1.Controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' A name that no control carries simply matches nothing in this pass.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' An anchor counts only if it is disabled, which is how this handler marks
                        ' a snapped piece. Its top must also be more than one triangle1_1 height
                        ' above socle1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight-letter prefix triangle, so
                            ' triangle12_4 gives the key coul12_4d, and the trailing d picks the
                            ' anchor's right edge. The test below reads couleur, which
                            ' couleur_triangle is expected to fill from couleur1.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: the piece's top must be within 10 px of the anchor's
                            ' top, and its left within 10 px of the anchor's left plus 30.
                            ' Example: an anchor at Left 200, Top 100 and a piece dropped at Left
                            ' 236, Top 95 give differences of 6 and -5, so the piece snaps to Left
                            ' 230, Top 100.
                            If triangle53_3.Top - ctrl.Top <= 10 And triangle53_3.Top - ctrl.Top >= -10 And triangle53_3.Left - (ctrl.Left + 30) <= 10 And triangle53_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only colours 1 and 4 may sit against an anchor's right edge. Any
                                ' other colour rejects the drop.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffred is read straight after chiffrage runs on this key.
                                    ' It is kept in chiffre2d as the anchor number for row 1,
                                    ' before later calls can replace it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Exact coordinates matter here, because the neighbour and
                                    ' overlap checks below compare positions with = rather than a
                                    ' window. The scan keeps going after a snap, so a later anchor
                                    ' that also fits would overwrite chiffre2d and move the piece
                                    ' again.
                                    triangle53_3.Top = ctrl.Top
                                    triangle53_3.Left = ctrl.Left + 30
                                    triangle53_3.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Wrong colour sends the piece to triangle53_2's position and
                                    ' ends the handler without scoring.
                                    triangle53_3.Top = triangle53_2.Top
                                    triangle53_3.Left = triangle53_2.Left

                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' Side neighbour for attempt 1: an even triangle exactly 30 px to the right at the same
        ' top. Its left edge (suffix g) must have colour 1 to 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Plain equality works here because the snap above set the piece's
                                ' coordinates exactly.
                                If triangle53_3.Left + 30 = ctrl2.Left And triangle53_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' This is the number of the neighbour's left edge, paired
                                        ' with the piece's right number chiffre1d in row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A neighbour with an unlisted colour undoes the snap. The
                                        ' piece returns to triangle53_2's position and is
                                        ' re-enabled so it can be dragged again.
                                        triangle53_3.Top = triangle53_2.Top
                                        triangle53_3.Left = triangle53_2.Left
                                        triangle53_3.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' Bottom neighbour: an even triangle exactly 53 px lower at the same left. Its top edge
        ' (suffix h) must match, and its number goes to chiffre4h for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle53_3.Top + 53 = ctrl3.Top And triangle53_3.Left = ctrl3.Left Then
                                    ' Only colours 3 and 4 are accepted on a top edge, the same
                                    ' rule the third attempt applies to its anchor.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle53_3.Top = triangle53_2.Top
                                        triangle53_3.Left = triangle53_2.Left
                                        triangle53_3.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        ' Overlap rejection, which runs whether or not attempt 1 snapped. Names with odd suffixes
        ' 1, 3 and 5 are scanned, and any disabled one at exactly the piece's position sends the
        ' piece back. If nothing snapped, the position tested is still the drop point.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle53_3 has an odd suffix. Once
                            ' snapped it is itself disabled at this very position and would
                            ' otherwise reject itself.
                            If triangle53_3.Top = ctrl4.Top And triangle53_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle53_3" Then
                                triangle53_3.Enabled = True
                                triangle53_3.Top = triangle53_2.Top
                                triangle53_3.Left = triangle53_2.Left
                                triangle53_3.Enabled = True

                                Exit Sub


                            End If


                        End If

                    End If
                Next ctrl4
            Next i
        Next h


        ' A snapped piece opens a new calculseul form with up to three rows: row 1 for the anchor
        ' edge, row 2 for the side neighbour and row 3 for the bottom neighbour. operation picks
        ' the sign for every row: 1 gives +, 2 gives -, 3 gives x and 4 gives :.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            ' Show is not modal, so the handler carries on and fills the labels on the already
            ' visible form.
            calcul.Show()

            ' Addition keeps the anchor's number first.
            If operation = 1 Then
                ' Row 1 pairs the anchor's right-edge number with the piece's left number, which
                ' is 4.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the value that compares greater first. With 2 and 4 the row
                ' reads 4 - 2. Equal values take the Else branch, where the order makes no
                ' difference.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Multiplication orders the pair at random. Rnd lies in [0, 1), so Int(2 * Rnd() +
                ' 1) is 1 or 2 with equal odds, and 1 keeps the anchor number first. Randomize
                ' reseeds from the system timer before each draw.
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
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a side neighbour matched. It follows the same sign and
            ' ordering rules as row 1.
            If trd1 = 1 Then

                'SI ON SE TROUVE EN ADDITION
                If operation = 1 Then
                    ' The neighbour's left-edge number leads and the piece's right number 1
                    ' follows.
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                    'SI ON SE TROUVE EN SOUSTRACTION

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                    'SI ON SE TROUVE EN MULTIPLICATION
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

                    'SI ON SE TROUVE EN DIVISION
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
            ' Row 3 pairs the bottom neighbour's number with the piece's own bottom number
            ' chiffre1b, under the same four rules.
            If trh1 = 1 Then


                'SI ON SE TROUVE EN ADDITION
                If operation = 1 Then
                    ' For addition the bottom neighbour's number always comes first.
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                    'SI ON SE TROUVE EN SOUSTRACTION
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                    'SI ON SE TROUVE EN MULTIPLICATION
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
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"

                End If

            End If

            ' A row without a neighbour shows / in both operands and in the result box. The result
            ' box is disabled so nothing can be typed there.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False

            End If
            ' With neither extra row, the total field is blanked and disabled as well, leaving
            ' only row 1 to answer.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, both operands of each used row get nombrechiffre followed
            ' by " x" as a prefix label, so 3 gives "3 x". Rows shown as / keep their labels
            ' unchanged.
            If chiffremultiple = 1 Then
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


        'ON RECOMMENCE LA BOUCLE POUR EVALUER SI LA NOUVELLE PIECE VERT EN GAUCHE

        If trg1 = 0 Then
            'ON EVALUE EN GHA, PIECE PREMIERE LIGNE
            For a = 1 To 61
                ' Attempt 2 runs only when attempt 1 did not snap. It uses the same scan, now
                ' looking for an anchor on the piece's right, so the piece must lie within 10 px
                ' of 30 px to the left of it.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                                ' Suffix g selects the anchor's left edge, which faces the piece.
                                ' Any colour from 1 to 4 is accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 200, Top 100 and a piece dropped at
                                ' Left 165, Top 104 give differences of -5 and 4, so the piece
                                ' snaps to Left 170, Top 100.
                                If triangle53_3.Top - ctrl.Top <= 10 And triangle53_3.Top - ctrl.Top >= -10 And triangle53_3.Left - (ctrl.Left - 30) <= 10 And triangle53_3.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the anchor number for row 1, paired
                                        ' later with the piece's right number chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle53_3.Top = ctrl.Top
                                        triangle53_3.Left = ctrl.Left - 30
                                        triangle53_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path.
                                        gauche = 1

                                    Else
                                        triangle53_3.Top = triangle53_2.Top
                                        triangle53_3.Left = triangle53_2.Left

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            '   END DE LA BOUCLE POUR EVALUER SI LA PIECE CLIQU2 VA EN GAUCHE

            If trg2 = 1 Then
                ' With the anchor on the right, the side neighbour is looked for exactly 30 px to
                ' the left at the same top. Its right edge (suffix d) must have colour 1 or 4.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle53_3.Left - 30 = ctrl2.Left And triangle53_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' This number is paired with the piece's left number
                                            ' chiffre1g in row 2.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle53_3.Top = triangle53_2.Top
                                            triangle53_3.Left = triangle53_2.Left
                                            triangle53_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If


                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' Bottom neighbour for attempt 2 follows the same rule as in attempt 1, with the flag
            ' kept in trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle53_3.Top + 53 = ctrl3.Top And triangle53_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle53_3.Top = triangle53_2.Top
                                            triangle53_3.Left = triangle53_2.Left
                                            triangle53_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If


                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' Same overlap rejection as in attempt 1, now applied to the position attempt 2 may
            ' have set.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_3.Top = ctrl4.Top And triangle53_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle53_3" Then
                                    triangle53_3.Enabled = True
                                    triangle53_3.Top = triangle53_2.Top
                                    triangle53_3.Left = triangle53_2.Left
                                    triangle53_3.Enabled = True

                                    Exit Sub


                                End If


                            End If

                        End If
                    Next ctrl4
                Next i
            Next h

            ' Attempt 2 rows pair numbers as follows. Row 1 puts the anchor's chiffre2g with the
            ' piece's right number chiffre1d, row 2 puts chiffre3d with the piece's left number
            ' chiffre1g, and row 3 puts the bottom number with chiffre1b.
            If trg2 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    ' Example: with the anchor number 3 and chiffre1d equal to 1, addition reads 3
                    ' + 1.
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
                    ' A draw of 1 keeps the anchor number chiffre2g first.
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

                ' Row 2 appears only when the left-side neighbour matched. Otherwise it is blanked
                ' further down.
                If trd2 = 1 Then

                    'SI ON SE TROUVE EN ADDITION
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                        'SI ON SE TROUVE EN SOUSTRACTION

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                        'SI ON SE TROUVE EN MULTIPLICATION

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
                        'SI ON SE TROUVE EN DIVISION
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"

                    End If

                End If

                If trh2 = 1 Then

                    'SI ON SE TROUVE EN ADDITION
                    If operation = 1 Then

                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"


                        'SI ON SE TROUVE EN SOUSTRACTION
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                        'SI ON SE TROUVE EN MULTIPLICATION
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
                        'SI ON SE TROUVE EN DIVISION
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

                ' Missing rows are blanked and disabled exactly as in attempt 1.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' Prefix labels again go only on rows that carry numbers.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '     *************************** PARTIE EN HAUT *********************************************************

        ' ON RECOMMENCE LA BOUCLE POUR EVALUER SI LA NOUVELLE PIECE VART EN HAUT

        If trg1 = 0 And trg2 = 0 Then
            'ON EVALUE EN HAUT, PIECE PREMIERE LIGNE
            For a = 1 To 61
                ' Attempt 3 runs only when neither side attempt snapped. It looks for an anchor
                ' directly below the piece.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                                ' Suffix h selects the anchor's top edge, which must have colour 3
                                ' or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Window: the piece's top must be within 10 px of 53 px above the
                                ' anchor, and its left within 10 px of the anchor's left. Example:
                                ' an anchor at Top 300, Left 120 and a piece at Top 250, Left 125
                                ' give differences of 3 and 5, so the piece snaps to Top 247, Left
                                ' 120.
                                If triangle53_3.Top - ctrl.Top + 53 <= 10 And triangle53_3.Top - ctrl.Top + 53 >= -10 And triangle53_3.Left - ctrl.Left <= 10 And triangle53_3.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is paired with the piece's bottom number
                                        ' chiffre1b in row 1.
                                        chiffre2h = chiffreh
                                        triangle53_3.Top = ctrl.Top - 53
                                        triangle53_3.Left = ctrl.Left
                                        triangle53_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle53_3.Top = triangle53_2.Top
                                        triangle53_3.Left = triangle53_2.Left

                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' Left-side neighbour: an even triangle 30 px to the left at the same top, whose right
            ' edge must have colour 1 or 4. Its number goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle53_3.Left - 30 = ctrl2.Left And triangle53_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle53_3.Top = triangle53_2.Top
                                            triangle53_3.Left = triangle53_2.Left
                                            triangle53_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If


                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' Right-side neighbour: an even triangle 30 px to the right, whose left edge may have
            ' colour 1 to 4. It sets the same trd3 flag as the left-side check.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle53_3.Left + 30 = ctrl3.Left And triangle53_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle53_3.Top = triangle53_2.Top
                                            triangle53_3.Left = triangle53_2.Left
                                            triangle53_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If


                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' Overlap rejection again, now at the position attempt 3 may have set.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_3.Top = ctrl4.Top And triangle53_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle53_3" Then
                                    triangle53_3.Enabled = True
                                    triangle53_3.Top = triangle53_2.Top
                                    triangle53_3.Left = triangle53_2.Left
                                    triangle53_3.Enabled = True

                                    Exit Sub


                                End If


                            End If

                        End If
                    Next ctrl4
                Next i
            Next h

            ' Attempt 3 rows pair numbers as follows. Row 1 puts chiffre2h with chiffre1b, row 2
            ' puts chiffre3d with chiffre1g, and row 3 depends on trh3.
            If trg3 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()

                ' Addition keeps the anchor's top-edge number first.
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

                ' Row 2 is filled whenever trd3 is 1, using the same sign and ordering rules as
                ' row 1.
                If trd3 = 1 Then


                    'SI ON SE TROUVE EN ADDITION
                    If operation = 1 Then

                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"


                        'SI ON SE TROUVE EN SOUSTRACTION

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                        'SI ON SE TROUVE EN MULTIPLICATION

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
                        'SI ON SE TROUVE EN DIVISION
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then


                    'SI ON SE TROUVE EN ADDITION
                    If operation = 1 Then

                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"


                        'SI ON SE TROUVE EN SOUSTRACTION
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                        'SI ON SE TROUVE EN MULTIPLICATION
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
                        'SI ON SE TROUVE EN DIVISION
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

                ' Blank rows are shown with / and disabled as in the other attempts.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        ' Any snapped attempt adds one to compteurtriangle and shows the new count in compteur.
        ' Attempts that failed a neighbour or overlap check already returned, so they never reach
        ' this count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no attempt found an anchor, the piece goes back to triangle53_2's position. This
        ' path leaves Enabled unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle53_3.Top = triangle53_2.Top
            triangle53_3.Left = triangle53_2.Left
        End If

    End Sub
End Class
