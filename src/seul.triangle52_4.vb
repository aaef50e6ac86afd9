' Handles the mouse release on the triangle52_4 picture control of the seul form. A right click
' swaps it for triangle52_5, and any other release tries to attach it to a triangle already placed
' in Panel1. Three attachment cases are tried in order: the piece snaps 30 px right of, 30 px left
' of, or 53 px below a disabled odd-numbered triangle, and each later case runs only when the
' earlier ones found no anchor. Shared fields carry values between calls: couleur1 or chiffre is
' set before couleur_triangle or chiffrage is called, and couleur or chiffred/chiffreg/chiffreb is
' read right after. A successful placement opens a new calculseul window filled with operand pairs
' and signs chosen by operation, starts Timer2 and increments the move counter; a colour mismatch
' or an occupied slot sends the piece back to triangle52_1's position.
Imports System.Media
Imports System.Runtime.InteropServices
Imports AxTransPicture
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Every lookup goes by building a control name and scanning Panel1.Controls for it. No
    ''' placement state survives from a previous release except what the form's own fields hold,
    ''' such as Enabled and the position of triangle52_4.
    ''' </summary>
    Private Sub triangle52_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_4.MouseUpEvent
        'triangle de resultat gauche droite
        If e.button = 2 Then
            triangle52_4.Visible = False
            triangle52_5.Visible = True
            ' BringToFront keeps triangle52_5 above the other triangles sharing Panel1, so it is
            ' not hidden behind them once shown.
            triangle52_5.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown, but the placement checks below run for every button
        ' other than 2, including the middle button.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' trgN records that case N found its anchor; trdN and trhN record that the same case found
        ' its second and third neighbour. All nine start at 0 so the If tests further down see
        ' only this release's results.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values of this piece's g, d and h sides, each paired with a neighbour's value in
        ' the result window. For example, operation 1 with chiffre2d = 3 shows 3 + 4.
        chiffre1g = 4
        chiffre1d = 2
        chiffre1h = 6


        'chiffre droite 1er etage 
        For a = 1 To 61
            ' Only odd suffixes 1, 3 and 5 are scanned as anchors, for names triangle1_1 up to
            ' triangle61_5. Each name costs a full pass over Panel1.Controls, and a name with no
            ' matching control simply matches nothing.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. The drop must also sit
                        ' higher than socle1's Top minus triangle1_1's Height; a lower drop skips
                        ' this case entirely.
                        If ctrl.Enabled = False And triangle52_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle7_3 gives couleur1 = "coul7_3d". couleur_triangle is called
                            ' for every disabled odd triangle passing the height test, even
                            ' far-away ones, before the position test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of ±10 px on both axes around the point 30 px right of
                            ' the anchor. With the anchor at Left 100, Top 200, a drop at Left
                            ' 137, Top 195 gives 7 and -5, so it matches and is moved to Left 130,
                            ' Top 200.
                            If triangle52_4.Top - ctrl.Top <= 10 And triangle52_4.Top - ctrl.Top >= -10 And triangle52_4.Left - (ctrl.Left + 30) <= 10 And triangle52_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour values 3 or 4 on the anchor's d side accept the
                                ' piece. Any other value sends it back before any result window is
                                ' built.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre gets the same key as couleur1 before chiffrage runs,
                                    ' and chiffred is copied right after into chiffre2d, the
                                    ' operand paired with chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle52_4.Top = ctrl.Top
                                    triangle52_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' Enabled = False test this handler applies to every other
                                    ' triangle.
                                    triangle52_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour puts the piece at triangle52_1's Top and Left
                                    ' and leaves the handler, so the counter update at the end is
                                    ' never reached.
                                    triangle52_4.Top = triangle52_1.Top
                                    triangle52_4.Left = triangle52_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the piece fixed, this looks for a second neighbour whose left edge is exactly 30 px
        ' to its right on the same row. Exact equality is used here because the piece's
        ' coordinates were just snapped.
        If trg1 = 1 Then
            'chiffre gauche 1 er etage 
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle52_4.Left + 30 = ctrl2.Left And triangle52_4.Top = ctrl2.Top Then
                                    ' Any colour from 1 to 4 on that neighbour's g side is
                                    ' accepted and gives chiffre3g. Any other value undoes the
                                    ' placement and exits, so no result window opens even though
                                    ' the anchor matched.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle52_4.Top = triangle52_1.Top
                                        triangle52_4.Left = triangle52_1.Left
                                        ' Enabled goes back to True because the piece was disabled
                                        ' when it snapped. Leaving it disabled would make later
                                        ' checks treat it as a placed piece.
                                        triangle52_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

        End If

        ' Third neighbour: a triangle whose Top is exactly 53 px above the piece at the same Left,
        ' read on its b side. Only colours 1 or 4 give chiffre4b and set trh1.
        If trg1 = 1 Then
            'chiffre basse 1 er etage 
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle52_4.Top - 53 = ctrl3.Top And triangle52_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle52_4.Top = triangle52_1.Top
                                        triangle52_4.Left = triangle52_1.Left
                                        triangle52_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If


        'chiffre milieu 2 eme etage
        For h = 1 To 61
            ' Even suffixes 2, 4 and 6 are checked for a disabled triangle sitting at exactly the
            ' piece's position. This runs after the neighbour lookups and before the result
            ' window.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test skips the piece itself, which is already disabled at
                            ' this point and would otherwise always match its own position.
                            If triangle52_4.Top = ctrl4.Top And triangle52_4.Left = ctrl4.Left And ctrl4.Name <> "triangle52_4" Then
                                triangle52_4.Enabled = True
                                triangle52_4.Top = triangle52_1.Top
                                triangle52_4.Left = triangle52_1.Left
                                ' Any match means the slot is taken, so the piece is re-enabled,
                                ' returned to triangle52_1's position and the handler ends,
                                ' discarding the flags set above.
                                triangle52_4.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ' Each successful drop creates and shows a new calculseul window. Timer2 and
            ' valide.Text = "1" are set before any operand field is filled.
            Dim resultat_seul As calculseul = New calculseul()
            resultat_seul.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            'addition soustraction multiplication 
            If operation = 1 Then
                ' operation chooses the sign and order. 1 adds with the anchor's value first, 2
                ' and 4 put the larger value first, and 3 orders the pair at random. Each branch
                ' writes chiffre1, chiffre2 and signe1.
                resultat_seul.chiffre1.Text = chiffre2d
                resultat_seul.chiffre2.Text = chiffre1g
                resultat_seul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value goes first: chiffre2d = 3 against chiffre1g = 4 shows 4 - 3.
                ' Equal values take the Else branch, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    resultat_seul.chiffre1.Text = chiffre2d
                    resultat_seul.chiffre2.Text = chiffre1g
                Else
                    resultat_seul.chiffre1.Text = chiffre1g
                    resultat_seul.chiffre2.Text = chiffre2d
                End If
                resultat_seul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns values from 0 up to but not including 1, so Int(2 * Rnd() + 1) is
                ' always 1 or 2. Randomize reseeds the generator before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    resultat_seul.chiffre1.Text = chiffre2d
                    resultat_seul.chiffre2.Text = chiffre1g
                Else
                    resultat_seul.chiffre1.Text = chiffre1g
                    resultat_seul.chiffre2.Text = chiffre2d
                End If
                resultat_seul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    resultat_seul.chiffre1.Text = chiffre2d
                    resultat_seul.chiffre2.Text = chiffre1g
                Else
                    resultat_seul.chiffre1.Text = chiffre1g
                    resultat_seul.chiffre2.Text = chiffre2d
                End If
                resultat_seul.signe1.Text = ":"
            End If


            ' The second line is filled only when the g neighbour was found, pairing chiffre3g
            ' with chiffre1d under the same sign rules as the first line.
            If trd1 = 1 Then
                If operation = 1 Then
                    resultat_seul.chiffre3.Text = chiffre3g
                    resultat_seul.chiffre4.Text = chiffre1d
                    resultat_seul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resultat_seul.chiffre3.Text = chiffre3g
                        resultat_seul.chiffre4.Text = chiffre1d
                    Else
                        resultat_seul.chiffre3.Text = chiffre1d
                        resultat_seul.chiffre4.Text = chiffre3g
                    End If
                    resultat_seul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat_seul.chiffre3.Text = chiffre3g
                        resultat_seul.chiffre4.Text = chiffre1d

                    Else
                        resultat_seul.chiffre3.Text = chiffre1d
                        resultat_seul.chiffre4.Text = chiffre3g
                    End If
                    resultat_seul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resultat_seul.chiffre3.Text = chiffre3g
                        resultat_seul.chiffre4.Text = chiffre1d

                    Else
                        resultat_seul.chiffre3.Text = chiffre1d
                        resultat_seul.chiffre4.Text = chiffre3g
                    End If
                    resultat_seul.signe2.Text = ":"
                End If

            End If


            ' The third line pairs the b neighbour's chiffre4b with chiffre1h and is filled only
            ' when trh1 is 1.
            If trh1 = 1 Then
                If operation = 1 Then
                    resultat_seul.chiffre5.Text = chiffre4b
                    resultat_seul.chiffre6.Text = chiffre1h
                    resultat_seul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        resultat_seul.chiffre5.Text = chiffre4b
                        resultat_seul.chiffre6.Text = chiffre1h
                    Else
                        resultat_seul.chiffre5.Text = chiffre1h
                        resultat_seul.chiffre6.Text = chiffre4b
                    End If
                    resultat_seul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat_seul.chiffre5.Text = chiffre4b
                        resultat_seul.chiffre6.Text = chiffre1h
                    Else
                        resultat_seul.chiffre5.Text = chiffre1h
                        resultat_seul.chiffre6.Text = chiffre4b
                    End If
                    resultat_seul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        resultat_seul.chiffre5.Text = chiffre4b
                        resultat_seul.chiffre6.Text = chiffre1h
                    Else
                        resultat_seul.chiffre5.Text = chiffre1h
                        resultat_seul.chiffre6.Text = chiffre4b
                    End If
                    resultat_seul.signe3.Text = ":"
                End If
            End If


            ' A missing neighbour leaves its operands as "/" and disables that line's result
            ' field.
            If trd1 = 0 Then
                resultat_seul.chiffre3.Text = "/"
                resultat_seul.chiffre4.Text = "/"
                resultat_seul.resultat2.Text = "/"
                resultat_seul.resultat2.Enabled = False
            End If


            If trh1 = 0 Then
                resultat_seul.chiffre5.Text = "/"
                resultat_seul.chiffre6.Text = "/"
                resultat_seul.resultat3.Text = "/"
                resultat_seul.resultat3.Enabled = False
            End If


            ' total is disabled only when both extra lines are missing; it stays enabled when at
            ' least one of them has operands.
            If trd1 = 0 And trh1 = 0 Then
                resultat_seul.total.Text = "/"
                resultat_seul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand gets nombrechiffre followed by " x".
            ' Labels m3 to m6 are set only for the lines that have operands.
            If chiffremultiple = 1 Then
                resultat_seul.m1.Text = nombrechiffre & " x"
                resultat_seul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resultat_seul.m3.Text = nombrechiffre & " x"
                    resultat_seul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resultat_seul.m5.Text = nombrechiffre & " x"
                    resultat_seul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Second case, tried only when no right-hand anchor was found. The piece is matched to a
        ' point 30 px left of a disabled odd triangle and read from that triangle's g side,
        ' accepting colours 1 to 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle52_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 px window, mirrored: with the anchor at Left 100, a
                                ' drop at Left 65 gives 65 - 70 = -5, so the piece snaps to Left
                                ' 70.
                                If triangle52_4.Top - ctrl.Top <= 10 And triangle52_4.Top - ctrl.Top >= -10 And triangle52_4.Left - (ctrl.Left - 30) <= 10 And triangle52_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle52_4.Top = ctrl.Top
                                        triangle52_4.Left = ctrl.Left - 30
                                        triangle52_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this case, and this handler
                                        ' never resets it.
                                        gauche = 1
                                    Else
                                        triangle52_4.Top = triangle52_1.Top
                                        triangle52_4.Left = triangle52_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Neighbours here mirror the first case. A d side exactly 30 px to the left needs
            ' colour 3 or 4 and gives chiffre3d, and a b side exactly 53 px above needs colour 1
            ' or 4 and gives chiffre4b.
            If trg2 = 1 Then
                'chiffre droite 1er etage 
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle52_4.Left - 30 = ctrl2.Left And triangle52_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle52_4.Top = triangle52_1.Top
                                            triangle52_4.Left = triangle52_1.Left
                                            triangle52_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If

            If trg2 = 1 Then
                'chiffre basse 1 er etage 
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle52_4.Top - 53 = ctrl3.Top And triangle52_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle52_4.Top = triangle52_1.Top
                                            triangle52_4.Left = triangle52_1.Left
                                            triangle52_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If

            ' Same occupied-slot check as in the first case. A taken position cancels the drop
            ' before any result window opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_4.Top = ctrl4.Top And triangle52_4.Left = ctrl4.Left And ctrl4.Name <> "triangle52_4" Then
                                    triangle52_4.Enabled = True
                                    triangle52_4.Top = triangle52_1.Top
                                    triangle52_4.Left = triangle52_1.Left
                                    triangle52_4.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Operands for this case pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim resultat_seul As calculseul = New calculseul()
                resultat_seul.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                'addition soustraction multiplication 
                If operation = 1 Then
                    resultat_seul.chiffre1.Text = chiffre2g
                    resultat_seul.chiffre2.Text = chiffre1d
                    resultat_seul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2g = 5 and chiffre1d = 2, subtraction shows 5 - 2 and division
                    ' shows 5 : 2. With chiffre2g = 2 the order flips to 5 first as well only if
                    ' chiffre1d is the larger value.
                    If chiffre2g > chiffre1d Then
                        resultat_seul.chiffre1.Text = chiffre2g
                        resultat_seul.chiffre2.Text = chiffre1d
                    Else
                        resultat_seul.chiffre1.Text = chiffre1d
                        resultat_seul.chiffre2.Text = chiffre2g
                    End If
                    resultat_seul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat_seul.chiffre1.Text = chiffre2g
                        resultat_seul.chiffre2.Text = chiffre1d
                    Else
                        resultat_seul.chiffre1.Text = chiffre1d
                        resultat_seul.chiffre2.Text = chiffre2g
                    End If
                    resultat_seul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultat_seul.chiffre1.Text = chiffre2g
                        resultat_seul.chiffre2.Text = chiffre1d
                    Else
                        resultat_seul.chiffre1.Text = chiffre1d
                        resultat_seul.chiffre2.Text = chiffre2g
                    End If
                    resultat_seul.signe1.Text = ":"
                End If


                If trd2 = 1 Then
                    If operation = 1 Then
                        resultat_seul.chiffre3.Text = chiffre3d
                        resultat_seul.chiffre4.Text = chiffre1g
                        resultat_seul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat_seul.chiffre3.Text = chiffre3d
                            resultat_seul.chiffre4.Text = chiffre1g
                        Else
                            resultat_seul.chiffre3.Text = chiffre1g
                            resultat_seul.chiffre4.Text = chiffre3d
                        End If
                        resultat_seul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat_seul.chiffre3.Text = chiffre3d
                            resultat_seul.chiffre4.Text = chiffre1g

                        Else
                            resultat_seul.chiffre3.Text = chiffre1g
                            resultat_seul.chiffre4.Text = chiffre3d
                        End If
                        resultat_seul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat_seul.chiffre3.Text = chiffre3d
                            resultat_seul.chiffre4.Text = chiffre1g

                        Else
                            resultat_seul.chiffre3.Text = chiffre1g
                            resultat_seul.chiffre4.Text = chiffre3d
                        End If
                        resultat_seul.signe2.Text = ":"
                    End If

                End If


                If trh2 = 1 Then
                    If operation = 1 Then
                        resultat_seul.chiffre5.Text = chiffre4b
                        resultat_seul.chiffre6.Text = chiffre1h
                        resultat_seul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            resultat_seul.chiffre5.Text = chiffre4b
                            resultat_seul.chiffre6.Text = chiffre1h
                        Else
                            resultat_seul.chiffre5.Text = chiffre1h
                            resultat_seul.chiffre6.Text = chiffre4b
                        End If
                        resultat_seul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat_seul.chiffre5.Text = chiffre4b
                            resultat_seul.chiffre6.Text = chiffre1h
                        Else
                            resultat_seul.chiffre5.Text = chiffre1h
                            resultat_seul.chiffre6.Text = chiffre4b
                        End If
                        resultat_seul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            resultat_seul.chiffre5.Text = chiffre4b
                            resultat_seul.chiffre6.Text = chiffre1h
                        Else
                            resultat_seul.chiffre5.Text = chiffre1h
                            resultat_seul.chiffre6.Text = chiffre4b
                        End If
                        resultat_seul.signe3.Text = ":"
                    End If
                End If


                If trd2 = 0 Then
                    resultat_seul.chiffre3.Text = "/"
                    resultat_seul.chiffre4.Text = "/"
                    resultat_seul.resultat2.Text = "/"
                    resultat_seul.resultat2.Enabled = False
                End If


                If trh2 = 0 Then
                    resultat_seul.chiffre5.Text = "/"
                    resultat_seul.chiffre6.Text = "/"
                    resultat_seul.resultat3.Text = "/"
                    resultat_seul.resultat3.Enabled = False
                End If


                ' As in the first case, total is switched off only when neither extra neighbour
                ' was found.
                If trd2 = 0 And trh2 = 0 Then
                    resultat_seul.total.Text = "/"
                    resultat_seul.total.Enabled = False
                End If


                If chiffremultiple = 1 Then
                    resultat_seul.m1.Text = nombrechiffre & " x"
                    resultat_seul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resultat_seul.m3.Text = nombrechiffre & " x"
                        resultat_seul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        resultat_seul.m5.Text = nombrechiffre & " x"
                        resultat_seul.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If

        ' Third case, tried only when both side cases failed. The piece must lie about 53 px below
        ' a disabled odd triangle at the same Left, read from that triangle's b side with colours
        ' 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle52_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Window of ±10 px around the anchor's Top + 53: an anchor at Top
                                ' 200 accepts drops from Top 243 to 263, and the piece is then set
                                ' to Top 253.
                                If triangle52_4.Top - ctrl.Top - 53 <= 10 And triangle52_4.Top - ctrl.Top - 53 >= -10 And triangle52_4.Left - ctrl.Left <= 10 And triangle52_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle52_4.Top = ctrl.Top + 53
                                        triangle52_4.Left = ctrl.Left
                                        triangle52_4.Enabled = False
                                        ' trg3 alone gates this case's neighbour lookups and its
                                        ' result window.
                                        trg3 = 1
                                    Else
                                        triangle52_4.Top = triangle52_1.Top
                                        triangle52_4.Left = triangle52_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' Both side neighbours are looked up here. A d side exactly 30 px left gives chiffre3d
            ' under trd3, and a g side exactly 30 px right gives chiffre4g under trh3.
            If trg3 = 1 Then
                'chiffre droite 1er etage 
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle52_4.Left - 30 = ctrl2.Left And triangle52_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle52_4.Top = triangle52_1.Top
                                            triangle52_4.Left = triangle52_1.Left
                                            triangle52_4.Enabled = True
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
                'chiffre gauche 1 er etage 
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle52_4.Left + 30 = ctrl3.Left And triangle52_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle52_4.Top = triangle52_1.Top
                                            triangle52_4.Left = triangle52_1.Left
                                            triangle52_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If


            ' Occupied-slot check again, cancelling the drop before the third case's result window
            ' is built.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_4.Top = ctrl4.Top And triangle52_4.Left = ctrl4.Left And ctrl4.Name <> "triangle52_4" Then
                                    triangle52_4.Enabled = True
                                    triangle52_4.Top = triangle52_1.Top
                                    triangle52_4.Left = triangle52_1.Left
                                    triangle52_4.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Operands here pair chiffre2b with chiffre1h on the first line and chiffre3d with
            ' chiffre1g on the second.
            If trg3 = 1 Then
                Dim resultat_seul As calculseul = New calculseul()
                resultat_seul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                'addition soustraction multiplication 
                If operation = 1 Then
                    resultat_seul.chiffre1.Text = chiffre2b
                    resultat_seul.chiffre2.Text = chiffre1h
                    resultat_seul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        resultat_seul.chiffre1.Text = chiffre2b
                        resultat_seul.chiffre2.Text = chiffre1h
                    Else
                        resultat_seul.chiffre1.Text = chiffre1h
                        resultat_seul.chiffre2.Text = chiffre2b
                    End If
                    resultat_seul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat_seul.chiffre1.Text = chiffre2b
                        resultat_seul.chiffre2.Text = chiffre1h
                    Else
                        resultat_seul.chiffre1.Text = chiffre1h
                        resultat_seul.chiffre2.Text = chiffre2b
                    End If
                    resultat_seul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        resultat_seul.chiffre1.Text = chiffre2b
                        resultat_seul.chiffre2.Text = chiffre1h
                    Else
                        resultat_seul.chiffre1.Text = chiffre1h
                        resultat_seul.chiffre2.Text = chiffre2b
                    End If
                    resultat_seul.signe1.Text = ":"
                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        resultat_seul.chiffre3.Text = chiffre3d
                        resultat_seul.chiffre4.Text = chiffre1g
                        resultat_seul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat_seul.chiffre3.Text = chiffre3d
                            resultat_seul.chiffre4.Text = chiffre1g
                        Else
                            resultat_seul.chiffre3.Text = chiffre1g
                            resultat_seul.chiffre4.Text = chiffre3d
                        End If
                        resultat_seul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat_seul.chiffre3.Text = chiffre3d
                            resultat_seul.chiffre4.Text = chiffre1g

                        Else
                            resultat_seul.chiffre3.Text = chiffre1g
                            resultat_seul.chiffre4.Text = chiffre3d
                        End If
                        resultat_seul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat_seul.chiffre3.Text = chiffre3d
                            resultat_seul.chiffre4.Text = chiffre1g

                        Else
                            resultat_seul.chiffre3.Text = chiffre1g
                            resultat_seul.chiffre4.Text = chiffre3d
                        End If
                        resultat_seul.signe2.Text = ":"
                    End If

                End If


                ' The third line pairs the g neighbour's chiffre4g with chiffre1d, whereas the
                ' other two cases put a b value with chiffre1h there.
                If trh3 = 1 Then
                    If operation = 1 Then
                        resultat_seul.chiffre5.Text = chiffre4g
                        resultat_seul.chiffre6.Text = chiffre1d
                        resultat_seul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            resultat_seul.chiffre5.Text = chiffre4g
                            resultat_seul.chiffre6.Text = chiffre1d
                        Else
                            resultat_seul.chiffre5.Text = chiffre1d
                            resultat_seul.chiffre6.Text = chiffre4g
                        End If
                        resultat_seul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat_seul.chiffre5.Text = chiffre4g
                            resultat_seul.chiffre6.Text = chiffre1d
                        Else
                            resultat_seul.chiffre5.Text = chiffre1d
                            resultat_seul.chiffre6.Text = chiffre4g
                        End If
                        resultat_seul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            resultat_seul.chiffre5.Text = chiffre4g
                            resultat_seul.chiffre6.Text = chiffre1d
                        Else
                            resultat_seul.chiffre5.Text = chiffre1d
                            resultat_seul.chiffre6.Text = chiffre4g
                        End If
                        resultat_seul.signe3.Text = ":"
                    End If

                End If


                If trd3 = 0 Then
                    resultat_seul.chiffre3.Text = "/"
                    resultat_seul.chiffre4.Text = "/"
                    resultat_seul.resultat2.Text = "/"
                    resultat_seul.resultat2.Enabled = False
                End If


                If trh3 = 0 Then
                    resultat_seul.chiffre5.Text = "/"
                    resultat_seul.chiffre6.Text = "/"
                    resultat_seul.resultat3.Text = "/"
                    resultat_seul.resultat3.Enabled = False
                End If


                If trd3 = 0 And trh3 = 0 Then
                    resultat_seul.total.Text = "/"
                    resultat_seul.total.Enabled = False
                End If


                If chiffremultiple = 1 Then
                    resultat_seul.m1.Text = nombrechiffre & " x"
                    resultat_seul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resultat_seul.m3.Text = nombrechiffre & " x"
                        resultat_seul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        resultat_seul.m5.Text = nombrechiffre & " x"
                        resultat_seul.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If

        End If


        ' No anchor in any case: the piece returns to triangle52_1's position without its Enabled
        ' state being changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle52_4.Top = triangle52_1.Top
            triangle52_4.Left = triangle52_1.Left
        End If

        'gestion du compteur des deplacement
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Only drops that found an anchor and passed every check reach this point with a flag
            ' set. Each one adds 1 to compteurtriangle, and compteur shows the new total.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
