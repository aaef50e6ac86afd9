' Handles the mouse release of the puzzle piece triangle50_5 inside Panel1, where pieces already
' laid on the board are recognised by being disabled. A right-button release swaps the piece for
' triangle50_6. Any other release tries three ways to dock it against a laid piece, in order: to
' its right, to its left, then above it, each within 10 pixels. After a dock it also checks the
' pieces on the far side and directly below for colour matches through couleur_triangle, and reads
' their numbers through chiffrage. A colour mismatch or an occupied slot sends the piece back to
' triangle50_2's position and ends the handler. A good dock opens one calculseul form holding up
' to three operations that pair this piece's values with its neighbours', using the shared
' operation code; it also starts Timer2 and increments compteurtriangle.
Imports System.Math

Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Most of the state used here (the tr flags, couleur1, couleur, chiffre, the chiffre* values,
    ''' operation, mul, compteurtriangle) is not declared in this method, so it lives outside the
    ''' call and is shared with couleur_triangle, chiffrage and the other piece handlers. The
    ''' handler depends on the order of its blocks. The right-docking block runs first; the
    ''' left-docking block runs only when that one fails, and the above-docking block only when both
    ''' fail. Each block can end the whole handler early with Exit Sub.
    ''' </summary>
    Private Sub triangle50_5_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_5.MouseUpEvent
        ' Only one of these three forms can be created per release, because the second and third
        ' docking blocks run only when the earlier ones set no tr flag.
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul

        ' The right button hides this piece and shows triangle50_6 in front instead. The snap checks
        ' below do not run on triangle50_5 afterwards.
        If (e.button = 2) Then
            triangle50_5.Visible = False
            triangle50_6.Visible = True
            triangle50_6.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. Any other button that is not the right button
        ' falls through to the snap logic with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The tr flags are not declared in this method, so they keep their values from the last
        ' piece released. They must be zeroed before any search. Otherwise a stale 1 would open a
        ' calculator or bump the counter for a drop that matched nothing. Index 1 is the
        ' right-docking attempt, 2 the left-docking attempt and 3 the above-docking attempt. For
        ' each attempt, g, d and h flag the first contact, the side neighbour and the neighbour
        ' below.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0


        ''gauche du haut 1

        chiffre1g = 6 : chiffre1d = 5 : chiffre1b = 2

        ' This piece's own three values are chiffre1g, chiffre1d and chiffre1b. The loop then
        ' scans every name triangle1_2 to triangle61_6 with an even suffix. For each name it walks
        ' all of Panel1's controls, so the cost is 61 × 3 full passes over the panel.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                ' Building the name and comparing it with ctrl.Name is how this code finds a
                ' control by name. A name that is not on the panel simply never matches.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as laid. The height test keeps only pieces
                        ' whose Top is higher than socle1.Top minus one piece height. For example,
                        ' with socle1.Top 500 and a height of 50, a piece at Top 460 is skipped
                        ' and one at Top 440 is kept.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                            ' Mid from character 9 drops the eight letters of "triangle", and 12
                            ' is only an upper bound on the length. So triangle12_4 gives "12_4",
                            ' and couleur1 becomes "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur1 must be set before this call, because couleur is read
                            ' straight after it.
                            Call couleur_triangle()

                            ' Docking to the right means this piece's Left should be ctrl.Left +
                            ' 30 and its Top ctrl.Top, each within ±10. For example, with ctrl at
                            ' Left 100 and Top 200, a drop at Left 137 and Top 195 gives
                            ' differences of 7 and −5. That drop snaps to Left 130, Top 200.
                            If triangle50_5.Top - ctrl.Top <= 10 And triangle50_5.Top - ctrl.Top >= -10 And triangle50_5.Left - (ctrl.Left + 30) <= 10 And triangle50_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' The laid piece's d colour must be 3 or 4 for this side to be
                                ' accepted. On a match, its number is read through chiffrage into
                                ' chiffre2d. The snap then writes exact coordinates, which the
                                ' equality tests further down rely on.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle50_5.Top = ctrl.Top
                                    triangle50_5.Left = ctrl.Left + 30
                                    triangle50_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a mismatch the piece goes back to triangle50_2's position
                                    ' and the handler stops, before any later check.
                                    triangle50_5.Top = triangle50_2.Top
                                    triangle50_5.Left = triangle50_2.Left

                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' This runs only after a right-dock. It looks for a laid piece exactly 30 pixels further
        ' right on the same Top. That piece's g colour must be 1 or 4, and its number becomes
        ' chiffre3g.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                Call couleur_triangle()
                                ' Exact equality works here only because the dock above set Top
                                ' and Left exactly. A neighbour placed a pixel off is ignored
                                ' rather than rejected.
                                If triangle50_5.Left + 30 = ctrl2.Left And triangle50_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Unlike the first-contact rejection, this path re-enables
                                        ' the piece, undoing the Enabled = False set by the snap.
                                        ' It also returns the piece to triangle50_2's position.
                                        triangle50_5.Top = triangle50_2.Top
                                        triangle50_5.Left = triangle50_2.Left
                                        triangle50_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' This also runs only after a right-dock. It looks for a laid piece exactly 53 pixels
        ' below with the same Left, and accepts any of the colour codes 1 to 4 on its h side. Its
        ' number becomes chiffre4h.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                Call couleur_triangle()
                                If triangle50_5.Top + 53 = ctrl3.Top And triangle50_5.Left = ctrl3.Left Then
                                    ' Any other couleur value, such as 0, counts as a mismatch and
                                    ' sends the piece back.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle50_5.Top = triangle50_2.Top
                                        triangle50_5.Left = triangle50_2.Left
                                        triangle50_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        ' This overlap check scans odd-suffix names, triangle1_1 to triangle61_5. It runs whether
        ' or not a dock happened.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' triangle50_5 itself fits the odd-suffix pattern, and it is disabled
                            ' once snapped, so its own name must be excluded. Otherwise it would
                            ' always collide with itself. Any other laid piece at the exact same
                            ' Top and Left means the slot is taken.
                            If triangle50_5.Top = ctrl4.Top And triangle50_5.Left = ctrl4.Left And ctrl4.Name <> "triangle50_5" Then
                                ' Leaving here skips the calculator and the counter even though
                                ' trg1 may already be 1. So a dock onto an occupied slot counts
                                ' for nothing.
                                triangle50_5.Enabled = True
                                triangle50_5.Top = triangle50_2.Top
                                triangle50_5.Left = triangle50_2.Left
                                triangle50_5.Enabled = True

                                Exit Sub
                            End If

                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' A successful right-dock opens a fresh calculseul form and fills up to three rows of
        ' operands and signs. Row 1 is the contact pair chiffre2d with chiffre1g, row 2 is the
        ' right-neighbour pair and row 3 is the pair with the piece below.
        If trg1 = 1 Then
            calcul1 = New calculseul
            calcul1.Show()
            ' Timer2 is started and valide is set to "1" together with the form being shown. The
            ' same three steps are repeated for the other two docking blocks.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign. For addition the neighbour's number goes first. For
            ' example, chiffre2d 4 gives the row "4 + 6".
            If operation = 1 Then ''addition
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then ''soustraction
                ' For subtraction, whichever value compares greater goes first. For example, with
                ' chiffre2d 3 and chiffre1g 6 the row reads "6 - 3", never "3 - 6".
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then ''multiplication
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 × Rnd + 1 lies in [1, 3). Int then gives 1
                ' or 2 with roughly equal odds, which picks the operand order for multiplication.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then ''division
                ' Division uses the same larger-first ordering as subtraction. For example, 2 and
                ' 6 become "6 : 2".
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's chiffre3g with this piece's chiffre1d. It uses the
            ' same operation rules as row 1.
            If trd1 = 1 Then ''coche sur ligne du haut 
                If operation = 1 Then ''addition
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then ''soustraction
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then ''multiplication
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
                ElseIf operation = 4 Then ''division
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
            ' Row 3 pairs the lower neighbour's chiffre4h with this piece's chiffre1b.
            If trh1 = 1 Then ''coche sur ligne du haut 
                If operation = 1 Then ''addition
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then ''soustraction
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then ''multiplication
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
                ElseIf operation = 4 Then ''division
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
            ' A row with no neighbour is filled with "/" and its result box is disabled, so only
            ' the rows that were formed can be answered.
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
            ' With only the contact row present, the total box is also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active row's two multiplier labels are prefixed with
            ' nombrechiffre followed by " x". Blanked rows keep their labels untouched.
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

        ' This block runs only when the right-dock failed. It tries docking to the left of a laid
        ' piece, using the same scan, colour lookup and 10-pixel tolerance.
        If trg1 = 0 Then
            'droite du haut 1

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                Call couleur_triangle()

                                ' The target this time is Left = ctrl.Left − 30. For example, with
                                ' ctrl.Left 300 the target is 270, and a drop at Left 265 on the
                                ' same Top is within tolerance, so it snaps to 270.
                                If triangle50_5.Top - ctrl.Top <= 10 And triangle50_5.Top - ctrl.Top >= -10 And triangle50_5.Left - (ctrl.Left - 30) <= 10 And triangle50_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here the laid piece's g colour must be 1 or 4, and its
                                    ' number becomes chiffre2g. gauche is set to 1 only on this
                                    ' path and is not read in this handler.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle50_5.Top = ctrl.Top
                                        triangle50_5.Left = ctrl.Left - 30
                                        triangle50_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle50_5.Top = triangle50_2.Top
                                        triangle50_5.Left = triangle50_2.Left

                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' After a left-dock, the far-side neighbour sits exactly 30 pixels further left. Its d
            ' colour must be 3 or 4, and its number becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()
                                    If triangle50_5.Left - 30 = ctrl2.Left And triangle50_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle50_5.Top = triangle50_2.Top
                                            triangle50_5.Left = triangle50_2.Left
                                            triangle50_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' This is the same below-neighbour check as after a right-dock, 53 pixels down on the
            ' same Left. It feeds chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    Call couleur_triangle()
                                    If triangle50_5.Top + 53 = ctrl3.Top And triangle50_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle50_5.Top = triangle50_2.Top
                                            triangle50_5.Left = triangle50_2.Left
                                            triangle50_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' This is the same occupied-slot check as before, and it too ends the handler before
            ' the calculator opens.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle50_5.Top = ctrl4.Top And triangle50_5.Left = ctrl4.Left And ctrl4.Name <> "triangle50_5" Then
                                    triangle50_5.Enabled = True
                                    triangle50_5.Top = triangle50_2.Top
                                    triangle50_5.Left = triangle50_2.Left
                                    triangle50_5.Enabled = True

                                    Exit Sub
                                End If

                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' For a left-dock, row 1 pairs chiffre2g with this piece's chiffre1d, and row 2 pairs
            ' chiffre3d with chiffre1g. Sign and ordering rules match the right-dock rows.
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then ''addition
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then ''soustraction
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then ''multiplication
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
                ElseIf operation = 4 Then ''division
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If


                ' The row 2 operands are chiffre3d from the left neighbour and this piece's
                ' chiffre1g. Subtraction and division still put the greater value first.
                If trd2 = 1 Then ''coche sur ligne du haut 
                    If operation = 1 Then ''addition
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then ''soustraction
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then ''multiplication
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
                    ElseIf operation = 4 Then ''division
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
                ' Row 3 again pairs the lower neighbour's chiffre4h with chiffre1b.
                If trh2 = 1 Then ''coche sur ligne du haut 
                    If operation = 1 Then ''addition
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then ''soustraction
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then ''multiplication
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
                    ElseIf operation = 4 Then ''division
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
                ' As before, each missing row is blanked with "/" and disabled, and the total is
                ' disabled when both extra rows are missing.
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

        ' This block runs only when neither side dock succeeded. It tries to place the piece
        ' directly above a laid piece, reading that piece's h colour, and any of the codes 1 to 4
        ' is accepted.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                Call couleur_triangle()

                                ' The target is Top = ctrl.Top − 53 with the same Left, each
                                ' within ±10. For example, with ctrl.Top 400 the target is 347,
                                ' and a drop at Top 350 gives 350 − 400 + 53 = 3, so it snaps to
                                ' 347.
                                If triangle50_5.Top - ctrl.Top + 53 <= 10 And triangle50_5.Top - ctrl.Top + 53 >= -10 And triangle50_5.Left - ctrl.Left <= 10 And triangle50_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        ' Writing ctrl.Top − 53 exactly keeps the vertical spacing
                                        ' the same as in the below-neighbour checks of the other
                                        ' two blocks.
                                        triangle50_5.Top = ctrl.Top - 53
                                        triangle50_5.Left = ctrl.Left
                                        triangle50_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle50_5.Top = triangle50_2.Top
                                        triangle50_5.Left = triangle50_2.Left

                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next ctrl
                Next b
            Next a


            ' After docking above, this looks for a laid piece exactly 30 pixels to the left on
            ' the same row. Its d colour must be 3 or 4, and its number becomes chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()
                                    If triangle50_5.Left - 30 = ctrl2.Left And triangle50_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle50_5.Top = triangle50_2.Top
                                            triangle50_5.Left = triangle50_2.Left
                                            triangle50_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' This looks for a laid piece exactly 30 pixels to the right on the same row, whose g
            ' colour must be 1 or 4. A mismatch re-enables the piece and sends it back to
            ' triangle50_2's position.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    Call couleur_triangle()
                                    If triangle50_5.Left + 30 = ctrl3.Left And triangle50_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle50_5.Top = triangle50_2.Top
                                            triangle50_5.Left = triangle50_2.Left
                                            triangle50_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' Here too, an occupied slot found after docking above ends the handler before the
            ' calculator opens or the counter moves.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle50_5.Top = ctrl4.Top And triangle50_5.Left = ctrl4.Left And ctrl4.Name <> "triangle50_5" Then
                                    triangle50_5.Enabled = True
                                    triangle50_5.Top = triangle50_2.Top
                                    triangle50_5.Left = triangle50_2.Left
                                    triangle50_5.Enabled = True

                                    Exit Sub
                                End If

                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' For an above-dock, row 1 pairs the lower piece's chiffre2h with this piece's
            ' chiffre1b, and row 2 pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                calcul3 = New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then ''addition
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then ''soustraction
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then ''multiplication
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
                ElseIf operation = 4 Then ''division
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If

                ' Row 2 uses the left neighbour's chiffre3d against chiffre1g, following the same
                ' ordering rules as the other blocks.
                If trd3 = 1 Then ''coche sur ligne du haut 
                    If operation = 1 Then ''addition
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then ''soustraction
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then ''multiplication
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
                    ElseIf operation = 4 Then ''division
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
                ' Row 3 is filled only when trh3 is 1.
                If trh3 = 1 Then ''coche sur ligne du haut 
                    If operation = 1 Then ''addition
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then ''soustraction
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then ''multiplication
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
                    ElseIf operation = 4 Then ''division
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
                ' Rows with a flag still at 0 are shown as "/" and disabled, exactly as in the
                ' other two blocks.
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

        ' The counter rises once per release that docked and got past every mismatch and overlap
        ' check. Any of those checks would already have left through Exit Sub.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
        ' No dock at all means the piece is moved back to triangle50_2's position. Enabled is not
        ' changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle50_5.Top = triangle50_2.Top
            triangle50_5.Left = triangle50_2.Left
        End If


    End Sub


End Class
