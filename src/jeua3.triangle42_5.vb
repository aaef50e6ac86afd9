' Handles the release of the draggable piece triangle42_5 on Panel1. A right release swaps it for
' triangle42_6. Any other release tries to snap it beside an already placed piece and, on success,
' opens a calculseul form filled with the sums to solve. Three tries run in turn: right of a
' placed piece, then left of one, then above one, and each later try runs only if the earlier ones
' matched nothing. couleur1 is set before couleur_triangle and couleur is read right after;
' chiffre is set before chiffrage and chiffred, chiffreg or chiffreh is read right after.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' A release ends in one of four ways: the right-button swap, an early exit that puts the piece
    ''' back at triangle42_2's position, a snap that opens a form and raises compteurtriangle, or no
    ''' match at all, which also puts it back. For tries 1, 2 and 3, the flags trg, trd and trh
    ''' record whether the snap, a second neighbour and a third neighbour were found, and they steer
    ''' every later block. Button values follow the ActiveX convention of 1 for left and 2 for
    ''' right.
    ''' </summary>
    Private Sub triangle42_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_5.MouseUpEvent
        ' Button 2 swaps in triangle42_6 and brings it to the front. The placement checks below do
        ' not run for triangle42_5 after a right release.
        If e.button = 2 Then
            triangle42_5.Visible = False
            triangle42_6.Visible = True
            triangle42_6.BringToFront()
            Exit Sub
        End If


        If e.button = 1 Then

            ' Only a left release clears _mouseDown. A button value other than 1 or 2 still runs
            ' every check below and leaves _mouseDown as it was.
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release, so a match found on an earlier release
        ' cannot open a form, fill a row or raise the counter this time.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers used by this handler. Each form row pairs one of them with a value read
        ' from a neighbour: chiffre1g is always paired with a 'd' value, chiffre1d with a 'g'
        ' value and chiffre1b with an 'h' value.
        chiffre1g = 7
        chiffre1d = 7
        chiffre1b = 3

        'calcul multiplication triangle "bas" gauche
        For a = 1 To 61
            ' Each pass builds one name from triangle1_2 to triangle61_6 with an even suffix (2, 4
            ' or 6) and walks all of Panel1.Controls to find it, so 183 names are each compared
            ' with every control. A name with no control simply matches nothing, and triangle42_5
            ' itself, with its odd suffix, is never a candidate here.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls are compared, and a successful snap below
                        ' disables triangle42_5, so Enabled = False marks a piece as already
                        ' placed. The second test keeps only controls higher than one triangle1_1
                        ' height above socle1: with socle1.Top 500 and a height of 53, Top 446
                        ' qualifies and 447 does not.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle17_4" gives "coul17_4d". A length of 12 is more than the
                            ' longest suffix, such as "61_6", needs.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 must already hold
                            ' the candidate's 'd' key when it runs.
                            couleur_triangle()
                            ' A loose match: the drop must be within 10 of the candidate's Top and
                            ' within 10 of a spot 30 to its right. Take a candidate at Left 200,
                            ' Top 100 and a drop at Left 236, Top 95. Then 236 - 230 = 6 and 95 -
                            ' 100 = -5, both in range, so this branch runs.
                            If triangle42_5.Top - ctrl.Top <= 10 And triangle42_5.Top - ctrl.Top >= -10 And triangle42_5.Left - (ctrl.Left + 30) <= 10 And triangle42_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colours 2 and 4 are accepted on a 'd' key; any other value
                                ' ends the handler through the Else branch.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the key placed in chiffre, and its
                                    ' result is taken from chiffred on the next line, so these
                                    ' three lines must stay in this order.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact spot matters because the neighbour
                                    ' scans below compare Left and Top with plain equality; a drop
                                    ' left a few units off would never match them. The scan keeps
                                    ' going after a match, so a later in-range candidate can still
                                    ' move the piece.
                                    triangle42_5.Top = ctrl.Top
                                    triangle42_5.Left = ctrl.Left + 30
                                    triangle42_5.Enabled = False
                                    ' trg1 gates the two neighbour scans and the form of this try.
                                    ' Tries 2 and 3 run only while trg1 is 0, so setting it also
                                    ' shuts them out.
                                    trg1 = 1

                                Else
                                    ' A candidate in range with the wrong colour rejects the drop
                                    ' at once. The scan stops at the first such candidate even if
                                    ' a later one would fit; the piece returns to triangle42_2's
                                    ' position, and neither a form nor the counter follows.
                                    triangle42_5.Top = triangle42_2.Top
                                    triangle42_5.Left = triangle42_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'calcul multiplication triangle "moyen" gauche
        If trg1 = 1 Then
            ' Second scan of try 1: a placed piece exactly 30 to the right at the same Top.
            ' Equality is enough here because the piece has just been snapped onto the grid.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the candidate's 'g' key is read, whereas the first scan
                                ' read the 'd' key.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' After a snap to Left 230, Top 100, only a control at Left 260
                                ' and Top 100 passes.
                                If triangle42_5.Left + 30 = ctrl2.Left And triangle42_5.Top = ctrl2.Top Then
                                    ' Colours 1 and 4 are accepted for a 'g' key, as 2 and 4 are
                                    ' for a 'd' key.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g later fills row 2 of the form, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap disabled the piece, so this reset also
                                        ' re-enables it. Without that, the piece would stay
                                        ' disabled at triangle42_2's position and the scans would
                                        ' treat it as placed.
                                        triangle42_5.Top = triangle42_2.Top
                                        triangle42_5.Left = triangle42_2.Left
                                        triangle42_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        'calcul multiplication triangle "haut" gauche
        If trg1 = 1 Then
            ' Third scan of try 1: a placed piece exactly 53 below at the same Left. For a piece
            ' snapped at Top 100, that neighbour sits at Top 153.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The candidate's 'h' key is read for this neighbour.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle42_5.Top + 53 = ctrl3.Top And triangle42_5.Left = ctrl3.Left Then
                                    ' Any colour from 1 to 4 is accepted, so only a value outside
                                    ' that set rejects the drop here.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h later fills row 3, paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle42_5.Top = triangle42_2.Top
                                        triangle42_5.Left = triangle42_2.Left
                                        triangle42_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'verifie si le calcul est terminé
        For h = 1 To 61
            ' Odd suffixes 1, 3 and 5 are checked here. That set includes triangle42_5 itself,
            ' which is why its own name is excluded below. This check runs whether or not try 1
            ' matched.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Landing on exactly the same spot as another placed odd-suffix piece
                            ' counts as an overlap. The piece goes back to triangle42_2's position
                            ' and the handler ends before any form opens or the counter moves.
                            If triangle42_5.Top = ctrl4.Top And triangle42_5.Left = ctrl4.Left And ctrl4.Name <> "triangle42_5" Then
                                triangle42_5.Enabled = True
                                triangle42_5.Top = triangle42_2.Top
                                triangle42_5.Left = triangle42_2.Left
                                triangle42_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'affichage du calcul multiplication gauche
        If trg1 = 1 Then

            ' A new calculseul is created for each accepted placement. Show does not wait for the
            ' form to close, so every field below is written to a form that is already visible.
            Dim formalcul As New calculseul()

            formalcul.Show()
            ' Row 1 pairs the snapped neighbour's 'd' value with chiffre1g. Per the operation
            ' codes, the branch picks the sign and the order of the two operands.
            If operation = 1 Then         'httpe://les operations : 1 addition - 2 soustraction - 3 multiplication - 4 division
                formalcul.chiffre1.Text = chiffre2d
                formalcul.chiffre2.Text = chiffre1g
                formalcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction, the value that compares greater with > goes into chiffre1 and
                ' the other into chiffre2, so the first operand is never the smaller one. On a tie
                ' the Else branch gives the same pair.
                If chiffre2d > chiffre1g Then
                    formalcul.chiffre1.Text = chiffre2d
                    formalcul.chiffre2.Text = chiffre1g
                Else
                    formalcul.chiffre1.Text = chiffre1g
                    formalcul.chiffre2.Text = chiffre2d
                End If

                formalcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd is in [0, 1), so 2 * Rnd() + 1 is
                ' in [1, 3) and Int yields 1 or 2; the order of the two factors is thus picked at
                ' random.
                Randomize()
                mul = Int((2 - 1 + 1) * Rnd() + 1)

                If mul = 1 Then
                    formalcul.chiffre1.Text = chiffre2d
                    formalcul.chiffre2.Text = chiffre1g
                Else
                    formalcul.chiffre1.Text = chiffre1g
                    formalcul.chiffre2.Text = chiffre2d
                End If

                formalcul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division also puts the value that compares greater first, so the smaller one is
                ' the divisor.
                If chiffre2d > chiffre1g Then
                    formalcul.chiffre1.Text = chiffre2d
                    formalcul.chiffre2.Text = chiffre1g
                Else
                    formalcul.chiffre1.Text = chiffre1g
                    formalcul.chiffre2.Text = chiffre2d
                End If

                formalcul.signe1.Text = ":"

            End If


            ' Row 2 is filled only when the neighbour to the right was found; otherwise it gets
            ' the "/" placeholders further down.
            If trd1 = 1 Then
                ' The same four-way choice as row 1, now with chiffre3g set against chiffre1d.
                If operation = 1 Then         'httpe://les operations : 1 addition - 2 soustraction - 3 multiplication - 4 division
                    formalcul.chiffre3.Text = chiffre3g
                    formalcul.chiffre4.Text = chiffre1d
                    formalcul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        formalcul.chiffre3.Text = chiffre3g
                        formalcul.chiffre4.Text = chiffre1d
                    Else
                        formalcul.chiffre3.Text = chiffre1d
                        formalcul.chiffre4.Text = chiffre3g
                    End If

                    formalcul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        formalcul.chiffre3.Text = chiffre3g
                        formalcul.chiffre4.Text = chiffre1d
                    Else
                        formalcul.chiffre3.Text = chiffre1d
                        formalcul.chiffre4.Text = chiffre3g
                    End If

                    formalcul.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        formalcul.chiffre3.Text = chiffre3g
                        formalcul.chiffre4.Text = chiffre1d
                    Else
                        formalcul.chiffre3.Text = chiffre1d
                        formalcul.chiffre4.Text = chiffre3g
                    End If

                    formalcul.signe2.Text = ":"
                End If
            End If

            ' Row 3 follows trh1 in the same way, using the value found below the piece.
            If trh1 = 1 Then
                If operation = 1 Then         'httpe://les operations : 1 addition - 2 soustraction - 3 multiplication - 4 division
                    formalcul.chiffre5.Text = chiffre4h
                    formalcul.chiffre6.Text = chiffre1b
                    formalcul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        formalcul.chiffre5.Text = chiffre4h
                        formalcul.chiffre6.Text = chiffre1b
                    Else
                        formalcul.chiffre5.Text = chiffre1b
                        formalcul.chiffre6.Text = chiffre4h
                    End If

                    formalcul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        formalcul.chiffre5.Text = chiffre4h
                        formalcul.chiffre6.Text = chiffre1b
                    Else
                        formalcul.chiffre5.Text = chiffre1b
                        formalcul.chiffre6.Text = chiffre4h
                    End If

                    formalcul.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        formalcul.chiffre5.Text = chiffre4h
                        formalcul.chiffre6.Text = chiffre1b
                    Else
                        formalcul.chiffre5.Text = chiffre1b
                        formalcul.chiffre6.Text = chiffre4h
                    End If

                    formalcul.signe3.Text = ":"
                End If
            End If

            ' "/" marks a row with no neighbour, and disabling its result box keeps the player
            ' from typing into it.
            If trd1 = 0 Then
                formalcul.chiffre3.Text = "/"
                formalcul.chiffre4.Text = "/"
                formalcul.resultat2.Text = "/"
                formalcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                formalcul.chiffre5.Text = "/"
                formalcul.chiffre6.Text = "/"
                formalcul.resultat3.Text = "/"
                formalcul.resultat3.Enabled = False


            End If
            ' The total box is closed only when both extra rows are empty; if at least one is
            ' filled, it stays open.
            If trd1 = 0 And trh1 = 0 Then
                formalcul.total.Text = "/"
                formalcul.total.Enabled = False


            End If
            ' When chiffremultiple is 1, each filled row gets nombrechiffre & " x" in both of its
            ' label slots; for example, nombrechiffre 3 gives "3 x". Rows 2 and 3 get it only if
            ' their neighbour was found.
            If chiffremultiple = 1 Then
                formalcul.m1.Text = nombrechiffre & " x"
                formalcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    formalcul.m3.Text = nombrechiffre & " x"
                    formalcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    formalcul.m5.Text = nombrechiffre & " x"
                    formalcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '########################################################################################################################################################################
        '###############################################  FIN calcul triangle "bas" MULTIPLICATION  EST  #######################################################################
        '########################################################################################################################################################################
        '########################################################################################################################################################################
        '################################################# DEBUT calcul triangle "bas" MULTIPLICATION  OUEST  ###################################################################
        '########################################################################################################################################################################
        '########################################################################################################################################################################

        If trg1 = 0 Then
            ' Try 2 runs only when try 1 snapped nothing. It looks for the piece sitting to the
            ' left of a placed one and reads the candidate's 'g' key.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 window, now around a spot 30 to the left. With a
                                ' candidate at Left 200, Top 100 and a drop at Left 165, Top 108,
                                ' we get 165 - 170 = -5 and 8, so the piece is snapped to Left
                                ' 170, Top 100.
                                If triangle42_5.Top - ctrl.Top <= 10 And triangle42_5.Top - ctrl.Top >= -10 And triangle42_5.Left - (ctrl.Left - 30) <= 10 And triangle42_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A 'g' key accepts colours 1 and 4, as in try 1's second
                                    ' scan.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle42_5.Top = ctrl.Top
                                        triangle42_5.Left = ctrl.Left - 30
                                        triangle42_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle42_5.Top = triangle42_2.Top
                                        triangle42_5.Left = triangle42_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'calcul multiplication triangle "moyen" droit
            If trg2 = 1 Then
                ' The neighbour for try 2 must sit exactly 30 to the left at the same Top, and its
                ' 'd' key must be colour 2 or 4.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' After a snap to Left 170, Top 100, only a control at Left
                                    ' 140, Top 100 passes.
                                    If triangle42_5.Left - 30 = ctrl2.Left And triangle42_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle42_5.Top = triangle42_2.Top
                                            triangle42_5.Left = triangle42_2.Left
                                            triangle42_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'calcul multiplication triangle "haut" gauche
            If trg2 = 1 Then
                ' The piece below is checked exactly as in try 1 and writes chiffre4h and trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle42_5.Top + 53 = ctrl3.Top And triangle42_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle42_5.Top = triangle42_2.Top
                                            triangle42_5.Left = triangle42_2.Left
                                            triangle42_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            'verifie si le calcul est terminé
            For h = 1 To 61
                ' The same overlap check as after try 1, run again because try 2 may have snapped
                ' the piece to a new spot.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_5.Top = ctrl4.Top And triangle42_5.Left = ctrl4.Left And ctrl4.Name <> "triangle42_5" Then
                                    triangle42_5.Enabled = True
                                    triangle42_5.Top = triangle42_2.Top
                                    triangle42_5.Left = triangle42_2.Left
                                    triangle42_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form for try 2 mirrors try 1 with the sides swapped: row 1 pairs chiffre2g with
            ' chiffre1d, and row 2 pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim formalcul As New calculseul()

                formalcul.Show()
                If operation = 1 Then         'httpe://les operations : 1 addition - 2 soustraction - 3 multiplication - 4 division
                    formalcul.chiffre1.Text = chiffre2g
                    formalcul.chiffre2.Text = chiffre1d
                    formalcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        formalcul.chiffre1.Text = chiffre2g
                        formalcul.chiffre2.Text = chiffre1d
                    Else
                        formalcul.chiffre1.Text = chiffre1d
                        formalcul.chiffre2.Text = chiffre2g
                    End If

                    formalcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        formalcul.chiffre1.Text = chiffre2g
                        formalcul.chiffre2.Text = chiffre1d
                    Else
                        formalcul.chiffre1.Text = chiffre1d
                        formalcul.chiffre2.Text = chiffre2g
                    End If

                    formalcul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        formalcul.chiffre1.Text = chiffre2g
                        formalcul.chiffre2.Text = chiffre1d
                    Else
                        formalcul.chiffre1.Text = chiffre1d
                        formalcul.chiffre2.Text = chiffre2g
                    End If

                    formalcul.signe1.Text = ":"

                End If


                ' Row 2 of try 2 is filled only if the neighbour to the left was found.
                If trd2 = 1 Then
                    If operation = 1 Then         'httpe://les operations : 1 addition - 2 soustraction - 3 multiplication - 4 division
                        formalcul.chiffre3.Text = chiffre3d
                        formalcul.chiffre4.Text = chiffre1g
                        formalcul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            formalcul.chiffre3.Text = chiffre3d
                            formalcul.chiffre4.Text = chiffre1g
                        Else
                            formalcul.chiffre3.Text = chiffre1g
                            formalcul.chiffre4.Text = chiffre3d
                        End If

                        formalcul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then
                            formalcul.chiffre3.Text = chiffre3d
                            formalcul.chiffre4.Text = chiffre1g
                        Else
                            formalcul.chiffre3.Text = chiffre1g
                            formalcul.chiffre4.Text = chiffre3d
                        End If

                        formalcul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            formalcul.chiffre3.Text = chiffre3d
                            formalcul.chiffre4.Text = chiffre1g
                        Else
                            formalcul.chiffre3.Text = chiffre1g
                            formalcul.chiffre4.Text = chiffre3d
                        End If

                        formalcul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 of try 2 uses the value found below, just as try 1 does.
                If trh2 = 1 Then
                    If operation = 1 Then         'httpe://les operations : 1 addition - 2 soustraction - 3 multiplication - 4 division
                        formalcul.chiffre5.Text = chiffre4h
                        formalcul.chiffre6.Text = chiffre1b
                        formalcul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            formalcul.chiffre5.Text = chiffre4h
                            formalcul.chiffre6.Text = chiffre1b
                        Else
                            formalcul.chiffre5.Text = chiffre1b
                            formalcul.chiffre6.Text = chiffre4h
                        End If

                        formalcul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then
                            formalcul.chiffre5.Text = chiffre4h
                            formalcul.chiffre6.Text = chiffre1b
                        Else
                            formalcul.chiffre5.Text = chiffre1b
                            formalcul.chiffre6.Text = chiffre4h
                        End If

                        formalcul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            formalcul.chiffre5.Text = chiffre4h
                            formalcul.chiffre6.Text = chiffre1b
                        Else
                            formalcul.chiffre5.Text = chiffre1b
                            formalcul.chiffre6.Text = chiffre4h
                        End If

                        formalcul.signe3.Text = ":"
                    End If
                End If

                ' Rows that found no neighbour get the same "/" placeholders and disabled result
                ' boxes as in try 1.
                If trd2 = 0 Then
                    formalcul.chiffre3.Text = "/"
                    formalcul.chiffre4.Text = "/"
                    formalcul.resultat2.Text = "/"
                    formalcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    formalcul.chiffre5.Text = "/"
                    formalcul.chiffre6.Text = "/"
                    formalcul.resultat3.Text = "/"
                    formalcul.resultat3.Enabled = False


                End If
                If trd2 = 0 And trh2 = 0 Then
                    formalcul.total.Text = "/"
                    formalcul.total.Enabled = False


                End If
                ' The same label rule as in try 1, driven here by trd2 and trh2.
                If chiffremultiple = 1 Then
                    formalcul.m1.Text = nombrechiffre & " x"
                    formalcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        formalcul.m3.Text = nombrechiffre & " x"
                        formalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        formalcul.m5.Text = nombrechiffre & " x"
                        formalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Try 3 runs only if neither side try matched. It places the piece above a placed one,
        ' reads the candidate's 'h' key and accepts any colour from 1 to 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 compares the drop with a spot 53 above the candidate.
                                ' With a candidate at Top 300, Left 200 and a drop at Top 250,
                                ' Left 204, we get 250 - 300 + 53 = 3 and 4, both within ±10, so
                                ' the piece is snapped to Top 247, Left 200.
                                If triangle42_5.Top - ctrl.Top + 53 <= 10 And triangle42_5.Top - ctrl.Top + 53 >= -10 And triangle42_5.Left - ctrl.Left <= 10 And triangle42_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h later fills row 1, paired with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle42_5.Top = ctrl.Top - 53
                                        triangle42_5.Left = ctrl.Left
                                        triangle42_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle42_5.Top = triangle42_2.Top
                                        triangle42_5.Left = triangle42_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'calcul multiplication triangle "moyen" droit
            If trg3 = 1 Then
                ' A placed piece exactly 30 to the left, with colour 2 or 4 on its 'd' key, sets
                ' chiffre3d and trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle42_5.Left - 30 = ctrl2.Left And triangle42_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle42_5.Top = triangle42_2.Top
                                            triangle42_5.Left = triangle42_2.Left
                                            triangle42_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'calcul multiplication triangle "haut" gauche
            If trg3 = 1 Then
                ' A placed piece exactly 30 to the right, with colour 1 or 4 on its 'g' key, sets
                ' chiffre3g and the same trd3 flag. A wrong colour on either side still rejects
                ' the whole drop.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle42_5.Left + 30 = ctrl3.Left And triangle42_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle42_5.Top = triangle42_2.Top
                                            triangle42_5.Left = triangle42_2.Left
                                            triangle42_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'verifie si le calcul est terminé
            For h = 1 To 61
                ' The overlap check after try 3, the same as the two earlier ones.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_5.Top = ctrl4.Top And triangle42_5.Left = ctrl4.Left And ctrl4.Name <> "triangle42_5" Then
                                    triangle42_5.Enabled = True
                                    triangle42_5.Top = triangle42_2.Top
                                    triangle42_5.Left = triangle42_2.Left
                                    triangle42_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for try 3: row 1 pairs chiffre2h with chiffre1b, row 2 pairs chiffre3d with
            ' chiffre1g when trd3 is 1, and row 3 depends on trh3.
            If trg3 = 1 Then
                Dim formalcul As New calculseul()

                formalcul.Show()
                If operation = 1 Then         'httpe://les operations : 1 addition - 2 soustraction - 3 multiplication - 4 division
                    formalcul.chiffre1.Text = chiffre2h
                    formalcul.chiffre2.Text = chiffre1b
                    formalcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        formalcul.chiffre1.Text = chiffre2h
                        formalcul.chiffre2.Text = chiffre1b
                    Else
                        formalcul.chiffre1.Text = chiffre1b
                        formalcul.chiffre2.Text = chiffre2h
                    End If

                    formalcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        formalcul.chiffre1.Text = chiffre2h
                        formalcul.chiffre2.Text = chiffre1b
                    Else
                        formalcul.chiffre1.Text = chiffre1b
                        formalcul.chiffre2.Text = chiffre2h
                    End If

                    formalcul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        formalcul.chiffre1.Text = chiffre2h
                        formalcul.chiffre2.Text = chiffre1b
                    Else
                        formalcul.chiffre1.Text = chiffre1b
                        formalcul.chiffre2.Text = chiffre2h
                    End If

                    formalcul.signe1.Text = ":"

                End If


                ' Row 2 of try 3 uses the same four-way operation choice as the other rows.
                If trd3 = 1 Then
                    If operation = 1 Then         'httpe://les operations : 1 addition - 2 soustraction - 3 multiplication - 4 division
                        formalcul.chiffre3.Text = chiffre3d
                        formalcul.chiffre4.Text = chiffre1g
                        formalcul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            formalcul.chiffre3.Text = chiffre3d
                            formalcul.chiffre4.Text = chiffre1g
                        Else
                            formalcul.chiffre3.Text = chiffre1g
                            formalcul.chiffre4.Text = chiffre3d
                        End If

                        formalcul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then
                            formalcul.chiffre3.Text = chiffre3d
                            formalcul.chiffre4.Text = chiffre1g
                        Else
                            formalcul.chiffre3.Text = chiffre1g
                            formalcul.chiffre4.Text = chiffre3d
                        End If

                        formalcul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            formalcul.chiffre3.Text = chiffre3d
                            formalcul.chiffre4.Text = chiffre1g
                        Else
                            formalcul.chiffre3.Text = chiffre1g
                            formalcul.chiffre4.Text = chiffre3d
                        End If

                        formalcul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 of try 3 is filled only when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then         'httpe://les operations : 1 addition - 2 soustraction - 3 multiplication - 4 division
                        formalcul.chiffre5.Text = chiffre4h
                        formalcul.chiffre6.Text = chiffre1b
                        formalcul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            formalcul.chiffre5.Text = chiffre4h
                            formalcul.chiffre6.Text = chiffre1b
                        Else
                            formalcul.chiffre5.Text = chiffre1b
                            formalcul.chiffre6.Text = chiffre4h
                        End If

                        formalcul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then
                            formalcul.chiffre5.Text = chiffre4h
                            formalcul.chiffre6.Text = chiffre1b
                        Else
                            formalcul.chiffre5.Text = chiffre1b
                            formalcul.chiffre6.Text = chiffre4h
                        End If

                        formalcul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            formalcul.chiffre5.Text = chiffre4h
                            formalcul.chiffre6.Text = chiffre1b
                        Else
                            formalcul.chiffre5.Text = chiffre1b
                            formalcul.chiffre6.Text = chiffre4h
                        End If

                        formalcul.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour again get "/" and a disabled result box.
                If trd3 = 0 Then
                    formalcul.chiffre3.Text = "/"
                    formalcul.chiffre4.Text = "/"
                    formalcul.resultat2.Text = "/"
                    formalcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    formalcul.chiffre5.Text = "/"
                    formalcul.chiffre6.Text = "/"
                    formalcul.resultat3.Text = "/"
                    formalcul.resultat3.Enabled = False


                End If
                If trd3 = 0 And trh3 = 0 Then
                    formalcul.total.Text = "/"
                    formalcul.total.Enabled = False


                End If
                ' The same label rule as in the other tries, driven here by trd3 and trh3.
                If chiffremultiple = 1 Then
                    formalcul.m1.Text = nombrechiffre & " x"
                    formalcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        formalcul.m3.Text = nombrechiffre & " x"
                        formalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        formalcul.m5.Text = nombrechiffre & " x"
                        formalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '############################################################################################################################################
        '################### INCREMENTATION DU COMPTEUR #############################################################################################
        '############################################################################################################################################
        '############################################################################################################################################


        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Reached only when no check above ended the handler early, so each accepted placement
            ' raises the counter by exactly one, whichever try matched.
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' No try matched, so the piece goes back to triangle42_2's position. It was never
        ' disabled, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle42_5.Top = triangle42_2.Top
            triangle42_5.Left = triangle42_2.Left
        End If

    End Sub
End Class
