' Handles the release of the draggable piece triangle27_1 on Panel1. It tries to snap the piece
' against pieces already placed there and, when that works, opens a calculseul form with up to
' three arithmetic exercises, one for each matched edge. Three anchor cases are tried in turn: a
' placed piece on the left, then one on the right, then one below. Each later case runs only if
' the earlier ones failed, which the shared flags trg1, trg2 and trg3 record. After anchoring,
' exact-offset searches look for more neighbours with compatible edge colours, and an overlap
' check sends the piece back if it lands on another piece. Colour and number lookups go through
' the shared fields couleur1/couleur and chiffre with couleur_triangle and chiffrage, so each
' field must be set just before its call.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' A right-button release (button 2) hides this piece, shows triangle27_2 on top and leaves at
    ''' once, so none of the placement logic below runs for it; any other button goes through the
    ''' whole placement.
    ''' </summary>
    Private Sub triangle27_1_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_1.MouseUpEvent
        If e.button = 2 Then
            triangle27_1.Visible = False
            triangle27_2.Visible = True
            triangle27_2.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown; a release of any other button except the
        ' right still runs the placement but leaves that flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine shared flags record, for each of the three anchor cases, whether the anchor
        ' (trg), a side partner (trd) and a partner below (trh) were found; they are cleared on
        ' every release because all later decisions read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        'triangle de droite 
        chiffre1g = 5
        ' chiffre1g, chiffre1d and chiffre1b are the fixed numbers of this piece (5, 4 and 7);
        ' every exercise row pairs one of them with the number read from a touching neighbour's
        ' edge.
        chiffre1d = 4
        chiffre1b = 7

        '//// triangle gauche
        For a = 1 To 61
            ' Candidate neighbours are only names with an even second part (_2, _4, _6), for first
            ' parts 1 to 61, which makes 183 names; each name is looked up by scanning all of
            ' Panel1's controls.
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control counts as a placed piece, because this handler
                        ' disables triangle27_1 when it snaps; the Top test also needs the
                        ' candidate to sit more than one triangle1_1 height above socle1, e.g.
                        ' socle1.Top 400 and height 50 allow only Top values under 350.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle" and keeps
                            ' the rest, so "triangle12_4" gives "coul12_4d"; the trailing letter
                            ' chooses which of the candidate's edges is looked up, and d is the
                            ' one used for a neighbour on the left.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle works from couleur1 and the code then reads
                            ' couleur, so couleur1 must be assigned right before each call; the
                            ' same holds for chiffre before chiffrage.
                            couleur_triangle()

                            ' The drop counts as next to a left neighbour when triangle27_1.Top is
                            ' within 10 pixels of the candidate's Top and its Left is within 10 of
                            ' candidate.Left + 30; e.g. a candidate at Left 100, Top 200 accepts
                            ' Left 120 to 140 and Top 190 to 210.
                            If triangle27_1.Top - ctrl.Top <= 10 And triangle27_1.Top - ctrl.Top >= -10 And triangle27_1.Left - (ctrl.Left + 30) <= 10 And triangle27_1.Left - (ctrl.Left + 30) >= -10 Then


                                ' Only colour codes 2 and 4 are accepted on this edge; any other
                                ' code rejects the whole drop through Exit Sub, even if a later
                                ' candidate in the loop could have matched.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from chiffre, and its value is then taken
                                    ' from chiffred and kept in chiffre2d before the next lookup
                                    ' changes the shared fields.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets the exact offset (candidate.Left + 30, same
                                    ' Top) that the later exact-equality searches need; disabling
                                    ' marks the piece as placed for future drops, and trg1 = 1
                                    ' keeps the right and below cases from running.
                                    triangle27_1.Top = ctrl.Top
                                    triangle27_1.Left = ctrl.Left + 30
                                    triangle27_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected drop puts the piece back on triangle27_2's
                                    ' position and ends the handler, so no form opens and the
                                    ' counter is not raised.
                                    triangle27_1.Top = triangle27_2.Top
                                    triangle27_1.Left = triangle27_2.Left
                                    Exit Sub
                                End If

                            End If

                        End If
                    End If
                Next
            Next
        Next

        ''on met les 2 triangles l'un à coté de l'autre
        If trg1 = 1 Then

            ' Second search: with the piece snapped, look for a placed piece exactly 30 pixels to
            ' the right at the same Top; no tolerance is needed because the snap made the
            ' coordinates exact.
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' A right-side partner is checked through its g edge, and the
                                ' accepted codes are 3 or 4.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality: with triangle27_1 at Left 130 and Top 200, only
                                ' a candidate at Left 160 and Top 200 matches.
                                If triangle27_1.Left + 30 = ctrl2.Left And triangle27_1.Top = ctrl2.Top Then


                                    ' A colour mismatch with a partner rejects the whole drop and
                                    ' not just this pair; the piece goes back to triangle27_2's
                                    ' position and is enabled again so it can be dragged once
                                    ' more.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g keeps the partner's number for the second
                                        ' exercise row, and trd1 = 1 tells the form code to fill
                                        ' that row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle27_1.Top = triangle27_2.Top
                                        triangle27_1.Left = triangle27_2.Left
                                        triangle27_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        'troisième chiffre'//////////////
        If trg1 = 1 Then
            ' Third search: a placed piece exactly 53 pixels lower with the same Left, checked
            ' through its h edge and accepted with codes 1 or 4, provides chiffre4h for the third
            ' row.
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' E.g. with triangle27_1 at Top 200 and Left 130, only a candidate
                                ' at Top 253 and Left 130 matches.
                                If triangle27_1.Top + 53 = ctrl3.Top And triangle27_1.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle27_1.Top = triangle27_2.Top
                                        triangle27_1.Left = triangle27_2.Left
                                        triangle27_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' on remet les chiffres en place'////////////////////////
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' triangle27_1 is excluded by name because it has suffix _1 and, once
                            ' snapped, is itself disabled at this exact position, so it would
                            ' otherwise always match itself.
                            If triangle27_1.Top = ctrl4.Top And triangle27_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle27_1" Then
                                triangle27_1.Enabled = True
                                triangle27_1.Top = triangle27_2.Top
                                triangle27_1.Left = triangle27_2.Left
                                triangle27_1.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' Case 1 ends with one new calculseul form per successful drop; row 1 always pairs the
        ' left neighbour's chiffre2d with chiffre1g.
        If trg1 = 1 Then

            Dim calcul1 As calculseul
            calcul1 = New calculseul
            calcul1.Show()

            ' operation chooses the operator: 1 for +, 2 for -, 3 for x, 4 for :; for any other
            ' value this code fills none of row 1's fields.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the result is not negative, e.g.
                ' chiffre2d 3 and chiffre1g 5 show 5 - 3; equal values take the Else branch, which
                ' gives the same display.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random: Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2, each about half the time; Randomize reseeds from the
                ' system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, e.g. 4 and 8 show 8 : 4.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            'calcul2
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If

            'resultat2'//////////
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If
            ' A row without a partner shows "/" in its numbers and result, and its result field is
            ' disabled.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' The total field is disabled only when both extra rows are missing, which means the
            ' form holds a single exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            'chiffre multiple///////////////'
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ''''**** triangle gauche
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' E.g. a candidate at Left 200, Top 150 accepts Left 160 to 180
                                ' and Top 140 to 160, then snaps the piece to Left 170, Top 150.
                                If triangle27_1.Top - ctrl.Top <= 10 And triangle27_1.Top - ctrl.Top >= -10 And triangle27_1.Left - (ctrl.Left - 30) <= 10 And triangle27_1.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' gauche = 1 is a shared flag set when this case anchors;
                                        ' nothing in this handler reads it.
                                        chiffre2g = chiffreg
                                        triangle27_1.Top = ctrl.Top
                                        triangle27_1.Left = ctrl.Left - 30
                                        triangle27_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle27_1.Top = triangle27_2.Top
                                        triangle27_1.Left = triangle27_2.Left
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Partner search on the left side: a placed piece exactly 30 pixels to the left,
            ' checked through its d edge with codes 2 or 4, fills chiffre3d.
            If trg2 = 1 Then
                ''calcul2
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle27_1.Left - 30 = ctrl2.Left And triangle27_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle27_1.Top = triangle27_2.Top
                                            triangle27_1.Left = triangle27_2.Left
                                            triangle27_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Partner search below, as in case 1: exactly 53 pixels lower with the same Left, h
            ' edge with codes 1 or 4, filling chiffre4h and trh2.
            If trg2 = 1 Then
                'calcul3'
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle27_1.Top + 53 = ctrl3.Top And triangle27_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle27_1.Top = triangle27_2.Top
                                            triangle27_1.Left = triangle27_2.Left
                                            triangle27_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' on remet les chiffres en place'////////////////////////
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle27_1.Top = ctrl4.Top And triangle27_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle27_1" Then
                                    triangle27_1.Enabled = True
                                    triangle27_1.Top = triangle27_2.Top
                                    triangle27_1.Left = triangle27_2.Left
                                    triangle27_1.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Case 2 form: row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4h with chiffre1b; operators and ordering follow
            ' the same rules as case 1.
            If trg2 = 1 Then
                Dim calcul2 As calculseul
                calcul2 = New calculseul
                calcul2.Show()

                If operation = 1 Then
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
                    mul = Int((2 * Rnd()) + 1)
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

                'calcul2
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
                        mul = Int((2 * Rnd()) + 1)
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

                'resultat3'//////////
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Missing rows are blanked with "/" and disabled in the same way as in case 1.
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

                'chiffre multiple///////////////'
                If chiffremultiple = 1 Then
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

        ''***** triangle du bas
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                If triangle27_1.Top - ctrl.Top + 53 <= 10 And triangle27_1.Top - ctrl.Top + 53 >= -10 And triangle27_1.Left - ctrl.Left <= 10 And triangle27_1.Left - ctrl.Left >= -10 Then

                                    ' The candidate's h edge must have code 1 or 4; then the piece
                                    ' snaps to exactly 53 pixels above the candidate with the same
                                    ' Left.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle27_1.Top = ctrl.Top - 53
                                        triangle27_1.Left = ctrl.Left
                                        triangle27_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle27_1.Top = triangle27_2.Top
                                        triangle27_1.Left = triangle27_2.Left
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Side partner on the left: exactly 30 pixels to the left at the same Top, d edge with
            ' codes 2 or 4, filling chiffre3d and trd3.
            If trg3 = 1 Then
                ''calcul2
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle27_1.Left - 30 = ctrl2.Left And triangle27_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle27_1.Top = triangle27_2.Top
                                            triangle27_1.Left = triangle27_2.Left
                                            triangle27_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Side partner on the right: exactly 30 pixels to the right, g edge with codes 3 or 4;
            ' a match here sets trd3 as well.
            If trg3 = 1 Then
                'calcul3'
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle27_1.Left + 30 = ctrl3.Left And triangle27_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle27_1.Top = triangle27_2.Top
                                            triangle27_1.Left = triangle27_2.Left
                                            triangle27_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' on remet les chiffres en place'////////////////////////
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle27_1.Top = ctrl4.Top And triangle27_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle27_1" Then
                                    triangle27_1.Enabled = True
                                    triangle27_1.Top = triangle27_2.Top
                                    triangle27_1.Left = triangle27_2.Left
                                    triangle27_1.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ''''**** calcul 3 '''''
            If trg3 = 1 Then
                Dim calcul3 As calculseul
                calcul3 = New calculseul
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
                    mul = Int((2 * Rnd()) + 1)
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

                'calcul2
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
                        mul = Int((2 * Rnd()) + 1)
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

                'resultat3'//////////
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Rows whose flags are 0 are blanked and disabled as in the other cases.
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

                'chiffre multiple///////////////'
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

        ' A drop that anchored in any case raises compteurtriangle by one and shows it in
        ' compteur; drops rejected through Exit Sub have already left the handler and are never
        ' counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then '' on compte
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' With no anchor in any case the piece goes back to triangle27_2's position; no form opens
        ' and the counter stays the same.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle27_1.Top = triangle27_2.Top
            triangle27_1.Left = triangle27_2.Left
        End If


    End Sub

End Class
