' Handles the mouse release on the piece triangle10_5 on Panel1 and tries to lock it against a
' piece that is already placed (disabled). It makes up to three attempts in fixed order: the slot
' 30 pixels right of a neighbour, the slot 30 pixels left of one, and the slot 53 pixels above
' one. An attempt runs only if every earlier one failed to anchor, and it anchors only when the
' drop lands within ±10 pixels of the slot and the couleur test passes. After anchoring, the
' handler checks the adjacent slots by exact coordinates, rejects any overlap with odd-suffix
' pieces, and opens a calculseul window whose rows pair neighbour values with this piece's fixed
' values under the sign chosen by operation. It keeps its state in form-level fields: it sets
' couleur1 or chiffre, calls couleur_triangle or chiffrage, and then reads couleur or chiffreg,
' chiffred or chiffreh.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle10_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_5.MouseUpEvent
        ' Button 2 hides this piece and brings triangle10_6 forward in its place. The placement
        ' checks below do not run for triangle10_5.
        If e.button = 2 Then
            triangle10_5.Visible = False
            triangle10_6.Visible = True
            triangle10_6.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. A button value other than 1 or 2 skips
        ' that line but still runs every placement check below.
        If e.button = 1 Then _mouseDown = False
        ' These nine form-level flags are cleared before any check reads them. The number gives
        ' the attempt (1, 2 or 3): trg marks that the piece anchored, trd that a side neighbour
        ' matched, and trh that an h neighbour matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own three values are fixed here as 7, 2 and 3. The calculseul rows pair
        ' them with values taken from neighbours: chiffre1g and chiffre1d in rows 1 and 2, and
        ' chiffre1b in row 3.
        chiffre1g = 7
        chiffre1d = 2
        chiffre1b = 3


        'verif triangle gauche1
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only disabled pieces whose Top is more than one triangle1_1 height above
                        ' socle1's Top can serve as the first anchor. For example, with socle1.Top
                        ' 500 and a height of 50, a piece at Top 449 qualifies and one at Top 450
                        ' does not.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the "triangle" prefix and returns the
                            ' rest, so triangle12_4 gives "coul12_4d". The d suffix is used
                            ' whenever the neighbour lies to the left of this piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so the order set couleur1,
                            ' call couleur_triangle, then read couleur has to be kept.
                            Call couleur_triangle()
                            ' This is a ±10 pixel window on both axes around the slot 30 pixels
                            ' right of the neighbour. With the neighbour at Left 100, Top 200, a
                            ' drop at Left 136, Top 195 gives 6 and -5 and snaps the piece to Left
                            ' 130, Top 200. A drop at Left 141 gives 11 and is ignored.
                            If triangle10_5.Top - ctrl.Top <= 10 And triangle10_5.Top - ctrl.Top >= -10 And triangle10_5.Left - (ctrl.Left + 30) <= 10 And triangle10_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' For this side, couleur must be 3 or 4. Across the handler, 4
                                ' passes in every direction, while 1 goes only with g names, 2
                                ' only with h names and 3 only with d names.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffrage is fed the same coul name, and its result is read
                                    ' from chiffred. Copying it into chiffre2d keeps the value
                                    ' before later chiffrage calls overwrite chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is snapped to exact coordinates because the later
                                    ' neighbour and overlap checks compare positions with = and no
                                    ' tolerance. Setting Enabled to False marks the piece as
                                    ' placed, which is the same state the scans look for in other
                                    ' pieces.
                                    triangle10_5.Top = ctrl.Top
                                    triangle10_5.Left = ctrl.Left + 30
                                    triangle10_5.Enabled = False

                                    trg1 = 1

                                Else
                                    ' A neighbour within range but with the wrong couleur sends
                                    ' the piece to triangle10_2's position and ends the handler.
                                    ' In that case no calculseul window opens and compteurtriangle
                                    ' is not incremented.
                                    triangle10_5.Top = triangle10_2.Top
                                    triangle10_5.Left = triangle10_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If

                Next
            Next
        Next
        'verif triangle droite1
        If trg1 = 1 Then
            ' With the piece anchored at Left L and Top T, this looks for a disabled even-suffix
            ' piece at exactly Left L + 30 and Top T and tests its g value. Anchored at Left 130,
            ' Top 200, a piece at Left 160, Top 200 matches.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle10_5.Left + 30 = ctrl2.Left And triangle10_5.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The right neighbour's value is kept in chiffre3g for row
                                        ' 2 of the calculseul window.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' The piece was disabled when it anchored, so this
                                        ' rejection also re-enables it. Otherwise it would sit at
                                        ' triangle10_2's position still marked as placed.
                                        triangle10_5.Top = triangle10_2.Top
                                        triangle10_5.Left = triangle10_2.Left
                                        triangle10_5.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        'verif triangle haut1
        If trg1 = 1 Then
            ' This looks for a disabled piece at the same Left and exactly 53 pixels lower.
            ' Anchored at Top 200, it matches a piece at Top 253, whose h value becomes chiffre4h
            ' for row 3.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                ' The match is exact, so it works only because the anchoring step
                                ' moved the piece onto whole slot coordinates.
                                If triangle10_5.Top + 53 = ctrl3.Top And triangle10_5.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle10_5.Top = triangle10_2.Top
                                        triangle10_5.Left = triangle10_2.Left
                                        triangle10_5.Enabled = True
                                        Exit Sub
                                    End If
                                    
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If


        ' This overlap guard scans suffixes 1, 3 and 5, and that set includes triangle10_5's own
        ' name, so the name is excluded. Any disabled piece with exactly the same Top and Left
        ' sends this piece back and ends the handler. The guard runs even when trg1 is 0, so a
        ' drop exactly onto such a piece is also rejected.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            If triangle10_5.Top = ctrl4.Top And triangle10_5.Left = ctrl4.Left And ctrl4.Name <> "triangle10_5" Then
                                triangle10_5.Enabled = True
                                triangle10_5.Top = triangle10_2.Top
                                triangle10_5.Left = triangle10_2.Left
                                triangle10_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' A successful anchor opens a new calculseul window, enables Timer2 and sets valide.Text
        ' to "1". Row 1 (chiffre1, chiffre2, signe1) pairs the anchor neighbour's chiffre2d with
        ' this piece's chiffre1g.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation chooses the sign and the order of the pair. With 1 the order is fixed.
            ' With 2 and 4, whichever value compares greater goes first, so chiffre2d 4 against
            ' chiffre1g 7 shows 7 then 4. With 3 the order is random.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize with no argument reseeds from the system timer before this draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example, Rnd 0.7 gives 2.4, then 2, which puts chiffre1g first.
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
                ' This is the same larger-first rule as for operation 2, but the label shows ":"
                ' instead of "-".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 (chiffre3, chiffre4, signe2) is filled only when a right neighbour matched. It
            ' pairs chiffre3g with chiffre1d using the same per-operation ordering as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calcul.chiffre3.Text = chiffre3g
                            calcul.chiffre4.Text = chiffre1d
                        Else
                            calcul.chiffre3.Text = chiffre1d
                            calcul.chiffre4.Text = chiffre3g
                        End If
                        calcul.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            ' Each row draws its own random order, so under operation 3 rows 1, 2
                            ' and 3 can come out in different orders.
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
                        Else
                            If operation = 4 Then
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

                    End If
                End If


            End If
            ' Row 3 (chiffre5, chiffre6, signe3) is filled only when the piece below matched. It
            ' pairs chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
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

                    End If
                End If
            End If
            ' A row with no matching neighbour shows "/" in both number boxes and in its result
            ' box, and that result box is disabled.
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
            ' total is disabled only when both optional rows are missing. When only one is
            ' missing, total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of the filled rows get nombrechiffre
            ' followed by " x". m1 and m2 are set without a test because this block runs only
            ' after an anchor, so row 1 is always filled here.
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


        ' Attempt 2 runs only if attempt 1 did not anchor. It mirrors attempt 1: the slot is 30
        ' pixels left of a disabled piece, and that piece's g value is tested.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' With the neighbour at Left 100, Top 200, a drop at Left 75, Top
                                ' 204 gives 5 and 4 and snaps the piece to Left 70, Top 200.
                                If triangle10_5.Top - ctrl.Top <= 10 And triangle10_5.Top - ctrl.Top >= -10 And triangle10_5.Left - (ctrl.Left - 30) <= 10 And triangle10_5.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle10_5.Top = ctrl.Top
                                        triangle10_5.Left = ctrl.Left - 30
                                        triangle10_5.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 on this path only, and this handler
                                        ' never reads it.
                                        gauche = 1

                                    Else
                                        ' As in attempt 1, a wrong couleur within range returns
                                        ' the piece and skips the window and the counter.
                                        triangle10_5.Top = triangle10_2.Top
                                        triangle10_5.Left = triangle10_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' This is the mirrored side check. Anchored at Left 70, it looks for a disabled piece
            ' at exactly Left 40 on the same Top and stores that piece's d value in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle10_5.Left - 30 = ctrl2.Left And triangle10_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle10_5.Top = triangle10_2.Top
                                            triangle10_5.Left = triangle10_2.Left
                                            triangle10_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' This is the same check as in attempt 1, for a piece exactly 53 pixels below at the
            ' same Left, and it also writes chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle10_5.Top + 53 = ctrl3.Top And triangle10_5.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle10_5.Top = triangle10_2.Top
                                            triangle10_5.Left = triangle10_2.Left
                                            triangle10_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The overlap guard is repeated here because attempt 2 may have moved the piece to a
            ' new slot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle10_5.Top = ctrl4.Top And triangle10_5.Left = ctrl4.Left And ctrl4.Name <> "triangle10_5" Then
                                    triangle10_5.Enabled = True
                                    triangle10_5.Top = triangle10_2.Top
                                    triangle10_5.Left = triangle10_2.Left
                                    triangle10_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' In this window, row 1 pairs chiffre2g from the neighbour on the right with
            ' chiffre1d. Row 2 pairs chiffre3d with chiffre1g, which swaps the sides used in
            ' attempt 1.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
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
                    mul = Int(2 * Rnd() + 1)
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

                ' Row 2 is filled only when a left neighbour matched during attempt 2. It uses the
                ' same ordering rules as row 1.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul2.chiffre3.Text = chiffre3d
                                calcul2.chiffre4.Text = chiffre1g
                            Else
                                calcul2.chiffre3.Text = chiffre1g
                                calcul2.chiffre4.Text = chiffre3d
                            End If
                            calcul2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul2.chiffre3.Text = chiffre3d
                                    calcul2.chiffre4.Text = chiffre1g
                                Else
                                    calcul2.chiffre3.Text = chiffre1g
                                    calcul2.chiffre4.Text = chiffre3d
                                End If

                                calcul2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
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

                        End If
                    End If


                End If
                ' Row 3 keeps the same pairing as in attempt 1, chiffre4h against chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul2.chiffre5.Text = chiffre4h
                                calcul2.chiffre6.Text = chiffre1b
                            Else
                                calcul2.chiffre5.Text = chiffre1b
                                calcul2.chiffre6.Text = chiffre4h
                            End If
                            calcul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul2.chiffre5.Text = chiffre4h
                                    calcul2.chiffre6.Text = chiffre1b
                                Else
                                    calcul2.chiffre5.Text = chiffre1b
                                    calcul2.chiffre6.Text = chiffre4h
                                End If

                                calcul2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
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

                        End If
                    End If
                End If
                ' Unmatched rows are blanked to "/" and their result boxes disabled, exactly as in
                ' the first window.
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
                ' The m labels are handled as in the first window, filling m3 to m6 only for rows
                ' that matched.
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
        ' Attempt 3 runs only when neither side attempt anchored. It places the piece 53 pixels
        ' above a disabled piece and tests that piece's h value.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' Subtracting ctrl.Top and adding 53 measures the distance from
                                ' the slot above the neighbour. With the neighbour at Left 100,
                                ' Top 300, a drop at Left 104, Top 250 gives 250 - 300 + 53 = 3
                                ' and 4, so the piece snaps to Top 247, Left 100.
                                If triangle10_5.Top - ctrl.Top + 53 <= 10 And triangle10_5.Top - ctrl.Top + 53 >= -10 And triangle10_5.Left - ctrl.Left <= 10 And triangle10_5.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle10_5.Top = ctrl.Top - 53
                                        triangle10_5.Left = ctrl.Left
                                        triangle10_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle10_5.Top = triangle10_2.Top
                                        triangle10_5.Left = triangle10_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' With the piece sitting above its anchor, this looks for a disabled piece exactly 30
            ' pixels to its left on the same Top and stores that piece's d value in chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle10_5.Left - 30 = ctrl2.Left And triangle10_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle10_5.Top = triangle10_2.Top
                                            triangle10_5.Left = triangle10_2.Left
                                            triangle10_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' This then looks exactly 30 pixels to the right on the same Top and tests the g
            ' couleur, with 1 or 4 passing.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle10_5.Left + 30 = ctrl3.Left And triangle10_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle10_5.Top = triangle10_2.Top
                                            triangle10_5.Left = triangle10_2.Left
                                            triangle10_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The overlap guard is repeated here because attempt 3 may have moved the piece.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle10_5.Top = ctrl4.Top And triangle10_5.Left = ctrl4.Left And ctrl4.Name <> "triangle10_5" Then
                                    triangle10_5.Enabled = True
                                    triangle10_5.Top = triangle10_2.Top
                                    triangle10_5.Left = triangle10_2.Left
                                    triangle10_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' In this window, row 1 pairs chiffre2h from the piece below with chiffre1b. Rows 2
            ' and 3 use the same value pairs as the attempt 2 window.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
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
                    mul = Int(2 * Rnd() + 1)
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

                ' Row 2 is filled when trd3 is 1, pairing chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul3.chiffre3.Text = chiffre3d
                                calcul3.chiffre4.Text = chiffre1g
                            Else
                                calcul3.chiffre3.Text = chiffre1g
                                calcul3.chiffre4.Text = chiffre3d
                            End If
                            calcul3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul3.chiffre3.Text = chiffre3d
                                    calcul3.chiffre4.Text = chiffre1g
                                Else
                                    calcul3.chiffre3.Text = chiffre1g
                                    calcul3.chiffre4.Text = chiffre3d
                                End If

                                calcul3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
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

                        End If
                    End If


                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul3.chiffre5.Text = chiffre4h
                                calcul3.chiffre6.Text = chiffre1b
                            Else
                                calcul3.chiffre5.Text = chiffre1b
                                calcul3.chiffre6.Text = chiffre4h
                            End If

                            calcul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul3.chiffre5.Text = chiffre4h
                                    calcul3.chiffre6.Text = chiffre1b
                                Else
                                    calcul3.chiffre5.Text = chiffre1b
                                    calcul3.chiffre6.Text = chiffre4h
                                End If

                                calcul3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Unmatched rows are blanked and disabled, and total is disabled when neither
                ' optional row matched.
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
        ' Attempts 2 and 3 run only after every earlier attempt failed, so at most one of trg1,
        ' trg2 and trg3 is 1. compteurtriangle therefore rises by exactly one for each release
        ' that anchored the piece, and the new value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no attempt anchored, the piece returns to triangle10_2's position. Enabled is left
        ' unchanged here because it is set to False only when an attempt anchors.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle10_5.Top = triangle10_2.Top
            triangle10_5.Left = triangle10_2.Left

        End If

    End Sub

End Class
