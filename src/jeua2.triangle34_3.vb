' Handles the release of a dragged triangle piece on a board of named picture controls in Panel1.
' The piece snaps beside an already placed piece, and each matching pair of edges becomes an
' arithmetic exercise. Placed pieces are marked by Enabled = False. Neighbours are found by
' building names of the form triangleN_M and scanning Panel1.Controls for each one. Up to three
' anchor cases are tried in turn, each guarded by the flags of the earlier ones; after an anchor
' snaps, exact-position neighbours on other sides are checked, overlaps are rejected, and a
' calculseul window is filled. Form-level fields carry the flags and numbers between steps, and
' couleur_triangle and chiffrage are called after couleur1 or chiffre is set, with their results
' read back from couleur and from chiffred, chiffreg or chiffreh.
Imports System.Drawing.Printing
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the release of piece triangle34_3. A right click swaps it for triangle34_4.
    ''' Otherwise the drop is tested in three ways, in this order: right of a placed neighbour, left
    ''' of one, above one. Only a drop that fits opens the exercise window and raises the counter.
    ''' </summary>
    Private Sub triangle34_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_3.MouseUpEvent
        ' Button 2 is the right button. The fit test below does not run after a right release.
        If e.button = 2 Then
            ' The piece is hidden and triangle34_4 is shown at its own position. BringToFront
            ' draws the shown piece above any Panel1 control it overlaps, so it stays visible and
            ' can be clicked.
            triangle34_3.Visible = False
            triangle34_4.Visible = True
            triangle34_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A release with any other button except 2 still
        ' goes through every placement test below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are form-level and keep their values between releases, so they are
        ' cleared first; a flag left at 1 from an earlier drop would otherwise open a window or
        ' raise the counter for a drop that fits nothing. In each group the g flag marks the snap
        ' to an anchor, the d flag a second neighbour beside the piece and the h flag one below
        ' it. The suffix 1, 2 or 3 names the anchor case.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0

        ' These three numbers are this piece's own values on its g, d and b sides. Each exercise
        ' row pairs one of them with the number on the touching side of a neighbour; for example,
        ' a neighbour on the left pairs its d number with chiffre1g = 2.
        chiffre1g = 2 : chiffre1d = 8 : chiffre1b = 3 'les chiffres du socle
        '-----------------------------------------------------------------------------------------------
        '---si la base est connue----------------------------------------------------------------------
        '-----------------------------------------------------------------------------------------------
        '--------------------------------------droitee baseconnue
        For a = 1 To 61
            ' Tries every name with N from 1 to 61 and M in 2, 4 and 6, so only even-numbered
            ' pieces can serve as an anchor here. Each of the 183 names costs a full walk of
            ' Panel1.Controls. A name with no matching control is skipped silently.
            For b = 2 To 6 Step +2
                ' The name is concatenated without padding; for example, a = 7 and b = 4 give
                ' triangle7_4.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A neighbour counts only if it is already placed, since placed pieces are
                        ' disabled as at the snap below. It must also sit higher than socle1.Top
                        ' by more than one piece height; with socle1.Top = 500 and a height of 53,
                        ' only a Top below 447 qualifies.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives coul12_4d; the length 12 only caps the remainder.
                            ' The d suffix picks the neighbour's right-hand side, the side this
                            ' piece would touch, and couleur is read just after couleur_triangle
                            ' runs.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop fits when this piece lies within 10 pixels, in both
                            ' directions, of the slot one column (30 pixels) right of the
                            ' neighbour on the same row. For example, a neighbour at Left 200, Top
                            ' 100 and a drop at Left 236, Top 95 give 236 - 230 = 6 and 95 - 100 =
                            ' -5, both in range, so the piece snaps to Left 230, Top 100.
                            If triangle34_3.Top - ctrl.Top <= 10 And triangle34_3.Top - ctrl.Top >= -10 And triangle34_3.Left - (ctrl.Left + 30) <= 10 And triangle34_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Code 4 is accepted by every side test in this handler. Each side
                                ' also has its own second code: 1 for g, 2 for d and 3 for h.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage runs with the same side key, and the neighbour's d
                                    ' number is then taken from chiffred into chiffre2d for row 1
                                    ' of the exercise.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping puts the piece on the exact grid position, so the
                                    ' later neighbour scans can compare with = instead of a
                                    ' tolerance. Disabling the piece marks it as placed for future
                                    ' drops and for the overlap scan.
                                    triangle34_3.Top = ctrl.Top
                                    triangle34_3.Left = ctrl.Left + 30
                                    triangle34_3.Enabled = False
                                    ' This flag gates the right and below scans, the exercise
                                    ' window and the counter.
                                    trg1 = 1
                                Else
                                    ' A touching side with the wrong code sends the piece back to
                                    ' the position of triangle34_2 and ends the handler at once,
                                    ' so no window opens and the counter is unchanged.
                                    triangle34_3.Top = triangle34_2.Top
                                    triangle34_3.Left = triangle34_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '--------------------------------------gauchee baseconnue
        If trg1 = 1 Then
            ' Runs only after an anchor has snapped. It looks for a placed piece exactly one
            ' column to the right at the same Top, with no 10-pixel tolerance, because the piece
            ' now sits on the grid.
            For c = 1 To 61
                for d = 2 to 6 step +2
                    triangle2 = "triangle" & c & "_" & d
                    ' Lookup is by name inside Panel1 only; controls placed elsewhere on the form
                    ' are never matched.
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g suffix reads the neighbour's left side, the one facing
                                ' this piece's right side, and only codes 1 or 4 pass.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is required here. For example, with this piece at
                                ' Left 230, only a neighbour at Left 260 on the same Top is
                                ' tested.
                                If triangle34_3.Left + 30 = ctrl2.Left And triangle34_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's g number is kept in chiffre3g and later
                                        ' paired with this piece's chiffre1d = 8 in row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the snap. The piece returns to the
                                        ' position of triangle34_2, is enabled again so it can be
                                        ' dragged once more, and the handler exits before any
                                        ' window opens.
                                        triangle34_3.Top = triangle34_2.Top
                                        triangle34_3.Left = triangle34_2.Left
                                        triangle34_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '----------------------------------------------------haut baseconnue
        If trg1 = 1 Then
            ' Exact-position scan for a placed piece one row below. Its Top must equal this
            ' piece's Top + 53 and its Left must be the same; for example, a piece at Top 100
            ' matches a neighbour at Top 153.
            For f = 1 To 61
                For g = 2 To 6 Step +2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The h side of the lower neighbour is the one facing this piece's
                                ' bottom, and it must carry code 3 or 4.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle34_3.Top + 53 = ctrl3.Top And triangle34_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' The lower neighbour's number is kept for row 3, paired
                                        ' with this piece's chiffre1b = 3.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle34_3.Top = triangle34_2.Top
                                        triangle34_3.Left = triangle34_2.Left
                                        triangle34_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Rejects a drop that lands exactly on another placed piece. The scan covers the
        ' odd-numbered names (M = 1, 3, 5), and the name test keeps the piece from matching
        ' itself. A hit re-enables the piece, returns it to the position of triangle34_2 and ends
        ' the handler, so the window and counter steps after this scan are never reached.
        For h = 1 To 61
            For i = 1 To 5 Step +2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Only an exact Top and Left count as a clash; a piece even one pixel
                            ' off is not caught here.
                            If triangle34_3.Top = ctrl4.Top And triangle34_3.Left = ctrl4.Left And ctrl4.Name <> "triangle34_3" Then
                                triangle34_3.Enabled = True
                                triangle34_3.Top = triangle34_2.Top
                                triangle34_3.Left = triangle34_2.Left
                                triangle34_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '----------------------------------------------------------------------------------------------fin base connue
        If trg1 = 1 Then
            ' A new calculseul window is created and shown for each fitting drop, then its labels
            ' are filled. Row 1 (chiffre1, signe1, chiffre2) always gets the anchor pair; rows 2
            ' and 3 are filled only when their flag is set.
            Dim calcul1 As New calculseul()
            calcul1.Show()
            ' operation selects the exercise: 1 adds, 2 subtracts, 3 multiplies and 4 divides. For
            ' any other value no row-1 label is written.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, which keeps the result from going
                ' below zero. For example, chiffre2d = 5 and chiffre1g = 2 show 5 - 2. Equal
                ' values fall to the Else branch and show the same pair.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd lies in [0, 2); Int gives 0 or 1, and
                ' adding 1 gives mul = 1 or 2. For example, Rnd = 0.73 gives Int(1.46) + 1 = 2,
                ' which puts chiffre1g first. Randomize reseeds from the system timer before each
                ' draw.
                Randomize()
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction; for example, 8 and 2
                ' show 8 : 2.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"

            End If
            ' Row 2 pairs the right-hand neighbour's g number with this piece's d number, using
            ' the same ordering per operation as row 1.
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
                    ' Each row draws its own mul, so the factor order in one row does not depend
                    ' on another row.
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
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
            ' Row 3 pairs the lower neighbour's number chiffre4h with this piece's b number, using
            ' the same ordering rules.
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
                    mul = CInt(Int((2 * Rnd()) + 1))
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
            ' Rows without a matching neighbour are filled with "/" and their result box is
            ' disabled, so only rows that were built can take an answer.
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
            ' The total box is disabled only when neither row 2 nor row 3 exists, leaving a single
            ' row to answer.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the operand labels of each built row get nombrechiffre
            ' and " x" in front. For example, nombrechiffre = 3 puts "3 x" in m1 and m2, and in m3
            ' to m6 only for the rows that exist.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = CStr(nombrechiffre) & " x"
                calcul1.m2.Text = CStr(nombrechiffre) & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = CStr(nombrechiffre) & " x"
                    calcul1.m4.Text = CStr(nombrechiffre) & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = CStr(nombrechiffre) & " x"
                    calcul1.m6.Text = CStr(nombrechiffre) & " x"
                End If
            End If
        End If
        '-----------------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------------------si la base est absente
        '-----------------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------------- gauche base absente
        If trg1 = 0 Then
            ' Reached only when no right-side anchor fitted. The same even-numbered scan now looks
            ' for a neighbour this piece can sit to the left of: within 10 pixels of ctrl.Left -
            ' 30 at the neighbour's Top, with the neighbour's g side coded 1 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step +2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, a neighbour at Left 200, Top 100 and a drop at Left
                                ' 165, Top 108 give 165 - 170 = -5 and 8, so the piece snaps to
                                ' Left 170, Top 100.
                                If triangle34_3.Top - ctrl.Top <= 10 And triangle34_3.Top - ctrl.Top >= -10 And triangle34_3.Left - (ctrl.Left - 30) <= 10 And triangle34_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g receives the neighbour's g number for row 1.
                                        ' gauche is set to 1 only in this anchor case, and this
                                        ' handler does not read it.
                                        chiffre2g = chiffreg
                                        triangle34_3.Top = ctrl.Top
                                        triangle34_3.Left = ctrl.Left - 30
                                        triangle34_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle34_3.Top = triangle34_2.Top
                                        triangle34_3.Left = triangle34_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the anchor on the right, the second scan looks one column to the left, where
            ' the neighbour's Left equals this Left - 30. It reads the neighbour's d side with
            ' codes 2 or 4 and stores its number in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step +2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle34_3.Left - 30 = ctrl2.Left And triangle34_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle34_3.Top = triangle34_2.Top
                                            triangle34_3.Left = triangle34_2.Left
                                            triangle34_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '----------------------------------------------------------------------------------------------- haut base absente 
            If trg2 = 1 Then
                ' Check for a lower neighbour in this case, with the same rule as the first case:
                ' Top + 53 equal, same Left, codes 3 or 4, number stored in chiffre4h.
                For f = 1 To 61
                    For g = 2 To 6 Step +2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle34_3.Top + 53 = ctrl3.Top And triangle34_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle34_3.Top = triangle34_2.Top
                                            triangle34_3.Left = triangle34_2.Left
                                            triangle34_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap rejection, as in the first case. It runs before the window, so a clash ends
            ' the handler without a window or a count.
            For h = 1 To 61
                For i = 1 To 5 Step +2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_3.Top = ctrl4.Top And triangle34_3.Left = ctrl4.Left And ctrl4.Name <> "triangle34_3" Then
                                    triangle34_3.Enabled = True
                                    triangle34_3.Top = triangle34_2.Top
                                    triangle34_3.Left = triangle34_2.Left
                                    triangle34_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '----------------------------------------------------------------------------------------------- base absente continue
            If trg2 = 1 Then
                ' Row 1 here pairs the neighbour's g number with this piece's d number 8, because
                ' the piece touches the neighbour with its right side. For example, chiffre2g = 4
                ' with operation 2 fails 4 > 8 and shows 8 - 4.
                Dim calcul2 As New calculseul()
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
                    mul = CInt(Int((2 * Rnd()) + 1))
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
                ' Row 2 pairs the left neighbour's d number chiffre3d with this piece's g number
                ' 2.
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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
                ' Row 3 reuses chiffre4h and chiffre1b in the same way as in the first window.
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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
                ' trd2 and trh2 decide which rows of calcul2 get "/" and a disabled result box,
                ' and whether the total is disabled.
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
                ' Multiple labels follow the same rule as in the first window, keyed on the flags
                ' of this case.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = CStr(nombrechiffre) & " x"
                    calcul2.m2.Text = CStr(nombrechiffre) & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = CStr(nombrechiffre) & " x"
                        calcul2.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = CStr(nombrechiffre) & " x"
                        calcul2.m6.Text = CStr(nombrechiffre) & " x"
                    End If
                End If
            End If
        End If
        '-----------------------------------------------------------------------------------------------
        '--si la base est absente est gauche-------------------------------------------------------------
        '-----------------------------------------------------------------------------------------------
        '---------haut base absente
        If trg1 = 0 And trg2 = 0 Then
            ' Reached only when neither side anchor fitted. The piece is now tested as sitting one
            ' row above a placed even-numbered piece.
            For a = 1 To 61
                For b = 2 To 6 Step +2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top - ctrl.Top + 53 is the vertical offset from the slot at
                                ' ctrl.Top - 53, and Left must be within 10 pixels of ctrl.Left.
                                ' For example, a neighbour at Top 300, Left 120 and a drop at Top
                                ' 250, Left 125 give 250 - 300 + 53 = 3 and 5, so the piece snaps
                                ' to Top 247, Left 120.
                                If triangle34_3.Top - ctrl.Top + 53 <= 10 And triangle34_3.Top - ctrl.Top + 53 >= -10 And triangle34_3.Left - ctrl.Left <= 10 And triangle34_3.Left - ctrl.Left >= -10 Then
                                    ' The anchor's h side must carry code 3 or 4. Its number goes
                                    ' to chiffre2h for row 1, paired with this piece's b number 3.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle34_3.Top = ctrl.Top - 53
                                        triangle34_3.Left = ctrl.Left
                                        triangle34_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle34_3.Top = triangle34_2.Top
                                        triangle34_3.Left = triangle34_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '----------------------------trg3=1 suite
            If trg3 = 1 Then
                ' With the piece above its anchor, this scan looks one column to the left at the
                ' same Top and needs the neighbour's d side coded 2 or 4. A match sets trd3 and
                ' stores chiffre3d for row 2.
                For c = 1 To 61
                    For d = 2 To 6 Step +2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle34_3.Left - 30 = ctrl2.Left And triangle34_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle34_3.Top = triangle34_2.Top
                                            triangle34_3.Left = triangle34_2.Left
                                            triangle34_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A further scan looks one column to the right at the same Top and tests the
            ' neighbour's g side against codes 1 or 4. A match also sets trd3, the flag that
            ' builds row 2 of calcul3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step +2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle34_3.Left + 30 = ctrl3.Left And triangle34_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle34_3.Top = triangle34_2.Top
                                            triangle34_3.Left = triangle34_2.Left
                                            triangle34_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap rejection for this case. It runs before calcul3 is created, so a clash
            ' leaves no window open.
            For h = 1 To 61
                For i = 1 To 5 Step +2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_3.Top = ctrl4.Top And triangle34_3.Left = ctrl4.Left And ctrl4.Name <> "triangle34_3" Then
                                    triangle34_3.Enabled = True
                                    triangle34_3.Top = triangle34_2.Top
                                    triangle34_3.Left = triangle34_2.Left
                                    triangle34_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '-----------------------------------------------------trg3 = 1 suite suite
            If trg3 = 1 Then
                ' Row 1 of calcul3 pairs the anchor's number chiffre2h with this piece's b number
                ' 3. For example, chiffre2h = 9 with operation 4 shows 9 : 3.
                Dim calcul3 As New calculseul()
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
                    mul = CInt(Int((2 * Rnd()) + 1))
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
                ' Row 2 pairs chiffre3d with this piece's g number 2, using the same ordering
                ' rules.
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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
                ' Row 3 uses the same pair as in the other windows, chiffre4h with chiffre1b, and
                ' is built only when trh3 is 1.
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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
                ' Rows of calcul3 whose flag is 0 get "/" and a disabled result box, as in the
                ' other windows.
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
                ' Multiple labels for calcul3 follow trd3 and trh3 in the same way.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = CStr(nombrechiffre) & " x"
                    calcul3.m2.Text = CStr(nombrechiffre) & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = CStr(nombrechiffre) & " x"
                        calcul3.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = CStr(nombrechiffre) & " x"
                        calcul3.m6.Text = CStr(nombrechiffre) & " x"
                    End If
                End If
            End If
        End If
        ' The counter rises once for each drop that snapped to an anchor, whichever case it was.
        ' Drops that ended early through Exit Sub never reach this point and are not counted.
        ' compteur shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CStr(compteurtriangle)
        End If
        ' With no anchor in any case, the piece goes back to the position of triangle34_2. It was
        ' never disabled on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle34_3.Top = triangle34_2.Top
            triangle34_3.Left = triangle34_2.Left
        End If

    End Sub

End Class
