' Handles the release of the draggable triangle piece triangle10_3 on the jeua2 form. It tries to
' snap the piece beside a triangle already placed and disabled in Panel1, checks colour codes on
' the touching sides, and then opens a calculseul window with one sum per matched side. Three
' placements are tried in order: anchor on the left, then on the right, then below, each only if
' the earlier ones found no anchor. Matching relies on shared fields that are set before calls to
' couleur_triangle and chiffrage and read back afterwards (couleur, chiffred, chiffreg, chiffreh),
' plus operation, chiffremultiple and nombrechiffre. A rejected match or an overlap sends the
' piece back to where triangle10_2 sits and ends the handler.
Imports AxTransPicture

Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle10_3. The trg, trd and trh flags record
    ''' which sides matched, with one set per placement branch: 1 for an anchor on the left, 2 on
    ''' the right, 3 below. The last two blocks use them to either increase the counter or send the
    ''' piece back.
    ''' </summary>
    Private Sub triangle10_3_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle10_3.MouseUpEvent

        ' Button 2 swaps this piece for triangle10_4 and brings that one to the front. The snap
        ' checks below do not run for triangle10_3 afterwards.
        If e.button = 2 Then
            triangle10_3.Visible = False
            triangle10_4.Visible = True
            triangle10_4.BringToFront()
            Exit Sub
        End If
        ' Only button 1 ends the drag state. Any button other than 2 still falls through to the
        ' snap checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The side flags are cleared on every release, so the branch choices and the form filling
        ' below reflect only matches found during this release.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers on this piece's own sides. Each sum pairs one of them with the
        ' number read from the touching side of a neighbour: chiffre1g with the anchor's d side,
        ' chiffre1d with a g side, and chiffre1b with an h side.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1b = 7

        ' First placement looks for a disabled (already placed) triangle with an even suffix of 2,
        ' 4 or 6 that sits above socle1 by at least the height of triangle1_1. Every name from
        ' triangle1_2 to triangle61_6 is built and compared with each control in Panel1 in turn,
        ' and the scan does not stop at the first hit.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                            ' Mid from position 9 strips the 8-letter prefix "triangle", so for
                            ' triangle12_4 couleur1 becomes "coul12_4d". couleur_triangle is then
                            ' called and its result is read from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of plus or minus 10 pixels around the spot 30 pixels
                            ' right of the anchor. Example: an anchor at Top 100, Left 200 and the
                            ' piece at Top 105, Left 235 give differences of 5 and 5, so the piece
                            ' snaps to Top 100, Left 230.
                            If triangle10_3.Top - ctrl.Top <= 10 _
                                And triangle10_3.Top - ctrl.Top >= -10 _
                                    And triangle10_3.Left - (ctrl.Left + 30) <= 10 _
                                        And triangle10_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d colour must be 1 or 4. Every side check in this
                                ' handler accepts 4, and each also accepts its own value: 1 for d,
                                ' 2 for g, 3 for h.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' The anchor's number is kept in Module2 and read back as
                                    ' chiffre2d when the calculseul rows are filled. Disabling the
                                    ' piece marks it as placed, which is the same Enabled = False
                                    ' test this handler uses to recognise placed triangles.
                                    Module2.chiffre2d = chiffred
                                    triangle10_3.Top = ctrl.Top
                                    triangle10_3.Left = ctrl.Left + 30
                                    triangle10_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch inside the snap window puts the piece on
                                    ' triangle10_2's position and skips the rest of the handler,
                                    ' so no counter update or sum window follows.
                                    triangle10_3.Top = triangle10_2.Top
                                    triangle10_3.Left = triangle10_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Once anchored, the piece's other sides are checked against neighbours already in place.
        ' Its position is now an exact value taken from the anchor, so equality is used instead of
        ' the 10-pixel window. The right neighbour must sit exactly 30 pixels further right on the
        ' same Top.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g side touches this piece's d side, and its
                                ' colour must be 2 or 4. Its number goes to Module2.chiffre3g.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle10_3.Left + 30 = ctrl2.Left _
                                    And triangle10_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        Module2.chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here undoes the snap: the piece returns to
                                        ' triangle10_2's spot and is enabled again, reversing the
                                        ' Enabled = False set when it snapped.
                                        triangle10_3.Top = triangle10_2.Top
                                        triangle10_3.Left = triangle10_2.Left
                                        triangle10_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Bottom neighbour check: a placed triangle exactly 53 pixels lower on the same Left,
        ' whose h colour must be 3 or 4. Its number goes to Module2.chiffre4h.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle10_3.Top + 53 = ctrl3.Top _
                                                And triangle10_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        Module2.chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle10_3.Top = triangle10_2.Top
                                        triangle10_3.Left = triangle10_2.Left
                                        triangle10_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap test against placed triangles with odd suffixes 1, 3 or 5, the same family as
        ' this piece. If one already occupies the exact Top and Left the piece now has, the piece
        ' is sent back and the handler ends. The name test stops the piece from matching itself.
        ' This test runs whether or not a snap happened.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle10_3.Top = ctrl4.Top _
                                    And triangle10_3.Left = ctrl4.Left _
                                            And ctrl4.Name <> "triangle10_3" Then
                                triangle10_3.Enabled = True
                                triangle10_3.Top = triangle10_2.Top
                                triangle10_3.Left = triangle10_2.Left
                                triangle10_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A sum window is built only after a successful anchor. Row 1 always holds the anchor pair
        ' (chiffre2d with chiffre1g). Rows 2 and 3 are filled only when the right and bottom
        ' neighbours matched. operation picks the sign: 1 for +, 2 for -, 3 for x, 4 for :.
        If trg1 = 1 Then
            ' A new calculseul instance is created and shown each time, without waiting for it to
            ' close, and its fields are filled after Show.
            Dim calcul As New calculseul
            calcul.Show()

            If operation = 1 Then
                ' Addition shows the anchor's number first. Example: chiffre2d = 5 gives "5 + 2".
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first: chiffre2d = 1 reads "2 - 1" and
                ' chiffre2d = 6 reads "6 - 2". Equal values take the Else branch, which shows
                ' chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2 and picks the operand order for multiplication at random.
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
                ' Division uses the same larger-first order as subtraction. Example: chiffre2d = 8
                ' gives "8 : 2".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's chiffre3g with chiffre1d, following the same
            ' ordering rules for each operation.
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

            ' Row 3 pairs the bottom neighbour's chiffre4h with chiffre1b, which is 7 on this
            ' piece. Subtraction with chiffre4h = 9 shows "9 - 7", and with 4 it shows "7 - 4".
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

            ' Rows with no matching neighbour are filled with "/" and their answer boxes are
            ' disabled. The total box is disabled only when both extra rows are missing, so with
            ' only the anchor row there is no total to enter.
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
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the operand labels of each filled row get a multiplier
            ' prefix, so with nombrechiffre = 3 they read "3 x". Labels for rows shown as "/" are
            ' left unchanged.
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

        ' Second placement, tried only when no left anchor was found. The anchor lies to the
        ' right, and the piece snaps 30 pixels to its left, matching the anchor's g colour (2 or
        ' 4).
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with the anchor at Left 300 the target Left is 270. Any
                                ' piece Left from 260 to 280, with a Top within 10 of the
                                ' anchor's, snaps.
                                If triangle10_3.Top - ctrl.Top <= 10 _
                                                And triangle10_3.Top - ctrl.Top >= -10 _
                                                    And triangle10_3.Left - (ctrl.Left - 30) <= 10 _
                                                        And triangle10_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's g number is stored in Module2.chiffre2g for
                                        ' row 1 of the sum window. gauche is set to 1 only in this
                                        ' branch.
                                        Module2.chiffre2g = chiffreg
                                        triangle10_3.Top = ctrl.Top
                                        triangle10_3.Left = ctrl.Left - 30
                                        triangle10_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle10_3.Top = triangle10_2.Top
                                        triangle10_3.Left = triangle10_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left neighbour check for this placement: a placed triangle exactly 30 pixels further
            ' left on the same Top, whose d colour must be 1 or 4. Its number goes to
            ' Module2.chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle10_3.Left - 30 = ctrl2.Left _
                                            And triangle10_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            Module2.chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle10_3.Top = triangle10_2.Top
                                            triangle10_3.Left = triangle10_2.Left
                                            triangle10_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Bottom neighbour check, the same as in the first placement, which fills
            ' Module2.chiffre4h.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle10_3.Top + 53 = ctrl3.Top _
                                            And triangle10_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            Module2.chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle10_3.Top = triangle10_2.Top
                                            triangle10_3.Left = triangle10_2.Left
                                            triangle10_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap test as after the first placement, now for the position taken from a
            ' right anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle10_3.Top = ctrl4.Top _
                                        And triangle10_3.Left = ctrl4.Left _
                                                And ctrl4.Name <> "triangle10_3" Then
                                    triangle10_3.Enabled = True
                                    triangle10_3.Top = triangle10_2.Top
                                    triangle10_3.Left = triangle10_2.Left
                                    triangle10_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Sum window for the right-anchor placement. Row 1 pairs chiffre2g with chiffre1d, row
            ' 2 pairs the left neighbour's chiffre3d with chiffre1g, and row 3 pairs chiffre4h
            ' with chiffre1b, with the same operation rules as the first window.
            If trg2 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: with chiffre2g = 8 the row reads "8 - 3", and with chiffre2g = 2 it
                    ' reads "3 - 2".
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
                    mul = Int(2 * Rnd() + 1)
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

                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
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

                ' Missing rows and the total are blanked with "/" and disabled exactly as in the
                ' first sum window.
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

                ' The multiplier prefixes follow the same rule as the first window, using the trd2
                ' and trh2 flags.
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

        ' Third placement, tried only when neither side anchor was found. The anchor lies below,
        ' and the piece snaps so that its Top is 53 pixels above the anchor's Top on the same
        ' Left, matching the anchor's h colour (3 or 4).
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 measures the distance to the target Top. Example: an
                                ' anchor at Top 300 and the piece at Top 250 give 250 - 300 + 53 =
                                ' 3, which is inside the window, so the piece moves to Top 247.
                                If triangle10_3.Top - ctrl.Top + 53 <= 10 _
                                                And triangle10_3.Top - ctrl.Top + 53 >= -10 _
                                                    And triangle10_3.Left - ctrl.Left <= 10 _
                                                        And triangle10_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The anchor's number is stored in Module2.chiffre2h and
                                        ' pairs with this piece's chiffre1b in row 1.
                                        Module2.chiffre2h = chiffreh
                                        triangle10_3.Top = ctrl.Top - 53
                                        triangle10_3.Left = ctrl.Left
                                        triangle10_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle10_3.Top = triangle10_2.Top
                                        triangle10_3.Left = triangle10_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With a bottom anchor, the neighbours checked sit on the same Top: one exactly 30
            ' pixels to the left (d colour 1 or 4), then one exactly 30 pixels to the right (g
            ' colour 2 or 4).
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle10_3.Left - 30 = ctrl2.Left _
                                        And triangle10_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            Module2.chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle10_3.Top = triangle10_2.Top
                                            triangle10_3.Left = triangle10_2.Left
                                            triangle10_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right neighbour check: a placed triangle at exactly Left + 30 on the same Top, whose
            ' g colour must be 2 or 4.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle10_3.Left + 30 = ctrl3.Left _
                                        And triangle10_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            Module2.chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle10_3.Top = triangle10_2.Top
                                            triangle10_3.Left = triangle10_2.Left
                                            triangle10_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap test again, for the position taken from a bottom anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle10_3.Top = ctrl4.Top _
                                        And triangle10_3.Left = ctrl4.Left _
                                                And ctrl4.Name <> "triangle10_3" Then
                                    triangle10_3.Enabled = True
                                    triangle10_3.Top = triangle10_2.Top
                                    triangle10_3.Left = triangle10_2.Left
                                    triangle10_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Sum window for the bottom-anchor placement, with row 1 pairing chiffre2h with
            ' chiffre1b. Example: operation 1 with chiffre2h = 4 shows "4 + 7".
            If trg3 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()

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
                    mul = Int(2 * Rnd() + 1)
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

                ' Row 2 here pairs chiffre3d with chiffre1g, using the same ordering rules as the
                ' other windows.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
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

                ' Rows without a matched neighbour are blanked with "/" and disabled, as in the
                ' other two windows.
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

        ' compteurtriangle counts successful placements. It rises by one for each release that
        ' found an anchor, and the new count is written to compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' If none of the three placements found an anchor, the piece returns to triangle10_2's
        ' position. It stays enabled, because Enabled = False is only ever set together with a trg
        ' flag.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle10_3.Top = triangle10_2.Top
            triangle10_3.Left = triangle10_2.Left
        End If

    End Sub

End Class
