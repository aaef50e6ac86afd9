' Handles the release of the draggable piece triangle2_5 on Panel1. On release it tries to snap
' the piece next to a piece already placed, checks through couleur_triangle that the touching
' edges match, and on success opens a calculseul window with one sum per matched edge pair and
' raises the placed-piece counter. Three placements are tried in a fixed order: 30 px right of an
' anchor, 30 px left of it, then 53 px above it. Only the first placement that finds an anchor
' goes on. Any mismatch or occupied spot sends the piece back to triangle2_2's position and leaves
' the handler early. Data moves through variables declared outside this handler: couleur1 and
' chiffre are set before couleur_triangle and chiffrage are called, and couleur, chiffred,
' chiffreg and chiffreh are read right after, so each set-then-call-then-read sequence must keep
' its order.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every button except the right one runs the full placement logic below, and all nine tr*
    ''' flags are cleared first, so one drop's matches never carry into the next. The chiffre2*,
    ''' chiffre3* and chiffre4* values are not cleared, though; they are only written when a match
    ''' happens.
    ''' </summary>
    Private Sub triangle2_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_5.MouseUpEvent
        ' Right button (2) hides this piece and shows triangle2_6 in front of it instead. The rest
        ' of the handler does not run on triangle2_5.
        If e.button = 2 Then
            triangle2_5.Visible = False
            triangle2_6.Visible = True
            ' BringToFront raises triangle2_6 to the top of Panel1's z-order, so no placed piece
            ' that overlaps it hides it.
            triangle2_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button (1) clears _mouseDown. A release of any other button except 2 still
        ' falls through to the placement code with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Three flags per attempt. trg* marks that the piece snapped to an anchor, trd* that a
        ' side neighbour matched, and trh* that a neighbour 53 px below matched. The window code
        ' uses them to choose which of its three rows to fill and which to blank with "/".
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own values, one per edge. Each goes into a sum with the value read from a
        ' neighbour's touching edge: chiffre1g pairs with a neighbour's d entry, chiffre1d with a
        ' g entry, and chiffre1b with an h entry, in every attempt below.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1b = 8
        ' Only one of these windows can be made per call, because attempt 2 runs only when attempt
        ' 1 found no anchor, and attempt 3 only when neither did.
        Dim calerreur As calculseul
        Dim calerreur2 As calculseul
        Dim calerreur3 As calculseul
        ' Attempt 1 looks for an anchor this piece can sit 30 px to the right of. Names tried are
        ' triangle1_2 through triangle61_6 with suffix 2, 4 or 6 only. Because of that,
        ' triangle2_5 itself (suffix 5) is never a candidate.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each name is found by scanning every control in Panel1, so one search block
                ' makes 61 × 3 full passes over the panel. A name with no control simply never
                ' matches.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a piece as placed; this handler disables
                        ' triangle2_5 the same way when it snaps. An anchor must also have its Top
                        ' above socle1.Top minus one triangle1_1 height. Neighbour searches
                        ' further down do not apply that limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character prefix "triangle", and 12
                            ' is only an upper bound on length. So triangle3_4 gives couleur1 =
                            ' "coul3_4d", the d entry of that piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' A ±10 px window on both axes around the spot 30 px right of the
                            ' anchor. Example: anchor at Left 100, Top 200 and a drop at Left 137,
                            ' Top 195 give offsets 7 and −5, so the piece snaps to Left 130, Top
                            ' 200. A drop at Left 145 (offset 15) is not considered.
                            If triangle2_5.Top - ctrl.Top <= 10 And triangle2_5.Top - ctrl.Top >= -10 And triangle2_5.Left - (ctrl.Left + 30) <= 10 And triangle2_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour 4 is accepted here next to 2, and next to 1 and 3 in the
                                ' other checks, so an edge coloured 4 fits any side. Any other
                                ' colour rejects the whole drop at once, even if another anchor
                                ' later in the scan would have fit.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffred is read right after chiffrage runs on the anchor's
                                    ' d name and kept as chiffre2d. It becomes the first operand
                                    ' of row 1, paired with chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping moves the piece exactly onto the grid spot. That
                                    ' lets the neighbour and occupancy checks below compare
                                    ' positions with = instead of a tolerance.
                                    triangle2_5.Top = ctrl.Top
                                    triangle2_5.Left = ctrl.Left + 30
                                    ' The scan does not stop here. A later anchor that is also
                                    ' within range can overwrite the position and chiffre2d before
                                    ' the loops end.
                                    triangle2_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle2_2's current position is the return spot for every
                                    ' rejected drop in this handler.
                                    triangle2_5.Top = triangle2_2.Top
                                    triangle2_5.Left = triangle2_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-side neighbour: a placed piece exactly 30 px right of the snapped spot, at the
        ' same Top. Its g entry must be 1 or 4. On a mismatch the snap is undone, the piece is
        ' enabled again so it can be dragged, and the handler leaves.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Same name-to-key rule as above, but with the g suffix:
                                ' triangle4_2 becomes "coul4_2g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle2_5.Left + 30 = ctrl2.Left And triangle2_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes row 2's first operand, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle2_5.Top = triangle2_2.Top
                                        triangle2_5.Left = triangle2_2.Left
                                        triangle2_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Lower neighbour: a placed piece exactly 53 px lower at the same Left. Its h entry must
        ' be 3 or 4, and it supplies chiffre4h for row 3, paired with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' 53 is the vertical step between rows of pieces, the same offset
                                ' used by attempt 3's snap. Example: snapped Top 200 looks for a
                                ' neighbour at Top 253.
                                If triangle2_5.Top + 53 = ctrl3.Top And triangle2_5.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle2_5.Top = triangle2_2.Top
                                        triangle2_5.Left = triangle2_2.Left
                                        triangle2_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Occupancy check over placed controls with suffix 1, 3 or 5. If one of them sits at
        ' exactly this position, the drop is undone. It runs even when no anchor was found, and
        ' then it compares the raw drop position. It comes after the neighbour checks, so their
        ' stored values stay set, but no window opens and the counter does not move.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test leaves out the piece itself. After a snap it is
                            ' disabled too, and it would otherwise always match its own position.
                            If triangle2_5.Top = ctrl4.Top And triangle2_5.Left = ctrl4.Left And ctrl4.Name <> "triangle2_5" Then
                                ' Enabled is set back to True so a piece that had snapped can be
                                ' dragged again; setting it twice has no further effect.
                                triangle2_5.Enabled = True
                                triangle2_5.Top = triangle2_2.Top
                                triangle2_5.Left = triangle2_2.Left
                                triangle2_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Window for attempt 1. Boxes chiffre1/chiffre2 with signe1 form row 1, chiffre3/chiffre4
        ' with signe2 row 2, and chiffre5/chiffre6 with signe3 row 3. operation picks the sign: 1
        ' "+", 2 "-", 3 "x", 4 ":". Any other value leaves that row's boxes as they are.
        If trg1 = 1 Then
            calerreur = New calculseul
            ' Show returns at once without waiting, so the boxes below are filled while the window
            ' is already on screen. The local variable is its only reference here.
            calerreur.Show()
            If operation = 1 Then
                ' For addition the neighbour's value always comes first; order does not change the
                ' sum.
                calerreur.chiffre1.Text = chiffre2d
                calerreur.chiffre2.Text = chiffre1g
                calerreur.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so 3 and 2 give "3 - 2" and 1 and 2
                ' give "2 - 1". Equal values take the Else branch, which gives the same text.
                If chiffre2d > chiffre1g Then
                    calerreur.chiffre1.Text = chiffre2d
                    calerreur.chiffre2.Text = chiffre1g
                Else
                    calerreur.chiffre1.Text = chiffre1g
                    calerreur.chiffre2.Text = chiffre2d
                End If
                calerreur.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd() lies in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal chance.
                ' Randomize reseeds from the system timer before each draw, and the result picks
                ' which operand of the product is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calerreur.chiffre1.Text = chiffre2d
                    calerreur.chiffre2.Text = chiffre1g
                Else
                    calerreur.chiffre1.Text = chiffre1g
                    calerreur.chiffre2.Text = chiffre2d
                End If
                calerreur.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction. Only the order is
                ' chosen here.
                If chiffre2d > chiffre1g Then
                    calerreur.chiffre1.Text = chiffre2d
                    calerreur.chiffre2.Text = chiffre1g
                Else
                    calerreur.chiffre1.Text = chiffre1g
                    calerreur.chiffre2.Text = chiffre2d
                End If
                calerreur.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-side neighbour matched. Otherwise the trd1 = 0
            ' block below blanks it.
            If trd1 = 1 Then
                If operation = 1 Then
                    calerreur.chiffre3.Text = chiffre3g
                    calerreur.chiffre4.Text = chiffre1d
                    calerreur.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calerreur.chiffre3.Text = chiffre3g
                        calerreur.chiffre4.Text = chiffre1d
                    Else
                        calerreur.chiffre3.Text = chiffre1d
                        calerreur.chiffre4.Text = chiffre3g
                    End If
                    calerreur.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calerreur.chiffre3.Text = chiffre3g
                        calerreur.chiffre4.Text = chiffre1d
                    Else
                        calerreur.chiffre3.Text = chiffre1d
                        calerreur.chiffre4.Text = chiffre3g
                    End If
                    calerreur.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calerreur.chiffre3.Text = chiffre3g
                        calerreur.chiffre4.Text = chiffre1d
                    Else
                        calerreur.chiffre3.Text = chiffre1d
                        calerreur.chiffre4.Text = chiffre3g
                    End If
                    calerreur.signe2.Text = ":"
                End If
            End If
            ' Row 3 comes from the lower neighbour, with the same per-operation ordering as rows 1
            ' and 2.
            If trh1 = 1 Then
                If operation = 1 Then
                    calerreur.chiffre5.Text = chiffre4h
                    calerreur.chiffre6.Text = chiffre1b
                    calerreur.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calerreur.chiffre5.Text = chiffre4h
                        calerreur.chiffre6.Text = chiffre1b
                    Else
                        calerreur.chiffre5.Text = chiffre1b
                        calerreur.chiffre6.Text = chiffre4h
                    End If
                    calerreur.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calerreur.chiffre5.Text = chiffre4h
                        calerreur.chiffre6.Text = chiffre1b
                    Else
                        calerreur.chiffre5.Text = chiffre1b
                        calerreur.chiffre6.Text = chiffre4h
                    End If
                    calerreur.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calerreur.chiffre5.Text = chiffre4h
                        calerreur.chiffre6.Text = chiffre1b
                    Else
                        calerreur.chiffre5.Text = chiffre1b
                        calerreur.chiffre6.Text = chiffre4h
                    End If
                    calerreur.signe3.Text = ":"
                End If
            End If
            ' A missing neighbour shows "/" in both operands and in its result box. That result
            ' box is also disabled, so nothing can be typed into it.
            If trd1 = 0 Then
                calerreur.chiffre3.Text = "/"
                calerreur.chiffre4.Text = "/"
                calerreur.resultat2.Text = "/"
                calerreur.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calerreur.chiffre5.Text = "/"
                calerreur.chiffre6.Text = "/"
                calerreur.resultat3.Text = "/"
                calerreur.resultat3.Enabled = False
            End If
            ' When only row 1 exists, the total box is blanked and disabled as well. It stays
            ' usable whenever at least one extra row is present.
            If trd1 = 0 And trh1 = 0 Then
                calerreur.total.Text = "/"
                calerreur.total.Enabled = False
            End If
            ' With chiffremultiple at 1, each present row's two operand labels get nombrechiffre
            ' followed by " x"; for example, 3 gives "3 x". Rows blanked above get no label.
            If chiffremultiple = 1 Then
                calerreur.m1.Text = nombrechiffre & " x"
                calerreur.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calerreur.m3.Text = nombrechiffre & " x"
                    calerreur.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calerreur.m5.Text = nombrechiffre & " x"
                    calerreur.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Attempt 2 runs only when attempt 1 found no anchor. The piece sits 30 px left of the
        ' anchor, so the anchor's g entry is checked, must be 1 or 4, and supplies chiffre2g.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 100 puts the snap point at 70. A drop at
                                ' Left 62 gives an offset of −8 and snaps there; a drop at Left 85
                                ' gives 15 and is not considered.
                                If triangle2_5.Top - ctrl.Top <= 10 And triangle2_5.Top - ctrl.Top >= -10 And triangle2_5.Left - (ctrl.Left - 30) <= 10 And triangle2_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle2_5.Top = ctrl.Top
                                        triangle2_5.Left = ctrl.Left - 30
                                        triangle2_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this attempt, and this
                                        ' handler never clears it.
                                        gauche = 1
                                    Else
                                        triangle2_5.Top = triangle2_2.Top
                                        triangle2_5.Left = triangle2_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-side neighbour for attempt 2: a placed piece exactly 30 px left of the snapped
            ' spot. Its d entry must be 2 or 4, and it gives chiffre3d for row 2, paired with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle2_5.Left - 30 = ctrl2.Left And triangle2_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle2_5.Top = triangle2_2.Top
                                            triangle2_5.Left = triangle2_2.Left
                                            triangle2_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same lower-neighbour check as in attempt 1, recorded in trh2 and again writing
            ' chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle2_5.Top + 53 = ctrl3.Top And triangle2_5.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle2_5.Top = triangle2_2.Top
                                            triangle2_5.Left = triangle2_2.Left
                                            triangle2_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same occupancy check as after attempt 1. It must run before the window below is
            ' created, so a rejected drop opens nothing.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_5.Top = ctrl4.Top And triangle2_5.Left = ctrl4.Left And ctrl4.Name <> "triangle2_5" Then
                                    triangle2_5.Enabled = True
                                    triangle2_5.Top = triangle2_2.Top
                                    triangle2_5.Left = triangle2_2.Left
                                    triangle2_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for attempt 2, built like the first. Row 1 pairs chiffre2g with chiffre1d,
            ' row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                calerreur2 = New calculseul
                calerreur2.Show()
                If operation = 1 Then
                    ' The anchor's value leads in the sum, as in attempt 1.
                    calerreur2.chiffre1.Text = chiffre2g
                    calerreur2.chiffre2.Text = chiffre1d
                    calerreur2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calerreur2.chiffre1.Text = chiffre2g
                        calerreur2.chiffre2.Text = chiffre1d
                    Else
                        calerreur2.chiffre1.Text = chiffre1d
                        calerreur2.chiffre2.Text = chiffre2g
                    End If
                    calerreur2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calerreur2.chiffre1.Text = chiffre2g
                        calerreur2.chiffre2.Text = chiffre1d
                    Else
                        calerreur2.chiffre1.Text = chiffre1d
                        calerreur2.chiffre2.Text = chiffre2g
                    End If
                    calerreur2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calerreur2.chiffre1.Text = chiffre2g
                        calerreur2.chiffre2.Text = chiffre1d
                    Else
                        calerreur2.chiffre1.Text = chiffre1d
                        calerreur2.chiffre2.Text = chiffre2g
                    End If
                    calerreur2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calerreur2.chiffre3.Text = chiffre3d
                        calerreur2.chiffre4.Text = chiffre1g
                        calerreur2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calerreur2.chiffre3.Text = chiffre3d
                            calerreur2.chiffre4.Text = chiffre1g
                        Else
                            calerreur2.chiffre3.Text = chiffre1g
                            calerreur2.chiffre4.Text = chiffre3d
                        End If
                        calerreur2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calerreur2.chiffre3.Text = chiffre3d
                            calerreur2.chiffre4.Text = chiffre1g
                        Else
                            calerreur2.chiffre3.Text = chiffre1g
                            calerreur2.chiffre4.Text = chiffre3d
                        End If
                        calerreur2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calerreur2.chiffre3.Text = chiffre3d
                            calerreur2.chiffre4.Text = chiffre1g
                        Else
                            calerreur2.chiffre3.Text = chiffre1g
                            calerreur2.chiffre4.Text = chiffre3d
                        End If
                        calerreur2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calerreur2.chiffre5.Text = chiffre4h
                        calerreur2.chiffre6.Text = chiffre1b
                        calerreur2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calerreur2.chiffre5.Text = chiffre4h
                            calerreur2.chiffre6.Text = chiffre1b
                        Else
                            calerreur2.chiffre5.Text = chiffre1b
                            calerreur2.chiffre6.Text = chiffre4h
                        End If
                        calerreur2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calerreur2.chiffre5.Text = chiffre4h
                            calerreur2.chiffre6.Text = chiffre1b
                        Else
                            calerreur2.chiffre5.Text = chiffre1b
                            calerreur2.chiffre6.Text = chiffre4h
                        End If
                        calerreur2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calerreur2.chiffre5.Text = chiffre4h
                            calerreur2.chiffre6.Text = chiffre1b
                        Else
                            calerreur2.chiffre5.Text = chiffre1b
                            calerreur2.chiffre6.Text = chiffre4h
                        End If
                        calerreur2.signe3.Text = ":"
                    End If
                End If
                ' Blanking rules are the same as for the first window, driven by trd2 and trh2.
                If trd2 = 0 Then
                    calerreur2.chiffre3.Text = "/"
                    calerreur2.chiffre4.Text = "/"
                    calerreur2.resultat2.Text = "/"
                    calerreur2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calerreur2.chiffre5.Text = "/"
                    calerreur2.chiffre6.Text = "/"
                    calerreur2.resultat3.Text = "/"
                    calerreur2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calerreur2.total.Text = "/"
                    calerreur2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calerreur2.m1.Text = nombrechiffre & " x"
                    calerreur2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calerreur2.m3.Text = nombrechiffre & " x"
                        calerreur2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calerreur2.m5.Text = nombrechiffre & " x"
                        calerreur2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Attempt 3 runs only when neither side placement found an anchor. The piece sits 53 px
        ' above the anchor, and the anchor's h entry must be 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top − anchor.Top + 53 within ±10 means Top is within 10 px of
                                ' anchor.Top − 53. Example: anchor Top 300 and drop Top 250 give
                                ' 3, so the piece snaps to Top 247 at the anchor's Left. A drop at
                                ' Top 270 gives 23 and is not considered.
                                If triangle2_5.Top - ctrl.Top + 53 <= 10 And triangle2_5.Top - ctrl.Top + 53 >= -10 And triangle2_5.Left - ctrl.Left <= 10 And triangle2_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is row 1's first operand in this window,
                                        ' paired with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle2_5.Top = ctrl.Top - 53
                                        triangle2_5.Left = ctrl.Left
                                        triangle2_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle2_5.Top = triangle2_2.Top
                                        triangle2_5.Left = triangle2_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours of the raised piece: first one exactly 30 px left, whose d entry
            ' must be 2 or 4 and which gives chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle2_5.Left - 30 = ctrl2.Left And triangle2_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle2_5.Top = triangle2_2.Top
                                            triangle2_5.Left = triangle2_2.Left
                                            triangle2_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Then one exactly 30 px right, whose g entry must be 1 or 4 and which gives
            ' chiffre3g. A match also sets trd3, and a mismatch undoes the placement even if the
            ' left neighbour matched.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle2_5.Left + 30 = ctrl3.Left And triangle2_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle2_5.Top = triangle2_2.Top
                                            triangle2_5.Left = triangle2_2.Left
                                            triangle2_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same occupancy check as in the earlier attempts, placed before the window so a
            ' rejected drop opens nothing.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_5.Top = ctrl4.Top And triangle2_5.Left = ctrl4.Left And ctrl4.Name <> "triangle2_5" Then
                                    triangle2_5.Enabled = True
                                    triangle2_5.Top = triangle2_2.Top
                                    triangle2_5.Left = triangle2_2.Left
                                    triangle2_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for attempt 3. Row 1 pairs chiffre2h with chiffre1b, row 2 pairs chiffre3d
            ' with chiffre1g when trd3 is set, and row 3 depends on trh3.
            If trg3 = 1 Then
                calerreur3 = New calculseul
                calerreur3.Show()
                If operation = 1 Then
                    calerreur3.chiffre1.Text = chiffre2h
                    calerreur3.chiffre2.Text = chiffre1b
                    calerreur3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calerreur3.chiffre1.Text = chiffre2h
                        calerreur3.chiffre2.Text = chiffre1b
                    Else
                        calerreur3.chiffre1.Text = chiffre1b
                        calerreur3.chiffre2.Text = chiffre2h
                    End If
                    calerreur3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calerreur3.chiffre1.Text = chiffre2h
                        calerreur3.chiffre2.Text = chiffre1b
                    Else
                        calerreur3.chiffre1.Text = chiffre1b
                        calerreur3.chiffre2.Text = chiffre2h
                    End If
                    calerreur3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calerreur3.chiffre1.Text = chiffre2h
                        calerreur3.chiffre2.Text = chiffre1b
                    Else
                        calerreur3.chiffre1.Text = chiffre1b
                        calerreur3.chiffre2.Text = chiffre2h
                    End If
                    calerreur3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calerreur3.chiffre3.Text = chiffre3d
                        calerreur3.chiffre4.Text = chiffre1g
                        calerreur3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calerreur3.chiffre3.Text = chiffre3d
                            calerreur3.chiffre4.Text = chiffre1g
                        Else
                            calerreur3.chiffre3.Text = chiffre1g
                            calerreur3.chiffre4.Text = chiffre3d
                        End If
                        calerreur3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calerreur3.chiffre3.Text = chiffre3d
                            calerreur3.chiffre4.Text = chiffre1g
                        Else
                            calerreur3.chiffre3.Text = chiffre1g
                            calerreur3.chiffre4.Text = chiffre3d
                        End If
                        calerreur3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calerreur3.chiffre3.Text = chiffre3d
                            calerreur3.chiffre4.Text = chiffre1g
                        Else
                            calerreur3.chiffre3.Text = chiffre1g
                            calerreur3.chiffre4.Text = chiffre3d
                        End If
                        calerreur3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calerreur3.chiffre5.Text = chiffre4h
                        calerreur3.chiffre6.Text = chiffre1b
                        calerreur3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calerreur3.chiffre5.Text = chiffre4h
                            calerreur3.chiffre6.Text = chiffre1b
                        Else
                            calerreur3.chiffre5.Text = chiffre1b
                            calerreur3.chiffre6.Text = chiffre4h
                        End If
                        calerreur3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calerreur3.chiffre5.Text = chiffre4h
                            calerreur3.chiffre6.Text = chiffre1b
                        Else
                            calerreur3.chiffre5.Text = chiffre1b
                            calerreur3.chiffre6.Text = chiffre4h
                        End If
                        calerreur3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calerreur3.chiffre5.Text = chiffre4h
                            calerreur3.chiffre6.Text = chiffre1b
                        Else
                            calerreur3.chiffre5.Text = chiffre1b
                            calerreur3.chiffre6.Text = chiffre4h
                        End If
                        calerreur3.signe3.Text = ":"
                    End If
                End If
                ' Blanking rules are the same as for the other windows, using trd3 and trh3.
                If trd3 = 0 Then
                    calerreur3.chiffre3.Text = "/"
                    calerreur3.chiffre4.Text = "/"
                    calerreur3.resultat2.Text = "/"
                    calerreur3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calerreur3.chiffre5.Text = "/"
                    calerreur3.chiffre6.Text = "/"
                    calerreur3.resultat3.Text = "/"
                    calerreur3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calerreur3.total.Text = "/"
                    calerreur3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calerreur3.m1.Text = nombrechiffre & " x"
                    calerreur3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calerreur3.m3.Text = nombrechiffre & " x"
                        calerreur3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calerreur3.m5.Text = nombrechiffre & " x"
                        calerreur3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No anchor in any attempt: the piece goes back to triangle2_2's spot and stays enabled,
        ' so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle2_5.Top = triangle2_2.Top
            triangle2_5.Left = triangle2_2.Left
        End If
        ' Counts one placement per successful drop. compteurtriangle is never reset here, so
        ' compteur shows a running total across drops.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
