' Handles the release of the draggable picture triangle31_6 on Panel1. A right click swaps it for
' triangle31_1; any other release tries to snap it beside a piece already placed, where placed
' means disabled, and checks that the touching edges match by colour. It tries three attachments
' in order: to the right of a placed piece, to its left, then below it. Each later attempt runs
' only if the earlier ones did not snap, and each snap also checks the other two sides for exact
' neighbours. Lookups go through shared fields: a key is stored in couleur1 or chiffre,
' couleur_triangle or chiffrage is called, and couleur, chiffred, chiffreg or chiffreb is read
' back. A snap opens a calculseul form with one row per matched edge and bumps the counter, while
' a mismatch or overlap sends the piece back to triangle31_1's position.
Imports AxTransPicture

Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' For any button other than the right one, every path ends with the piece either snapped and
    ''' disabled, or moved back to triangle31_1's Top and Left.
    ''' </summary>
    Private Sub triangle31_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_6.MouseUpEvent
        ' Button 2 is the right mouse button. The piece is swapped for triangle31_1, which is
        ' brought to the front so it is not hidden behind other pictures. The rest of the handler,
        ' including the flag reset, is skipped.
        If e.button = 2 Then
            triangle31_6.Visible = False
            triangle31_1.Visible = True
            triangle31_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Other buttons leave it as it is but still run
        ' all the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Reset the nine outcome flags. trg1, trg2 and trg3 record which of the three snap
        ' directions succeeded, and each matching trd/trh pair records whether the two further
        ' neighbours were found for that direction. They decide which calculseul rows are filled
        ' and whether the counter advances, so values from a previous drop must not survive.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the three values this piece contributes, one per edge suffix g, d and h. Each
        ' is paired in the calculator with the value of the neighbour edge it touches; for
        ' example, chiffre1g is paired with a left neighbour's d value.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1h = 2
        ' First attempt: look for a placed piece that this one sits to the right of. Candidate
        ' names run from triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5 only, 183 names
        ' in all. Each name is matched by scanning every control in Panel1, so the cost grows with
        ' both counts.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A control counts as placed when it is disabled. The height test allows
                        ' snapping only while this piece's top is more than one triangle1_1 height
                        ' above socle1's top, so lower drops find no anchor in any of the three
                        ' attempts.
                        If ctrl.Enabled = False And triangle31_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character prefix "triangle". For
                            ' triangle12_3 the key becomes coul12_3d, couleur_triangle is then
                            ' called, and its outcome is read from couleur.
                            couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Both offsets must be within 10 pixels, inclusive, of the slot 30
                            ' pixels right of the candidate at the same Top. Example: a candidate
                            ' at Left 100, Top 200 and a drop at Left 137, Top 195 give 137 - 130
                            ' = 7 and 195 - 200 = -5, so the piece snaps to Left 130, Top 200.
                            If triangle31_6.Top - ctrl.Top <= 10 And triangle31_6.Top - ctrl.Top >= -10 And (triangle31_6.Left - (ctrl.Left + 30) <= 10 And triangle31_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only colour codes 2 and 4 on the neighbour's d edge are accepted
                                ' for this side. Any other code sends the piece home and exits, so
                                ' no calculator opens and the counter stays unchanged.
                                If couleur = 2 Or couleur = 4 Then
                                    ' The neighbour's d-edge number is fetched through chiffrage
                                    ' and kept in chiffre2d, which the first calculator row pairs
                                    ' with chiffre1g.
                                    chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle31_6.Top = ctrl.Top
                                    triangle31_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed for the checks below.
                                    ' The loop is not left here, so the remaining candidates are
                                    ' still tested against the new position.
                                    triangle31_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece goes back to triangle31_1's
                                    ' position and Enabled is left as it is, unlike the neighbour
                                    ' checks below.
                                    triangle31_6.Top = triangle31_1.Top
                                    triangle31_6.Left = triangle31_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second check, run only after a right-of snap: a placed odd-suffixed piece exactly 30
        ' pixels to the right at the same Top. There is no tolerance because this piece now sits
        ' exactly on the grid slot, and that neighbour's g edge must have colour 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle31_6.Left + 30 = ctrl2.Left And triangle31_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second calculator row, paired with
                                        ' this piece's chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here must also re-enable the piece, because
                                        ' the snap above disabled it. Otherwise it would stay
                                        ' marked as placed while sitting at the home position.
                                        triangle31_6.Top = triangle31_1.Top
                                        triangle31_6.Left = triangle31_1.Left
                                        triangle31_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third check: a placed piece exactly 53 pixels above at the same Left, whose b edge must
        ' have colour 3 or 4. Its number goes to chiffre4b for the third row, paired with
        ' chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle31_6.Top - 53 = ctrl3.Top And triangle31_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle31_6.Top = triangle31_1.Top
                                        triangle31_6.Left = triangle31_1.Left
                                        triangle31_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap guard runs whether or not a snap happened. If the piece sits exactly on a
        ' placed even-suffixed control (2, 4 or 6), it is re-enabled, sent home and the handler
        ' exits, skipping the calculator, the later attempts and the counter. The name test is
        ' needed because triangle31_6 is itself even-suffixed and, after a snap, disabled at that
        ' same position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle31_6.Top = ctrl4.Top And triangle31_6.Left = ctrl4.Left And ctrl4.Name <> "triangle31_6" Then
                                triangle31_6.Enabled = True
                                triangle31_6.Top = triangle31_1.Top
                                triangle31_6.Left = triangle31_1.Left
                                triangle31_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Build the exercise form only for a successful right-of snap. Row 1 always uses the
        ' snapped edge; rows 2 and 3 are filled only if trd1 or trh1 was set.
        If trg1 = 1 Then
            Dim calculseul2 As New calculseul
            calculseul2.Show()

            ' operation selects the arithmetic. 1 is addition in a fixed order. 2 (subtraction)
            ' and 4 (division) put whichever value compares greater first. 3 is multiplication
            ' with a random order.
            If operation = 1 Then
                calculseul2.chiffre1.Text = chiffre2d
                calculseul2.chiffre2.Text = chiffre1g
                calculseul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with equal chance, choosing which operand is written first. Randomize
                ' reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first rule as subtraction, so for 8 and 2 the row
                ' reads 8 : 2 whichever side each value came from.
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = ":"
            End If
            ' The second row pairs the right neighbour's g value (chiffre3g) with this piece's d
            ' value (chiffre1d).
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul2.chiffre3.Text = chiffre3g
                    calculseul2.chiffre4.Text = chiffre1d
                    calculseul2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the upper neighbour's b value (chiffre4b) with this piece's
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul2.chiffre5.Text = chiffre4b
                    calculseul2.chiffre6.Text = chiffre1h
                    calculseul2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                    Else
                        calculseul2.chiffre5.Text = chiffre1h
                        calculseul2.chiffre6.Text = chiffre4b
                    End If
                    calculseul2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                    Else
                        calculseul2.chiffre5.Text = chiffre1h
                        calculseul2.chiffre6.Text = chiffre4b
                    End If
                    calculseul2.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                    Else
                        calculseul2.chiffre5.Text = chiffre1h
                        calculseul2.chiffre6.Text = chiffre4b
                    End If
                    calculseul2.signe3.Text = ":"
                End If
            End If
            ' A row with no matched neighbour shows slash placeholders, and its result box is
            ' disabled so it cannot be filled in.
            If trd1 = 0 Then
                calculseul2.chiffre3.Text = "/"
                calculseul2.chiffre4.Text = "/"
                calculseul2.resultat2.Text = "/"
                calculseul2.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul2.chiffre5.Text = "/"
                calculseul2.chiffre6.Text = "/"
                calculseul2.resultat3.Text = "/"
                calculseul2.resultat3.Enabled = False
            End If
            ' When only the first row is in use, the total field is blanked and disabled too. If
            ' at least one extra row exists, it stays active.
            If trd1 = 0 And trh1 = 0 Then
                calculseul2.total.Text = "/"
                calculseul2.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used operand label gets nombrechiffre followed by "
            ' x"; a nombrechiffre of 3 gives "3 x". Labels of unused rows keep their existing
            ' text.
            If chiffremultiple = 1 Then
                calculseul2.m1.Text = nombrechiffre & " x"
                calculseul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul2.m3.Text = nombrechiffre & " x"
                    calculseul2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul2.m5.Text = nombrechiffre & " x"
                    calculseul2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Second attempt, made only when no right-of snap happened: look for a placed piece this
        ' one sits to the left of. That piece's g edge must have colour 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle31_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target slot is 30 pixels left of the candidate at the same
                                ' Top, again with an inclusive 10-pixel tolerance. Example: a
                                ' candidate at Left 100, Top 200 and a drop at Left 62, Top 204
                                ' give 62 - 70 = -8 and 4, so the piece snaps to Left 70, Top 200.
                                If triangle31_6.Top - ctrl.Top <= 10 And triangle31_6.Top - ctrl.Top >= -10 And triangle31_6.Left - (ctrl.Left - 30) <= 10 And triangle31_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle31_6.Top = ctrl.Top
                                        triangle31_6.Left = ctrl.Left - 30
                                        triangle31_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, and nothing in this
                                        ' handler reads it.
                                        gauche = 1
                                    Else
                                        triangle31_6.Top = triangle31_1.Top
                                        triangle31_6.Left = triangle31_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Neighbours of a left-of snap are checked next. A piece exactly 30 pixels to the left
            ' supplies its d value (colour 2 or 4) into chiffre3d, and one exactly 53 pixels above
            ' supplies its b value (colour 3 or 4) into chiffre4b. Any mismatch re-enables the
            ' piece, sends it home and exits.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle31_6.Left - 30 = ctrl2.Left And triangle31_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle31_6.Top = triangle31_1.Top
                                            triangle31_6.Left = triangle31_1.Left
                                            triangle31_6.Enabled = True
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
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle31_6.Top - 53 = ctrl3.Top And triangle31_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle31_6.Top = triangle31_1.Top
                                            triangle31_6.Left = triangle31_1.Left
                                            triangle31_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard as before, now applied to the position reached by the left-of
            ' snap or to the unchanged drop position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_6.Top = ctrl4.Top And triangle31_6.Left = ctrl4.Left And ctrl4.Name <> "triangle31_6" Then
                                    triangle31_6.Enabled = True
                                    triangle31_6.Top = triangle31_1.Top
                                    triangle31_6.Left = triangle31_1.Left
                                    triangle31_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows for the left-of snap pair chiffre2g with chiffre1d, chiffre3d with chiffre1g,
            ' and chiffre4b with chiffre1h, using the same operation rules as the first branch.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows get placeholders and disabled boxes as in the first branch, here
                ' driven by trd2 and trh2.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, made only when neither horizontal snap happened: attach below a placed
        ' piece whose b edge has colour 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle31_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The slot is 53 pixels below the candidate at the same Left, with
                                ' 10 pixels of tolerance each way. Example: a candidate at Top
                                ' 200, Left 100 and a drop at Top 258, Left 95 give 258 - 200 - 53
                                ' = 5 and 95 - 100 = -5, so the piece snaps to Top 253, Left 100.
                                If triangle31_6.Top - ctrl.Top - 53 <= 10 And triangle31_6.Top - ctrl.Top - 53 >= -10 And (triangle31_6.Left - ctrl.Left <= 10 And triangle31_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle31_6.Top = ctrl.Top + 53
                                        triangle31_6.Left = ctrl.Left
                                        triangle31_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle31_6.Top = triangle31_1.Top
                                        triangle31_6.Left = triangle31_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Neighbours of a below snap sit side by side. A piece exactly 30 pixels to the left
            ' supplies its d value (colour 2 or 4) into chiffre3d, and one exactly 30 pixels to
            ' the right supplies its g value (colour 1 or 4) into chiffre4g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle31_6.Left - 30 = ctrl2.Left And triangle31_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle31_6.Top = triangle31_1.Top
                                            triangle31_6.Left = triangle31_1.Left
                                            triangle31_6.Enabled = True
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
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle31_6.Left + 30 = ctrl3.Left And triangle31_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle31_6.Top = triangle31_1.Top
                                            triangle31_6.Left = triangle31_1.Left
                                            triangle31_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard again, applied to the position reached by the below snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_6.Top = ctrl4.Top And triangle31_6.Left = ctrl4.Left And ctrl4.Name <> "triangle31_6" Then
                                    triangle31_6.Enabled = True
                                    triangle31_6.Top = triangle31_1.Top
                                    triangle31_6.Left = triangle31_1.Left
                                    triangle31_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows for the below snap pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()

                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2b
                    calculseul2.chiffre2.Text = chiffre1h
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul2.chiffre1.Text = chiffre2b
                        calculseul2.chiffre2.Text = chiffre1h
                    Else
                        calculseul2.chiffre1.Text = chiffre1h
                        calculseul2.chiffre2.Text = chiffre2b
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2b
                        calculseul2.chiffre2.Text = chiffre1h
                    Else
                        calculseul2.chiffre1.Text = chiffre1h
                        calculseul2.chiffre2.Text = chiffre2b
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul2.chiffre1.Text = chiffre2b
                        calculseul2.chiffre2.Text = chiffre1h
                    Else
                        calculseul2.chiffre1.Text = chiffre1h
                        calculseul2.chiffre2.Text = chiffre2b
                    End If
                    calculseul2.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                ' In this branch the third row uses the right neighbour's g value, not a b value
                ' as in the other two branches.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4g
                        calculseul2.chiffre6.Text = chiffre1d
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul2.chiffre5.Text = chiffre4g
                            calculseul2.chiffre6.Text = chiffre1d
                        Else
                            calculseul2.chiffre5.Text = chiffre1d
                            calculseul2.chiffre6.Text = chiffre4g
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4g
                            calculseul2.chiffre6.Text = chiffre1d
                        Else
                            calculseul2.chiffre5.Text = chiffre1d
                            calculseul2.chiffre6.Text = chiffre4g
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul2.chiffre5.Text = chiffre4g
                            calculseul2.chiffre6.Text = chiffre1d
                        Else
                            calculseul2.chiffre5.Text = chiffre1d
                            calculseul2.chiffre6.Text = chiffre4g
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped, which also covers drops too low for the height test, so the piece
        ' returns to triangle31_1's position. Enabled was never cleared on this path, so the piece
        ' can still be dragged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle31_6.Top = triangle31_1.Top
            triangle31_6.Left = triangle31_1.Left
        End If
        ' One piece is counted per successful release. Paths that exited early never reach this
        ' point, so a rejected drop leaves compteur unchanged.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
