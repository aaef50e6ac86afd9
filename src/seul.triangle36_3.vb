' Handles the mouse release on the puzzle piece triangle36_3 by trying to snap it beside a piece
' already placed in Panel1. The right button swaps it for triangle36_4 instead. Three attempts run
' in order, each only if the earlier ones did not snap: beside an anchor's right edge, beside its
' left edge, then above it. After a snap, exact-offset neighbours are looked up, and colour codes
' (couleur_triangle) and edge numbers (chiffrage) are read through shared fields. A calculseul
' form is then filled with up to three operand rows chosen by operation. A clash, or a drop with
' no match, puts the piece back at triangle36_2's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every outcome is written to shared form fields (the tr flags, the chiffre values, couleur,
    ''' compteurtriangle), so the order of the blocks below matters. Each rejection ends with Exit
    ''' Sub before any result form opens or the counter moves.
    ''' </summary>
    Private Sub triangle36_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_3.MouseUpEvent
        ' Right button hides this piece and shows triangle36_4 in its place. The placement checks
        ' below do not run for triangle36_3.
        If e.button = 2 Then
            triangle36_3.Visible = False
            triangle36_4.Visible = True
            ' Raising triangle36_4 in the z-order makes it draw above any piece lying at the same
            ' spot.
            triangle36_4.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A release of any other button except the right
        ' one still runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on every release: trgN marks that attempt N snapped the
        ' piece, and trdN and trhN mark the extra neighbours that add rows 2 and 3 to the form.
        ' Without this reset, flags from an earlier drop would add rows that do not belong to this
        ' one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are the piece's own fixed edge values, always the second operand of a row: 6 pairs
        ' with a value read on the left, 3 with one read on the right, and 6 with the row read
        ' below.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1b = 6

        ' Builds 61 × 3 = 183 candidate names, and each one is compared against every control in
        ' Panel1. Only names ending in an even index (_2, _4, _6) can act as anchors in these
        ' scans.
        For a = 1 To 61 'verif gauche.........
            For b = 2 To 6 Step 2
                ' For example, a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The Top bound leaves out
                        ' pieces lying low near the base: with socle1.Top = 400 and a piece height
                        ' of 50, only anchors with Top < 350 are tested.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter "triangle" prefix, so
                            ' "triangle12_4" gives "coul12_4d". The "d" suffix picks the anchor's
                            ' right-edge entry, because triangle36_3 would sit on that side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called with the key left in the shared couleur1,
                            ' and the test below reads couleur right after it.
                            couleur_triangle()
                            ' The ±10 px tolerance is a box around the spot 30 px right of the
                            ' anchor. With an anchor at Left 100, Top 200, a drop at Left 137, Top
                            ' 195 gives 137 − 130 = 7 and 195 − 200 = −5, so it is accepted and
                            ' snapped to Left 130, Top 200.
                            If triangle36_3.Top - ctrl.Top <= 10 And triangle36_3.Top - ctrl.Top >= -10 And triangle36_3.Left - (ctrl.Left + 30) <= 10 And triangle36_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Across the file, "d" entries accept code 2, "g" entries code 1
                                ' and "h" entries code 3, and code 4 is accepted for every suffix.
                                If couleur = 2 Or couleur = 4 Then

                                    ' chiffrage takes the same key through the shared chiffre, and
                                    ' its result is read back from chiffred. That value becomes
                                    ' the first operand of row 1, paired with chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the later
                                    ' neighbour and overlap checks use strict equality without a
                                    ' tolerance.
                                    triangle36_3.Top = ctrl.Top
                                    triangle36_3.Left = ctrl.Left + 30
                                    triangle36_3.Enabled = False ' devient non déplacable'
                                    ' This flag gates the neighbour scans, the result form and the
                                    ' counter increment.
                                    trg1 = 1
                                Else

                                    ' The first nearby anchor with a wrong colour rejects the drop
                                    ' at once, even if another anchor would have matched. No flag
                                    ' is set and no form opens, and Enabled is left as it was.
                                    triangle36_3.Top = triangle36_2.Top 'remetre le triangle dans la position initial'
                                    triangle36_3.Left = triangle36_2.Left
                                    Exit Sub

                                End If

                            End If
                        End If


                    End If

                Next

            Next
        Next

        ' This runs only after a snap, so the offsets are compared exactly against triangle36_3's
        ' new coordinates.
        If trg1 = 1 Then

            For c = 1 To 61 'verif gauche.........
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The neighbour must sit exactly 30 px to the right on the same
                                ' row. With triangle36_3 at Left 130, Top 200, that neighbour is
                                ' at Left 160, Top 200.
                                If triangle36_3.Left + 30 = ctrl2.Left And triangle36_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's left value becomes row 2's first
                                        ' operand, paired with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        ' The rollback undoes the snap: the piece goes back to
                                        ' triangle36_2's spot and becomes draggable again. trg1 is
                                        ' still 1, but Exit Sub skips the form and the counter.
                                        triangle36_3.Top = triangle36_2.Top 'remetre le triangle dans la position initial'
                                        triangle36_3.Left = triangle36_2.Left
                                        triangle36_3.Enabled = True
                                        Exit Sub

                                    End If

                                End If


                            End If
                        End If

                    Next

                Next
            Next


        End If

        ' Same pattern for a piece directly below, which supplies row 3.
        If trg1 = 1 Then

            For f = 1 To 61 'verif gauche.........
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The piece below must be exactly 53 px lower in the same column.
                                ' For triangle36_3 at Top 200, Left 130, that is Top 253, Left
                                ' 130.
                                If triangle36_3.Top + 53 = ctrl3.Top And triangle36_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is shared with the other two attempts. Only
                                        ' one attempt runs per release, so it is never overwritten
                                        ' by a second one.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else

                                        ' Same rollback as for a wrong left-hand neighbour.
                                        triangle36_3.Top = triangle36_2.Top
                                        triangle36_3.Left = triangle36_2.Left
                                        triangle36_3.Enabled = True
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If

                    Next

                Next
            Next

        End If

        '*********************************************************verifie si un triangle est posé en dehors du socle*********************************************************'

        For h = 1 To 61 'verif gauche.........
            ' This loop scans the odd indexes 1, 3 and 5. It runs even when trg1 is 0, and then it
            ' tests the raw drop position.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle36_3 itself fits this name pattern (36, index 3) and is
                            ' disabled after a snap. Without the name test, every successful snap
                            ' would match itself and be rolled back.
                            If triangle36_3.Top = ctrl4.Top And triangle36_3.Left = ctrl4.Left And ctrl4.Name <> "triangle36_3" Then
                                ' A clash with another placed piece at the exact same spot undoes
                                ' the placement and leaves the piece draggable.
                                triangle36_3.Enabled = True
                                triangle36_3.Top = triangle36_2.Top
                                triangle36_3.Left = triangle36_2.Left
                                triangle36_3.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If

                Next

            Next
        Next

        If trg1 = 1 Then

            ' A new calculseul form is created and shown for each successful placement. Its fields
            ' are filled after Show, so they change on a form that is already visible.
            Dim f1 As New calculseul
            f1.Show()
            ' Both of these are set every time a result form opens on any of the three paths.
            Timer2.Enabled = True
            valide.Text = "1"


            ' operation picks the sign and the operand order for each row. Any value outside 1–4
            ' leaves chiffre1, chiffre2 and signe1 as the form created them.
            If operation = 1 Then
                f1.chiffre1.Text = chiffre2d
                f1.chiffre2.Text = chiffre1g
                f1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first so the result is never negative. For
                ' example, chiffre2d = 4 with chiffre1g = 6 is shown as 6 − 4.
                If chiffre2d > chiffre1g Then
                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g
                Else
                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d
                End If

                f1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) yields 1 or 2, because Rnd is in [0, 1). For example, Rnd =
                ' 0.7 gives 2.4, so mul = 2 and the operands are swapped.
                Randomize()
                mul = Int(2 * Rnd() + 1)


                If mul = 1 Then
                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g
                Else
                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d
                End If
                f1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, in the same way as subtraction.
                If chiffre2d > chiffre1g Then
                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g
                Else
                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d
                End If

                f1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right-hand neighbour was found.
            If trd1 = 1 Then
                If operation = 1 Then
                    f1.chiffre3.Text = chiffre3g
                    f1.chiffre4.Text = chiffre1d
                    f1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, a neighbour value of 8 against chiffre1d = 3 is shown as 8 − 3,
                    ' and a value of 2 is shown as 3 − 2.
                    If chiffre3g > chiffre1d Then
                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d
                    Else
                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g
                    End If

                    f1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so rows on the same form can be shown
                    ' in different orders.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then
                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d
                    Else
                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g
                    End If
                    f1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d
                    Else
                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g
                    End If

                    f1.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when a piece below was found, and it pairs chiffre4h with the
            ' bottom value chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    f1.chiffre5.Text = chiffre4h
                    f1.chiffre6.Text = chiffre1b
                    f1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        f1.chiffre5.Text = chiffre4h
                        f1.chiffre6.Text = chiffre1b
                    Else
                        f1.chiffre5.Text = chiffre1b
                        f1.chiffre6.Text = chiffre4h
                    End If

                    f1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then
                        f1.chiffre5.Text = chiffre4h
                        f1.chiffre6.Text = chiffre1b
                    Else
                        f1.chiffre5.Text = chiffre1b
                        f1.chiffre6.Text = chiffre4h
                    End If
                    f1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        f1.chiffre5.Text = chiffre4h
                        f1.chiffre6.Text = chiffre1b
                    Else
                        f1.chiffre5.Text = chiffre1b
                        f1.chiffre6.Text = chiffre4h
                    End If

                    f1.signe3.Text = ":"
                End If
            End If


            ' A missing row is shown as "/" and its result box is disabled, so it cannot be
            ' answered.
            If trd1 = 0 Then
                f1.chiffre3.Text = "/"
                f1.chiffre4.Text = "/"
                f1.resultat2.Text = "/"
                f1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                f1.chiffre5.Text = "/"
                f1.chiffre6.Text = "/"
                f1.resultat3.Text = "/"
                f1.resultat3.Enabled = False
            End If

            ' total is disabled only when both extra rows are missing. With one extra row present,
            ' total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                f1.total.Text = "/"
                f1.total.Enabled = False
            End If


            ' When chiffremultiple is 1, the multiplier labels are shown: m1 and m2 always, and m3
            ' to m6 only for rows that exist.
            If chiffremultiple = 1 Then
                f1.m1.Text = nombrechiffre & " x"
                f1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    f1.m3.Text = nombrechiffre & " x"
                    f1.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    f1.m5.Text = nombrechiffre & " x"
                    f1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '******************************************************** triangle a gauche*********************************************************'
        '***************************************************************************************************************************************'

        If trg1 = 0 Then
            ' The second attempt runs only if the first did not snap. It mirrors the first with
            ' the piece placed to the left of an anchor.
            For a = 1 To 61 'verif gauche.........
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' The "g" suffix is used because triangle36_3 would touch the anchor's
                            ' left edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                            couleur_triangle()

                            ' The target is 30 px left of the anchor. With an anchor at Left 200,
                            ' a drop at Left 175 gives 175 − 170 = 5, which is inside the
                            ' tolerance, so the piece snaps to Left 170.
                            If triangle36_3.Top - ctrl.Top <= 10 And triangle36_3.Top - ctrl.Top >= -10 And triangle36_3.Left - (ctrl.Left - 30) <= 10 And triangle36_3.Left - (ctrl.Left - 30) >= -10 Then 'condition pour etre égal au triangle 1 sans attendre au un milimetre près
                                If couleur = 1 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                    chiffrage()
                                    ' Here the piece's right edge meets the anchor, so row 1 pairs
                                    ' chiffre2g with chiffre1d = 3.
                                    chiffre2g = chiffreg
                                    triangle36_3.Top = ctrl.Top
                                    triangle36_3.Left = ctrl.Left - 30
                                    triangle36_3.Enabled = False ' devient non déplacable'
                                    trg2 = 1
                                    ' gauche is set only on this path of the three attempts.
                                    gauche = 1
                                Else

                                    ' The first incompatible anchor within the tolerance rejects
                                    ' the drop, and Enabled is left as it was.
                                    triangle36_3.Top = triangle36_2.Top 'remetre le triangle dans la position initial'
                                    triangle36_3.Left = triangle36_2.Left
                                    Exit Sub
                                    
                                End If
                            End If
                        End If


                    End If

                Next

            Next
            Next
            ' The neighbour scans run only after this attempt snapped the piece.
            If trg2 = 1 Then

            For c = 1 To 61 'verif gauche.........
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()
                                ' The neighbour must be exactly 30 px to the left on the same row,
                                ' touching the piece's left edge.
                                If triangle36_3.Left - 30 = ctrl2.Left And triangle36_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        ' chiffre3d becomes row 2's first operand, paired with
                                        ' chiffre1g = 6.
                                        chiffre3d = chiffred

                                        trd2 = 1

                                    Else

                                        ' Undoes the snap and re-enables dragging. Exit Sub skips
                                        ' the form and the counter.
                                        triangle36_3.Top = triangle36_2.Top 'remetre le triangle dans la position initial'
                                        triangle36_3.Left = triangle36_2.Left
                                        triangle36_3.Enabled = True
                                        Exit Sub
                                        
                                    End If

                                End If


                            End If
                            
                        End If


                    Next

                Next
            Next

        End If

        ' A piece exactly 53 px below supplies row 3, the same as in the first attempt.
        If trg2 = 1 Then

            For f = 1 To 61 'verif gauche.........
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Exact match: same Left, with Top 53 px greater than
                                ' triangle36_3's.
                                If triangle36_3.Top + 53 = ctrl3.Top And triangle36_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh2 = 1

                                    Else

                                        ' Same rollback as for a wrong side neighbour.
                                        triangle36_3.Top = triangle36_2.Top
                                        triangle36_3.Left = triangle36_2.Left
                                        triangle36_3.Enabled = True
                                        Exit Sub
                                        
                                    End If
                                End If

                            End If
                        End If

                    Next

                Next
            Next

        End If

            '*********************************************************verifie si un triangle est posé en dehors du socle*********************************************************'

            For h = 1 To 61 'verif gauche.........
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The piece is excluded by its own name for the same reason as in the
                            ' first attempt. A match rolls it back and leaves it draggable.
                            If triangle36_3.Top = ctrl4.Top And triangle36_3.Left = ctrl4.Left And ctrl4.Name <> "triangle36_3" Then
                                triangle36_3.Enabled = True
                                triangle36_3.Top = triangle36_2.Top
                                triangle36_3.Left = triangle36_2.Left
                                triangle36_3.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If

                Next

            Next
            Next

        If trg2 = 1 Then

            ' The result form for this attempt, filled the same way as f1 but with the left and
            ' right pairings swapped.
            Dim f2 As New calculseul
            f2.Show()
            Timer2.Enabled = True
            valide.Text = "1"


        If operation = 1 Then
            ' Row 1 pairs the anchor's left value with this piece's right value, 3.
            f2.chiffre1.Text = chiffre2g
            f2.chiffre2.Text = chiffre1d
            f2.signe1.Text = "+"
        ElseIf operation = 2 Then
            ' For example, chiffre2g = 1 is shown as 3 − 1.
            If chiffre2g > chiffre1d Then
                f2.chiffre1.Text = chiffre2g
                f2.chiffre2.Text = chiffre1d
            Else
                f2.chiffre1.Text = chiffre1d
                f2.chiffre2.Text = chiffre2g
            End If

            f2.signe1.Text = "-"
        ElseIf operation = 3 Then
            Randomize()
            ' Gives 1 or 2, and 2 swaps the operands.
            mul = Int(2 * Rnd() + 1)


            If mul = 1 Then
                f2.chiffre1.Text = chiffre2g
                f2.chiffre2.Text = chiffre1d
            Else
                f2.chiffre1.Text = chiffre1d
                f2.chiffre2.Text = chiffre2g
            End If
            f2.signe1.Text = "x"
        ElseIf operation = 4 Then
            If chiffre2g > chiffre1d Then
                f2.chiffre1.Text = chiffre2g
                f2.chiffre2.Text = chiffre1d
            Else
                f2.chiffre1.Text = chiffre1d
                f2.chiffre2.Text = chiffre2g
            End If

            f2.signe1.Text = ":"
        End If

        ' Row 2 pairs the left neighbour's right value with chiffre1g = 6.
        If trd2 = 1 Then
            If operation = 1 Then
                f2.chiffre3.Text = chiffre3d
                f2.chiffre4.Text = chiffre1g
                f2.signe2.Text = "+"
            ElseIf operation = 2 Then
                If chiffre3d > chiffre1g Then
                    f2.chiffre3.Text = chiffre3d
                    f2.chiffre4.Text = chiffre1g
                Else
                    f2.chiffre3.Text = chiffre1g
                    f2.chiffre4.Text = chiffre3d
                End If

                f2.signe2.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                mul = Int(2 * Rnd() + 1)


                If mul = 1 Then
                    f2.chiffre3.Text = chiffre3d
                    f2.chiffre4.Text = chiffre1g
                Else
                    f2.chiffre3.Text = chiffre1g
                    f2.chiffre4.Text = chiffre3d
                End If
                f2.signe2.Text = "x"
            ElseIf operation = 4 Then
                If chiffre3d > chiffre1g Then
                    f2.chiffre3.Text = chiffre3d
                    f2.chiffre4.Text = chiffre1g
                Else
                    f2.chiffre3.Text = chiffre1g
                    f2.chiffre4.Text = chiffre3d
                End If

                f2.signe2.Text = ":"
            End If
        End If
        ' Row 3 uses the same bottom pairing as in f1.
        If trh2 = 1 Then
            If operation = 1 Then
                f2.chiffre5.Text = chiffre4h
                f2.chiffre6.Text = chiffre1b
                f2.signe3.Text = "+"
            ElseIf operation = 2 Then
                If chiffre4h > chiffre1b Then
                    f2.chiffre5.Text = chiffre4h
                    f2.chiffre6.Text = chiffre1b
                Else
                    f2.chiffre5.Text = chiffre1b
                    f2.chiffre6.Text = chiffre4h
                End If

                f2.signe3.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                mul = Int(2 * Rnd() + 1)


                If mul = 1 Then
                    f2.chiffre5.Text = chiffre4h
                    f2.chiffre6.Text = chiffre1b
                Else
                    f2.chiffre5.Text = chiffre1b
                    f2.chiffre6.Text = chiffre4h
                End If
                f2.signe3.Text = "x"
            ElseIf operation = 4 Then
                If chiffre4h > chiffre1b Then
                    f2.chiffre5.Text = chiffre4h
                    f2.chiffre6.Text = chiffre1b
                Else
                    f2.chiffre5.Text = chiffre1b
                    f2.chiffre6.Text = chiffre4h
                End If

                f2.signe3.Text = ":"
            End If
        End If


        ' Same "/" placeholders and disabled boxes for missing rows.
        If trd2 = 0 Then
            f2.chiffre3.Text = "/"
            f2.chiffre4.Text = "/"
            f2.resultat2.Text = "/"
            f2.resultat2.Enabled = False
        End If

            If trh2 = 0 Then
                f2.chiffre5.Text = "/"
                f2.chiffre6.Text = "/"
                f2.resultat3.Text = "/"
                f2.resultat3.Enabled = False
            End If

            ' total is disabled only when neither extra row exists.
            If trd2 = 0 And trh2 = 0 Then
                f2.total.Text = "/"
                f2.total.Enabled = False
            End If

            ' The multiplier labels follow the same rule as on f1.
            If chiffremultiple = 1 Then
                f2.m1.Text = nombrechiffre & " x"
                f2.m2.Text = nombrechiffre & " x"

                If trd2 = 1 Then
                    f2.m3.Text = nombrechiffre & " x"
                    f2.m4.Text = nombrechiffre & " x"
                End If

                If trh2 = 1 Then
                    f2.m5.Text = nombrechiffre & " x"
                    f2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        End If

        '*********************************************************************************************************************************************************
        '*********************************************************************************************************************************************************
        '*********************************************************************************************************************************************************
        '**************************************************************************** même chose pour le triangle 3 ******************************************************
        '*********************************************************************************************************************************************************
        '*********************************************************************************************************************************************************
        '*********************************************************************************************************************************************************

        '*************************************************************************(verifier la droite)**********************************************************
        If trg1 = 0 And trg2 = 0 Then
            ' The third attempt runs only when neither side attempt snapped. It places
            ' triangle36_3 above an anchor.
            For a = 1 To 61 'verif gauche.........
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then


                                ' The "h" suffix is used because the anchor sits below the piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 centres the tolerance on the spot 53 px above the
                                ' anchor. With an anchor at Top 300 and a drop at Top 255, 255 −
                                ' 300 + 53 = 8, so it is accepted and snapped to Top 247.
                                If triangle36_3.Top - ctrl.Top + 53 <= 10 And triangle36_3.Top - ctrl.Top + 53 >= -10 And triangle36_3.Left - ctrl.Left <= 10 And triangle36_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' Row 1 here pairs the anchor's value with the bottom
                                        ' value chiffre1b = 6.
                                        chiffre2h = chiffreh
                                        triangle36_3.Top = ctrl.Top - 53
                                        triangle36_3.Left = ctrl.Left
                                        triangle36_3.Enabled = False ' devient non déplacable'
                                        trg3 = 1

                                    Else

                                        ' Rejected without a snap: the piece returns to
                                        ' triangle36_2's position, and Enabled is left as it was.
                                        triangle36_3.Top = triangle36_2.Top 'remetre le triangle dans la position initial'
                                        triangle36_3.Left = triangle36_2.Left
                                        Exit Sub
                                        
                                    End If
                                End If

                            End If
                        End If

                    Next

                Next
            Next


            ' Side neighbours are looked up only after the snap above, using exact offsets.
            If trg3 = 1 Then

                For c = 1 To 61 'verif gauche.........
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The neighbour must be exactly 30 px to the left on the same
                                    ' row.
                                    If triangle36_3.Left - 30 = ctrl2.Left And triangle36_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            ' Undoes the snap and makes the piece draggable again.
                                            triangle36_3.Top = triangle36_2.Top 'remetre le triangle dans la position initial'
                                            triangle36_3.Left = triangle36_2.Left
                                            triangle36_3.Enabled = True
                                            Exit Sub
                                            
                                        End If

                                    End If


                                End If
                            End If

                        Next

                    Next
                Next


            End If

            ' The right-hand neighbour is checked too, and it sets the same trd3 flag as the left
            ' one.
            If trg3 = 1 Then

                For f = 1 To 61 'verif gauche.........
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The neighbour must be exactly 30 px to the right on the same
                                    ' row.
                                    If triangle36_3.Left + 30 = ctrl3.Left And triangle36_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                        chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else

                                            ' Same rollback as for a wrong left neighbour.
                                            triangle36_3.Top = triangle36_2.Top 'remetre le triangle dans la position initial'
                                            triangle36_3.Left = triangle36_2.Left
                                            triangle36_3.Enabled = True
                                            Exit Sub
                                            
                                        End If
                                    End If

                                End If
                            End If

                        Next

                    Next
                Next

            End If

            '*********************************************************verifie si un triangle est posé en dehors du socle*********************************************************'

            For h = 1 To 61 'verif gauche.........
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The same self-exclusion by name applies here.
                            If triangle36_3.Top = ctrl4.Top And triangle36_3.Left = ctrl4.Left And ctrl4.Name <> "triangle36_3" Then
                                triangle36_3.Enabled = True
                                triangle36_3.Top = triangle36_2.Top
                                triangle36_3.Left = triangle36_2.Left
                                triangle36_3.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If

                Next

            Next
            Next

        If trg3 = 1 Then

            ' The result form for the above-an-anchor attempt.
            Dim f3 As New calculseul
            f3.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            If operation = 1 Then
                ' Row 1 pairs chiffre2h with chiffre1b.
                f3.chiffre1.Text = chiffre2h
                f3.chiffre2.Text = chiffre1b
                f3.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For example, chiffre2h = 9 is shown as 9 − 6, and chiffre2h = 5 as 6 − 5.
                If chiffre2h > chiffre1b Then
                    f3.chiffre1.Text = chiffre2h
                    f3.chiffre2.Text = chiffre1b
                Else
                    f3.chiffre1.Text = chiffre1b
                    f3.chiffre2.Text = chiffre2h
                End If

                f3.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Gives 1 or 2, and 2 swaps the operands.
                mul = Int(2 * Rnd() + 1)


                If mul = 1 Then
                    f3.chiffre1.Text = chiffre2h
                    f3.chiffre2.Text = chiffre1b
                Else
                    f3.chiffre1.Text = chiffre1b
                    f3.chiffre2.Text = chiffre2h
                End If
                f3.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2h > chiffre1b Then
                    f3.chiffre1.Text = chiffre2h
                    f3.chiffre2.Text = chiffre1b
                Else
                    f3.chiffre1.Text = chiffre1b
                    f3.chiffre2.Text = chiffre2h
                End If

                f3.signe1.Text = ":"
            End If

            If trd3 = 1 Then
                If operation = 1 Then
                    f3.chiffre3.Text = chiffre3d
                    f3.chiffre4.Text = chiffre1g
                    f3.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, a value of 2 against chiffre1g = 6 is shown as 6 − 2.
                    If chiffre3d > chiffre1g Then
                        f3.chiffre3.Text = chiffre3d
                        f3.chiffre4.Text = chiffre1g
                    Else
                        f3.chiffre3.Text = chiffre1g
                        f3.chiffre4.Text = chiffre3d
                    End If

                    f3.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then
                        f3.chiffre3.Text = chiffre3d
                        f3.chiffre4.Text = chiffre1g
                    Else
                        f3.chiffre3.Text = chiffre1g
                        f3.chiffre4.Text = chiffre3d
                    End If
                    f3.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3d > chiffre1g Then
                        f3.chiffre3.Text = chiffre3d
                        f3.chiffre4.Text = chiffre1g
                    Else
                        f3.chiffre3.Text = chiffre1g
                        f3.chiffre4.Text = chiffre3d
                    End If

                    f3.signe2.Text = ":"
                End If
            End If

            If trh3 = 1 Then
                If operation = 1 Then
                    f3.chiffre5.Text = chiffre4h
                    f3.chiffre6.Text = chiffre1b
                    f3.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        f3.chiffre5.Text = chiffre4h
                        f3.chiffre6.Text = chiffre1b
                    Else
                        f3.chiffre5.Text = chiffre1b
                        f3.chiffre6.Text = chiffre4h
                    End If

                    f3.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then
                        f3.chiffre5.Text = chiffre4h
                        f3.chiffre6.Text = chiffre1b
                    Else
                        f3.chiffre5.Text = chiffre1b
                        f3.chiffre6.Text = chiffre4h
                    End If
                    f3.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        f3.chiffre5.Text = chiffre4h
                        f3.chiffre6.Text = chiffre1b
                    Else
                        f3.chiffre5.Text = chiffre1b
                        f3.chiffre6.Text = chiffre4h
                    End If

                    f3.signe3.Text = ":"
                End If
            End If


            ' Same "/" placeholders and disabled boxes for missing rows.
            If trd3 = 0 Then
                f3.chiffre3.Text = "/"
                f3.chiffre4.Text = "/"
                f3.resultat2.Text = "/"
                f3.resultat2.Enabled = False
            End If

            If trh3 = 0 Then
                f3.chiffre5.Text = "/"
                f3.chiffre6.Text = "/"
                f3.resultat3.Text = "/"
                f3.resultat3.Enabled = False
            End If

            If trd3 = 0 And trh3 = 0 Then
                f3.total.Text = "/"
                f3.total.Enabled = False
            End If

            ' Same multiplier-label rule as on f1 and f2.
            If chiffremultiple = 1 Then
                f3.m1.Text = nombrechiffre & " x"
                f3.m2.Text = nombrechiffre & " x"

                If trd3 = 1 Then
                    f3.m3.Text = nombrechiffre & " x"
                    f3.m4.Text = nombrechiffre & " x"
                End If

                If trh3 = 1 Then
                    f3.m5.Text = nombrechiffre & " x"
                    f3.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        End If

        ' This is reached only when no rollback ran. It counts one per successful snap, however
        ' many neighbour rows were found.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No attempt snapped, for example when the piece was dropped more than 10 px from every
        ' valid anchor spot, so it goes back to triangle36_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle36_3.Top = triangle36_2.Top
            triangle36_3.Left = triangle36_2.Left

        End If

    End Sub
End Class
