' Handles the release of the triangle4_3 piece. A right click swaps it for triangle4_4; a left
' release tries to snap it next to a piece already placed and then builds arithmetic exercises
' from the edges that touch. The handler searches Panel1 for controls named by the even-numbered
' triangle pattern and tries three anchor positions in a fixed order: right of a piece, left of a
' piece, then above a piece. Each later position is tried only if the earlier ones failed, and
' after a snap it looks for more neighbours around the new position. Each edge match passes a
' coul… name to couleur_triangle and chiffrage, whose answers are read back from the shared fields
' couleur and chiffred, chiffreg or chiffreh right after each call. A mismatch or an overlap sends
' the piece back to triangle4_2's position and returns; a successful snap opens a calculseul form
' and increments the placed-piece counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Raised by the TransPicture control when a mouse button is released over triangle4_3. The
    ''' tests below treat e.button 1 as the left button and 2 as the right one.
    ''' </summary>
    Private Sub triangle4_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_3.MouseUpEvent

        ' The right button swaps this piece for triangle4_4 and brings it to the front. The
        ' placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle4_3.Visible = False
            triangle4_4.Visible = True
            triangle4_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears the drag flag. A release with any button other than 2 still
        ' runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags restart at 0 on each release. trg1, trg2 and trg3 record which anchor
        ' placement succeeded; the trd and trh flags of the same case record a further neighbour
        ' beside or below. The rest of the handler branches only on these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers this piece carries on its own edges. chiffre1g pairs with a neighbour on
        ' its left, chiffre1d with one on its right, and chiffre1b with one 53 pixels below.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1b = 6
        ' First anchor attempt: the piece should sit 30 pixels to the right of a placed piece.
        ' Every name triangleA_B, with A from 1 to 61 and B in 2, 4, 6, is compared with every
        ' control in Panel1, so each release walks 183 names times the panel size.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' The candidate name is built as text, so the control is found by comparing Name
                ' while walking the whole collection.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate counts only if it is disabled, which is how this handler
                        ' marks a placed piece. Its top must also lie above socle1.Top minus one
                        ' piece height, so pieces lower than that never serve as an anchor.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid(…, 9, 12) takes the text after the eight letters of "triangle",
                            ' so triangle12_4 gives coul12_4d. The trailing letter selects which
                            ' side of that piece is being checked.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle works from couleur1, and the test below reads its
                            ' answer from couleur, so couleur1 has to be set first.
                            couleur_triangle()
                            ' Snap tolerance is 10 pixels each way around the spot 30 pixels right
                            ' of the candidate, on the same top. Example: candidate at Left 100,
                            ' Top 50 and this piece dropped at Left 135, Top 45 gives 135 - 130 =
                            ' 5 and 45 - 50 = -5, both inside, so it snaps to Left 130, Top 50.
                            If triangle4_3.Top - ctrl.Top <= 10 And triangle4_3.Top - ctrl.Top >= -10 And triangle4_3.Left - (ctrl.Left + 30) <= 10 And triangle4_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' The touching side fits only when couleur is 1 or 4. Any other
                                ' value sends the piece back and ends the handler without counting
                                ' it.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the name in chiffre and leaves that side's
                                    ' number in chiffred. It is copied at once into chiffre2d,
                                    ' which the first exercise row uses.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets exact coordinates, so the neighbour scans
                                    ' below can test plain equality instead of a tolerance. The
                                    ' loop keeps running afterwards, and later candidates are
                                    ' compared against the snapped position.
                                    triangle4_3.Top = ctrl.Top
                                    triangle4_3.Left = ctrl.Left + 30
                                    triangle4_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Returning here skips the counter update and the compteur
                                    ' refresh at the end of the handler.
                                    triangle4_3.Top = triangle4_2.Top
                                    triangle4_3.Left = triangle4_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        ' Right-hand neighbour: a placed even piece exactly 30 pixels to the right on the same row
        ' must offer a g side with couleur 3 or 4. Its number goes to chiffre3g and pairs with
        ' chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor scan, this scan has no socle1 height condition, so
                            ' any disabled even piece qualifies.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Both pieces sit on snapped coordinates, so equality is enough.
                                ' With this piece at Left 130, Top 50, only a control at Left 160,
                                ' Top 50 matches.
                                If triangle4_3.Left + 30 = ctrl2.Left And triangle4_3.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle4_3.Top = triangle4_2.Top
                                        triangle4_3.Left = triangle4_2.Left
                                        ' The snap disabled the piece, so it is re-enabled along
                                        ' with the reset before returning, leaving it movable
                                        ' again.
                                        triangle4_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        ' Neighbour below: a placed piece 53 pixels lower at the same Left must offer an h side
        ' with couleur 2 or 4. Its number goes to chiffre4h and pairs with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' With this piece at Top 50, Left 130, only a control at Top 103,
                                ' Left 130 matches.
                                If triangle4_3.Top + 53 = ctrl3.Top And triangle4_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle4_3.Top = triangle4_2.Top
                                        triangle4_3.Left = triangle4_2.Left
                                        triangle4_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        ' Overlap check over the odd-numbered names (B = 1, 3, 5), a set that includes this piece.
        ' After a snap triangle4_3 is disabled, so the name test stops it from matching its own
        ' position. A placed odd piece at exactly the same spot sends this one back and ends the
        ' handler before any form opens or the counter changes.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle4_3.Top = ctrl4.Top And triangle4_3.Left = ctrl4.Left And ctrl4.Name <> "triangle4_3" Then
                                triangle4_3.Enabled = True
                                triangle4_3.Top = triangle4_2.Top
                                triangle4_3.Left = triangle4_2.Left
                                triangle4_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h
        ' A successful first anchor opens a new calculseul form and fills its first row from
        ' chiffre2d and chiffre1g. The operation setting picks the sign: 1 addition, 2
        ' subtraction, 3 multiplication, 4 division. Any other value leaves this row's operands
        ' and sign as the form had them.
        If trg1 = 1 Then
            Dim calcul_seultu As New calculseul : calcul_seultu.Show()
            If operation = 1 Then
                calcul_seultu.chiffre1.Text = chiffre2d
                calcul_seultu.chiffre2.Text = chiffre1g
                calcul_seultu.signe1.Text = "+"

            Else
                If operation = 2 Then
                    ' Subtraction puts the larger number first so the difference is never
                    ' negative. Example: chiffre2d = 3 and chiffre1g = 8 shows 8 - 3; on a tie the
                    ' else branch puts chiffre1g first.
                    If chiffre2d > chiffre1g Then
                        calcul_seultu.chiffre1.Text = chiffre2d
                        calcul_seultu.chiffre2.Text = chiffre1g
                    Else
                        calcul_seultu.chiffre1.Text = chiffre1g
                        calcul_seultu.chiffre2.Text = chiffre2d
                    End If
                    calcul_seultu.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int
                        ' gives 1 or 2 with about equal chance. The order of the two factors is
                        ' therefore random.
                        mul = Int((2 * Rnd()) + 1) 'compris entre 1 et 2 le + tombe bien!!!!
                        If mul = 1 Then
                            calcul_seultu.chiffre1.Text = chiffre2d
                            calcul_seultu.chiffre2.Text = chiffre1g
                        Else
                            calcul_seultu.chiffre1.Text = chiffre1g
                            calcul_seultu.chiffre2.Text = chiffre2d
                        End If
                        calcul_seultu.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division also puts the larger number first; 2 and 8 are shown as 8 :
                            ' 2.
                            If chiffre2d > chiffre1g Then
                                calcul_seultu.chiffre1.Text = chiffre2d
                                calcul_seultu.chiffre2.Text = chiffre1g
                            Else
                                calcul_seultu.chiffre1.Text = chiffre1g
                                calcul_seultu.chiffre2.Text = chiffre2d
                            End If
                            calcul_seultu.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' The second row appears only when a right-hand neighbour was found. It shows
            ' chiffre3g against chiffre1d, with the same ordering rule for each operation as the
            ' first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul_seultu.chiffre3.Text = chiffre3g
                    calcul_seultu.chiffre4.Text = chiffre1d
                    calcul_seultu.signe2.Text = "+"

                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calcul_seultu.chiffre3.Text = chiffre3g
                            calcul_seultu.chiffre4.Text = chiffre1d
                        Else
                            calcul_seultu.chiffre3.Text = chiffre1d
                            calcul_seultu.chiffre4.Text = chiffre3g
                        End If
                        calcul_seultu.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1) 'compris entre 1 et 2 le + tombe bien!!!!
                            If mul = 1 Then
                                calcul_seultu.chiffre3.Text = chiffre3g
                                calcul_seultu.chiffre4.Text = chiffre1d
                            Else
                                calcul_seultu.chiffre3.Text = chiffre1d
                                calcul_seultu.chiffre4.Text = chiffre3g
                            End If
                            calcul_seultu.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calcul_seultu.chiffre3.Text = chiffre3g
                                    calcul_seultu.chiffre4.Text = chiffre1d
                                Else
                                    calcul_seultu.chiffre3.Text = chiffre1d
                                    calcul_seultu.chiffre4.Text = chiffre3g
                                End If
                                calcul_seultu.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' The third row appears only when a neighbour below was found. It pairs chiffre4h with
            ' chiffre1b, using the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul_seultu.chiffre5.Text = chiffre4h
                    calcul_seultu.chiffre6.Text = chiffre1b
                    calcul_seultu.signe3.Text = "+"

                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul_seultu.chiffre5.Text = chiffre4h
                            calcul_seultu.chiffre6.Text = chiffre1b
                        Else
                            calcul_seultu.chiffre5.Text = chiffre1b
                            calcul_seultu.chiffre6.Text = chiffre4h
                        End If
                        calcul_seultu.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1) 'compris entre 1 et 2 le + tombe bien!!!!
                            If mul = 1 Then
                                calcul_seultu.chiffre5.Text = chiffre4h
                                calcul_seultu.chiffre6.Text = chiffre1b
                            Else
                                calcul_seultu.chiffre5.Text = chiffre1b
                                calcul_seultu.chiffre6.Text = chiffre4h
                            End If
                            calcul_seultu.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    calcul_seultu.chiffre5.Text = chiffre4h
                                    calcul_seultu.chiffre6.Text = chiffre1b
                                Else
                                    calcul_seultu.chiffre5.Text = chiffre1b
                                    calcul_seultu.chiffre6.Text = chiffre4h
                                End If
                                calcul_seultu.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A row with no neighbour gets "/" in both operands and in its answer box, and the
            ' answer box is disabled. Only the filled rows stay open for input.
            If trd1 = 0 Then
                calcul_seultu.chiffre3.Text = "/"
                calcul_seultu.chiffre4.Text = "/"
                calcul_seultu.resultat2.Text = "/"
                calcul_seultu.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul_seultu.chiffre5.Text = "/"
                calcul_seultu.chiffre6.Text = "/"
                calcul_seultu.resultat3.Text = "/"
                calcul_seultu.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, that is, when the
            ' form holds just the first exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcul_seultu.total.Text = "/"
                calcul_seultu.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the first row always gets its two multiplier labels set
            ' to nombrechiffre followed by " x". Rows 2 and 3 get theirs only when their neighbour
            ' was found; for example, nombrechiffre 10 shows "10 x".
            If chiffremultiple = 1 Then
                calcul_seultu.m1.Text = nombrechiffre & " x"
                calcul_seultu.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul_seultu.m3.Text = nombrechiffre & " x"
                    calcul_seultu.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul_seultu.m5.Text = nombrechiffre & " x"
                    calcul_seultu.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second anchor, tried only when the first one failed: the piece should sit 30 pixels to
        ' the left of a placed candidate. The candidate's g side needs couleur 3 or 4, and its
        ' number in chiffre2g pairs with chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a candidate at Left 100, Top 50 gives a target spot at
                                ' Left 70. A drop at Left 62, Top 53 gives 62 - 70 = -8 and 53 -
                                ' 50 = 3, both inside the tolerance, so the piece snaps to Left
                                ' 70, Top 50.
                                If (triangle4_3.Top - ctrl.Top <= 10 And triangle4_3.Top - ctrl.Top >= -10 And (triangle4_3.Left - (ctrl.Left - 30)) <= 10 And triangle4_3.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle4_3.Top = ctrl.Top
                                        ' The same snap-and-disable step as the first anchor, only
                                        ' mirrored to the left side.
                                        triangle4_3.Left = ctrl.Left - 30
                                        triangle4_3.Enabled = False
                                        trg2 = 1
                                    Else
                                        triangle4_3.Top = triangle4_2.Top
                                        triangle4_3.Left = triangle4_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' Left neighbour of the snapped piece: exactly 30 pixels further left on the same row,
            ' with a d side of couleur 1 or 4. Its number goes to chiffre3d and pairs with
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
                                    If triangle4_3.Left - 30 = ctrl2.Left And triangle4_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle4_3.Top = triangle4_2.Top
                                            triangle4_3.Left = triangle4_2.Left
                                            triangle4_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The neighbour-below test is the same as in the first case and writes the same
            ' chiffre4h field and rule.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle4_3.Top + 53 = ctrl3.Top And triangle4_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle4_3.Top = triangle4_2.Top
                                            triangle4_3.Left = triangle4_2.Left
                                            triangle4_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' The same overlap check as above, run on the new position before the form opens or
            ' the counter moves.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_3.Top = ctrl4.Top And triangle4_3.Left = ctrl4.Left And ctrl4.Name <> "triangle4_3" Then
                                    triangle4_3.Enabled = True
                                    triangle4_3.Top = triangle4_2.Top
                                    triangle4_3.Left = triangle4_2.Left
                                    triangle4_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' The first row here shows chiffre2g against chiffre1d, under the same per-operation
            ' ordering as in the first case.
            If trg2 = 1 Then
                Dim calcul_seultu As New calculseul : calcul_seultu.Show()
                If operation = 1 Then
                    calcul_seultu.chiffre1.Text = chiffre2g
                    calcul_seultu.chiffre2.Text = chiffre1d
                    calcul_seultu.signe1.Text = "+"

                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calcul_seultu.chiffre1.Text = chiffre2g
                            calcul_seultu.chiffre2.Text = chiffre1d
                        Else
                            calcul_seultu.chiffre1.Text = chiffre1d
                            calcul_seultu.chiffre2.Text = chiffre2g
                        End If
                        calcul_seultu.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1) 'compris entre 1 et 2 le + tombe bien!!!!
                            If mul = 1 Then
                                calcul_seultu.chiffre1.Text = chiffre2g
                                calcul_seultu.chiffre2.Text = chiffre1d
                            Else
                                calcul_seultu.chiffre1.Text = chiffre1d
                                calcul_seultu.chiffre2.Text = chiffre2g
                            End If
                            calcul_seultu.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calcul_seultu.chiffre1.Text = chiffre2g
                                    calcul_seultu.chiffre2.Text = chiffre1d
                                Else
                                    calcul_seultu.chiffre1.Text = chiffre1d
                                    calcul_seultu.chiffre2.Text = chiffre2g
                                End If
                                calcul_seultu.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' The second row pairs chiffre3d from the left neighbour with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul_seultu.chiffre3.Text = chiffre3d
                        calcul_seultu.chiffre4.Text = chiffre1g
                        calcul_seultu.signe2.Text = "+"

                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul_seultu.chiffre3.Text = chiffre3d
                                calcul_seultu.chiffre4.Text = chiffre1g
                            Else
                                calcul_seultu.chiffre3.Text = chiffre1g
                                calcul_seultu.chiffre4.Text = chiffre3d
                            End If
                            calcul_seultu.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1) 'compris entre 1 et 2 le + tombe bien!!!!
                                If mul = 1 Then
                                    calcul_seultu.chiffre3.Text = chiffre3d
                                    calcul_seultu.chiffre4.Text = chiffre1g
                                Else
                                    calcul_seultu.chiffre3.Text = chiffre1g
                                    calcul_seultu.chiffre4.Text = chiffre3d
                                End If
                                calcul_seultu.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calcul_seultu.chiffre3.Text = chiffre3d
                                        calcul_seultu.chiffre4.Text = chiffre1g
                                    Else
                                        calcul_seultu.chiffre3.Text = chiffre1g
                                        calcul_seultu.chiffre4.Text = chiffre3d
                                    End If
                                    calcul_seultu.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' The third row pairs chiffre4h from the piece below with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul_seultu.chiffre5.Text = chiffre4h
                        calcul_seultu.chiffre6.Text = chiffre1b
                        calcul_seultu.signe3.Text = "+"

                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul_seultu.chiffre5.Text = chiffre4h
                                calcul_seultu.chiffre6.Text = chiffre1b
                            Else
                                calcul_seultu.chiffre5.Text = chiffre1b
                                calcul_seultu.chiffre6.Text = chiffre4h
                            End If
                            calcul_seultu.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1) 'compris entre 1 et 2 le + tombe bien!!!!
                                If mul = 1 Then
                                    calcul_seultu.chiffre5.Text = chiffre4h
                                    calcul_seultu.chiffre6.Text = chiffre1b
                                Else
                                    calcul_seultu.chiffre5.Text = chiffre1b
                                    calcul_seultu.chiffre6.Text = chiffre4h
                                End If
                                calcul_seultu.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calcul_seultu.chiffre5.Text = chiffre4h
                                        calcul_seultu.chiffre6.Text = chiffre1b
                                    Else
                                        calcul_seultu.chiffre5.Text = chiffre1b
                                        calcul_seultu.chiffre6.Text = chiffre4h
                                    End If
                                    calcul_seultu.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Missing rows are marked with "/" and their answer boxes disabled, exactly as in
                ' the first case but driven by trd2 and trh2.
                If trd2 = 0 Then
                    calcul_seultu.chiffre3.Text = "/"
                    calcul_seultu.chiffre4.Text = "/"
                    calcul_seultu.resultat2.Text = "/"
                    calcul_seultu.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul_seultu.chiffre5.Text = "/"
                    calcul_seultu.chiffre6.Text = "/"
                    calcul_seultu.resultat3.Text = "/"
                    calcul_seultu.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul_seultu.total.Text = "/"
                    calcul_seultu.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule as in the first case, gated by trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
                    calcul_seultu.m1.Text = nombrechiffre & " x"
                    calcul_seultu.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul_seultu.m3.Text = nombrechiffre & " x"
                        calcul_seultu.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul_seultu.m5.Text = nombrechiffre & " x"
                        calcul_seultu.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third anchor, tried only when both side anchors failed: the piece should sit 53 pixels
        ' above a placed candidate. The candidate's h side needs couleur 2 or 4, and its number in
        ' chiffre2h pairs with chiffre1b.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top - ctrl.Top + 53 is the vertical distance from the spot 53
                                ' pixels above the candidate. Example: candidate at Top 200, Left
                                ' 100 and the piece at Top 150, Left 104 gives 150 - 200 + 53 = 3
                                ' and 104 - 100 = 4, so it snaps to Top 147, Left 100.
                                If (triangle4_3.Top - ctrl.Top + 53 <= 10 And triangle4_3.Top - ctrl.Top + 53 >= -10 And triangle4_3.Left - ctrl.Left <= 10 And triangle4_3.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece lands one row height above the candidate,
                                        ' keeping the same Left, and is disabled to mark it as
                                        ' placed.
                                        triangle4_3.Top = ctrl.Top - 53
                                        triangle4_3.Left = ctrl.Left
                                        triangle4_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle4_3.Top = triangle4_2.Top
                                        triangle4_3.Left = triangle4_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' Left neighbour of the snapped piece, with the same d-side rule as in the second
            ' case. A match stores chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle4_3.Left - 30 = ctrl2.Left And triangle4_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle4_3.Top = triangle4_2.Top
                                            triangle4_3.Left = triangle4_2.Left
                                            triangle4_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' Right neighbour on the same row, with a g side of couleur 3 or 4. This scan also
            ' sets trd3 and stores its number in chiffre3g, so trd3 can come from either side.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle4_3.Left + 30 = ctrl3.Left And triangle4_3.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle4_3.Top = triangle4_2.Top
                                            triangle4_3.Left = triangle4_2.Left
                                            triangle4_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' The same overlap check on the position above the candidate, before anything is shown
            ' or counted.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_3.Top = ctrl4.Top And triangle4_3.Left = ctrl4.Left And ctrl4.Name <> "triangle4_3" Then
                                    triangle4_3.Enabled = True
                                    triangle4_3.Top = triangle4_2.Top
                                    triangle4_3.Left = triangle4_2.Left
                                    triangle4_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' The first row shows chiffre2h against chiffre1b, ordered per operation as in the
            ' other cases.
            If trg3 = 1 Then
                Dim calcul_seultu As New calculseul : calcul_seultu.Show()
                If operation = 1 Then
                    calcul_seultu.chiffre1.Text = chiffre2h
                    calcul_seultu.chiffre2.Text = chiffre1b
                    calcul_seultu.signe1.Text = "+"

                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            calcul_seultu.chiffre1.Text = chiffre2h
                            calcul_seultu.chiffre2.Text = chiffre1b
                        Else
                            calcul_seultu.chiffre1.Text = chiffre1b
                            calcul_seultu.chiffre2.Text = chiffre2h
                        End If
                        calcul_seultu.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1) 'compris entre 1 et 2 le + tombe bien!!!!
                            If mul = 1 Then
                                calcul_seultu.chiffre1.Text = chiffre2h
                                calcul_seultu.chiffre2.Text = chiffre1b
                            Else
                                calcul_seultu.chiffre1.Text = chiffre1b
                                calcul_seultu.chiffre2.Text = chiffre2h
                            End If
                            calcul_seultu.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    calcul_seultu.chiffre1.Text = chiffre2h
                                    calcul_seultu.chiffre2.Text = chiffre1b
                                Else
                                    calcul_seultu.chiffre1.Text = chiffre1b
                                    calcul_seultu.chiffre2.Text = chiffre2h
                                End If
                                calcul_seultu.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' The second row is driven by trd3, which either side scan may have set, and shows
                ' chiffre3d against chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul_seultu.chiffre3.Text = chiffre3d
                        calcul_seultu.chiffre4.Text = chiffre1g
                        calcul_seultu.signe2.Text = "+"

                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul_seultu.chiffre3.Text = chiffre3d
                                calcul_seultu.chiffre4.Text = chiffre1g
                            Else
                                calcul_seultu.chiffre3.Text = chiffre1g
                                calcul_seultu.chiffre4.Text = chiffre3d
                            End If
                            calcul_seultu.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1) 'compris entre 1 et 2 le + tombe bien!!!!
                                If mul = 1 Then
                                    calcul_seultu.chiffre3.Text = chiffre3d
                                    calcul_seultu.chiffre4.Text = chiffre1g
                                Else
                                    calcul_seultu.chiffre3.Text = chiffre1g
                                    calcul_seultu.chiffre4.Text = chiffre3d
                                End If
                                calcul_seultu.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calcul_seultu.chiffre3.Text = chiffre3d
                                        calcul_seultu.chiffre4.Text = chiffre1g
                                    Else
                                        calcul_seultu.chiffre3.Text = chiffre1g
                                        calcul_seultu.chiffre4.Text = chiffre3d
                                    End If
                                    calcul_seultu.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul_seultu.chiffre5.Text = chiffre4h
                        calcul_seultu.chiffre6.Text = chiffre1b
                        calcul_seultu.signe3.Text = "+"

                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul_seultu.chiffre5.Text = chiffre4h
                                calcul_seultu.chiffre6.Text = chiffre1b
                            Else
                                calcul_seultu.chiffre5.Text = chiffre1b
                                calcul_seultu.chiffre6.Text = chiffre4h
                            End If
                            calcul_seultu.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1) 'compris entre 1 et 2 le + tombe bien!!!!
                                If mul = 1 Then
                                    calcul_seultu.chiffre5.Text = chiffre4h
                                    calcul_seultu.chiffre6.Text = chiffre1b
                                Else
                                    calcul_seultu.chiffre5.Text = chiffre1b
                                    calcul_seultu.chiffre6.Text = chiffre4h
                                End If
                                calcul_seultu.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calcul_seultu.chiffre5.Text = chiffre4h
                                        calcul_seultu.chiffre6.Text = chiffre1b
                                    Else
                                        calcul_seultu.chiffre5.Text = chiffre1b
                                        calcul_seultu.chiffre6.Text = chiffre4h
                                    End If
                                    calcul_seultu.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' The "/" markers, disabled answer boxes and total follow the same rules as in the
                ' first two cases.
                If trd3 = 0 Then
                    calcul_seultu.chiffre3.Text = "/"
                    calcul_seultu.chiffre4.Text = "/"
                    calcul_seultu.resultat2.Text = "/"
                    calcul_seultu.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul_seultu.chiffre5.Text = "/"
                    calcul_seultu.chiffre6.Text = "/"
                    calcul_seultu.resultat3.Text = "/"
                    calcul_seultu.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul_seultu.total.Text = "/"
                    calcul_seultu.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul_seultu.m1.Text = nombrechiffre & " x"
                    calcul_seultu.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul_seultu.m3.Text = nombrechiffre & " x"
                        calcul_seultu.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul_seultu.m5.Text = nombrechiffre & " x"
                        calcul_seultu.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No anchor was found in any of the three positions, so the piece goes back to
        ' triangle4_2's position and nothing is counted.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle4_3.Top = triangle4_2.Top
            triangle4_3.Left = triangle4_2.Left
        End If
        ' Each successful placement adds one to compteurtriangle. The early Exit Sub paths skip
        ' this line, so a rejected placement is never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = (compteurtriangle + 1)
        End If
        ' compteur is refreshed on every release that reaches the end, even one with no snap.
        compteur.Text = compteurtriangle

    End Sub

End Class
