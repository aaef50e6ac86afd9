' Handles the release of the draggable tile triangle1_3 over Panel1, turning each accepted
' placement into an arithmetic exercise. A release tries three anchoring sides in a fixed order:
' right of a placed tile, then left of one, then directly above one. A later side is tried only
' when no earlier side snapped. Once the tile is anchored, its other edges are checked against
' placed tiles that sit exactly beside or below it. An edge colour mismatch, or an exact overlap
' with another placed tile, sends the tile back onto triangle1_2's position and ends the handler.
' Every lookup goes through class-level fields: the key is written to couleur1 or chiffre before
' couleur_triangle or chiffrage is called, and couleur or chiffred/chiffreg/chiffreh is read
' afterwards, so that order of calls must be kept.
Imports System.Drawing.Drawing2D


Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' This handler runs on every mouse release over triangle1_3. After a left release it tries to
    ''' snap the tile beside an already placed tile with matching edge colours, rejects overlaps,
    ''' opens one exercise window per accepted drop and counts the placement.
    ''' </summary>
    Private Sub triangle1_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_3.MouseUpEvent
        ' Button code 2 does no snapping at all. The tile is hidden and triangle1_4 is shown in
        ' front of it. triangle1_4 keeps its own Top and Left, because no position is copied
        ' across.
        If e.button = 2 Then
            triangle1_3.Visible = False
            triangle1_4.Visible = True
            triangle1_4.BringToFront()
            Exit Sub

        End If

        ' Only button code 1 clears the shared _mouseDown flag. Any release whose code is not 2,
        ' code 1 included, still falls through to all of the placement logic below.
        If e.button = 1 Then
            _mouseDown = False

        End If


        ' These flags are class-level fields, so they must be reset on every release or a previous
        ' drop's results would leak into this one. trg1, trg2 and trg3 record which anchoring side
        ' snapped. trd* and trh* record whether the second and third exercise rows have a matched
        ' neighbour.
        trg1 = 0
        trd1 = 0

        trh1 = 0
        trg2 = 0

        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers for this tile's three edges. In every window below, chiffre1g is paired
        ' with a neighbour's d number, chiffre1d with a neighbour's g number, and chiffre1b with a
        ' neighbour's h number.
        chiffre1g = 3
        chiffre1d = 5
        chiffre1b = 6

        ' First attempt: anchor the tile to the right of a placed tile. Candidate names run from
        ' triangle1_2 to triangle61_6, with the second number limited to 2, 4 and 6. That gives
        ' 183 names, and each one costs a full pass over Panel1.Controls. triangle1_3 has an odd
        ' second number, so it is never its own candidate.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2

                ' Names are compared to Name by exact string equality, so a control named outside
                ' this pattern is never considered.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A control counts as placed only while Enabled is False, which is the
                        ' state this handler gives a tile it locks. It must also sit above the
                        ' base strip. For example, with socle1.Top = 500 and triangle1_1.Height =
                        ' 53, only a Top below 447 qualifies.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter "triangle" prefix, so
                            ' triangle12_4 yields the key "coul12_4d". The trailing letter selects
                            ' which edge of the candidate is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of ±10 px around the slot 30 px to the right of the
                            ' candidate. Example: a candidate at Left 100, Top 200 and a tile
                            ' dropped at Left 136, Top 195 give 136 − 130 = 6 and 195 − 200 = −5.
                            ' Both are inside the window, so the tile moves to Left 130, Top 200.
                            If triangle1_3.Top - ctrl.Top <= 10 And triangle1_3.Top - ctrl.Top >= -10 And triangle1_3.Left - (ctrl.Left + 30) <= 10 And triangle1_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' The candidate's d-edge colour must be code 1 or 4. Code 4 is
                                ' accepted by every edge check in this handler, while codes 1, 2
                                ' and 3 each fit only one kind of edge.
                                If couleur = 1 Or couleur = 4 Then
                                    ' The same key goes to chiffrage, and its d result is kept in
                                    ' chiffre2d for the first exercise row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The drop position is overwritten with the exact slot. This
                                    ' lets the neighbour checks that follow use plain equality
                                    ' rather than a tolerance.
                                    triangle1_3.Top = ctrl.Top
                                    triangle1_3.Left = ctrl.Left + 30
                                    ' Disabling the tile is what marks it as placed for the
                                    ' Enabled = False tests in this handler's scans.
                                    triangle1_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch puts the tile back on triangle1_2's
                                    ' position and exits. No window opens and the counter stays as
                                    ' it was.
                                    triangle1_3.Top = triangle1_2.Top
                                    triangle1_3.Left = triangle1_2.Left
                                    Exit Sub

                                End If

                            End If

                        End If
                    End If
                Next
            Next

        Next

        ' With the tile at an exact slot, a right-hand neighbour must be exactly 30 px further
        ' right at the same Top. This scan has no base-strip condition, so any disabled control
        ' with a matching name can count.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle1_3.Left + 30 = ctrl2.Left And triangle1_3.Top = ctrl2.Top Then
                                    ' The right neighbour's g edge needs code 3 or 4. A match
                                    ' stores its number in chiffre3g and switches on the second
                                    ' row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else

                                        ' A mismatch here also re-enables the tile, which undoes
                                        ' the lock set when it snapped, so it can be dragged
                                        ' again.
                                        triangle1_3.Top = triangle1_2.Top
                                        triangle1_3.Left = triangle1_2.Left
                                        triangle1_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next

            Next

        End If

        ' Below-neighbour check: a placed tile exactly 53 px lower at the same Left, whose h edge
        ' must be code 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle1_3.Top + 53 = ctrl3.Top And triangle1_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' The neighbour's h number feeds the third row through
                                        ' chiffre4h.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else

                                        triangle1_3.Top = triangle1_2.Top
                                        triangle1_3.Left = triangle1_2.Left
                                        triangle1_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next

            Next

        End If


        ' Overlap test, run whether or not a side snapped. Any disabled tile whose second number
        ' is odd (1, 3 or 5) at exactly the same Top and Left rejects the drop. triangle1_3 is
        ' excluded by name because it belongs to this odd-numbered set and may already be
        ' disabled.
        For h = 1 To 61 Step 1

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle1_3.Top = ctrl4.Top And triangle1_3.Left = ctrl4.Left And ctrl4.Name <> "triangle1_3" Then
                                ' Exiting here discards any trg1, trd1 or trh1 result, because the
                                ' window and counter code further down is never reached.
                                triangle1_3.Enabled = True
                                triangle1_3.Top = triangle1_2.Top
                                triangle1_3.Left = triangle1_2.Left
                                triangle1_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' Only a successful right-of anchoring reaches this window. A new calculseul form is
        ' created and shown first, and its fields are filled afterwards.
        If trg1 = 1 Then

            Dim calculseul1 As New calculseul
            calculseul1.Show()


            ' operation picks the sign used in every row: 1 shows "+", 2 shows "-", 3 shows "x"
            ' and 4 shows ":".
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For "-" the larger value is placed first. With chiffre2d = 2 and chiffre1g = 3,
                ' the comparison fails and the row reads 3 − 2. On a tie the else branch runs, and
                ' both orders look the same.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If
                calculseul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Because Rnd lies in [0, 1), Int(Rnd() * 2 + 1)
                ' is 1 or 2. Rnd = 0.7 gives 2.4, so mul = 2 and chiffre1g is shown first. Factor
                ' order for "x" is therefore random on each drop.
                Randomize()
                mul = Int(Rnd() * 2 + 1)

                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' ":" uses the same larger-first rule as "-". For example, 6 and 3 appear as 6 : 3
                ' in either input order.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If
                calculseul1.signe1.Text = ":"

            End If

            ' The second row exists only when a right neighbour matched. It pairs that neighbour's
            ' g number with this tile's d number under the same sign rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d

                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g

                    End If
                    calculseul1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' Each "x" row draws its own mul, so the rows of one window can show different
                    ' factor orders.
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)

                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d

                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g

                    End If
                    calculseul1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d

                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g

                    End If
                    calculseul1.signe2.Text = ":"

                End If

            End If

            ' The third row pairs the lower neighbour's h number with this tile's b number.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b

                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h

                    End If
                    calculseul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)

                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b

                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h

                    End If
                    calculseul1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b

                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h

                    End If
                    calculseul1.signe3.Text = ":"

                End If

            End If
            ' A row without a matched neighbour gets "/" in its operands and result, and its
            ' result box is disabled so no answer can be entered there.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False

            End If
            ' total is blanked and disabled only when both extra rows are missing. It stays
            ' enabled whenever a second or third row exists.
            If trd1 = 0 And trh1 = 0 Then

                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False

            End If


            ' When chiffremultiple is 1, each active row gets a prefix built from nombrechiffre.
            ' For example, a value of 3 shows "3 x". The m labels of rows without a neighbour are
            ' not written here.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"

                End If
            End If


        End If

        ' Second attempt, reached only when the right-of attempt did not snap. The tile goes 30 px
        ' to the left of a placed tile, whose g edge must be code 3 or 4.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 px window, now around ctrl.Left − 30. Example: a
                                ' candidate at Left 200 and a tile at Left 165 give 165 − 170 =
                                ' −5, so the tile moves to Left 170 at the candidate's Top.
                                If triangle1_3.Top - ctrl.Top <= 10 And triangle1_3.Top - ctrl.Top >= -10 And triangle1_3.Left - (ctrl.Left - 30) <= 10 And triangle1_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle1_3.Top = ctrl.Top
                                        triangle1_3.Left = ctrl.Left - 30
                                        triangle1_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is not reset
                                        ' anywhere in this handler.
                                        gauche = 1

                                    Else
                                        triangle1_3.Top = triangle1_2.Top
                                        triangle1_3.Left = triangle1_2.Left

                                        ' As in the first attempt, a rejection exits before the
                                        ' tile is disabled, so no re-enable is needed on this
                                        ' branch.
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next

            ' The anchor is now on the tile's right, so the other side neighbour is looked for 30
            ' px to the left. That neighbour's d edge must be code 1 or 4, and its number goes
            ' into chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle1_3.Left - 30 = ctrl2.Left And triangle1_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle1_3.Top = triangle1_2.Top
                                            triangle1_3.Left = triangle1_2.Left
                                            ' A rejection after snapping re-enables the tile
                                            ' before returning it.
                                            triangle1_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next

                Next


            End If
            ' The neighbour below is checked exactly as in the first attempt, filling chiffre4h
            ' and trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle1_3.Top + 53 = ctrl3.Top And triangle1_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle1_3.Top = triangle1_2.Top
                                            triangle1_3.Left = triangle1_2.Left
                                            triangle1_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If

            ' The same overlap test runs again. If this attempt did not snap either, the raw drop
            ' position is what gets compared.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_3.Top = ctrl4.Top And triangle1_3.Left = ctrl4.Left And ctrl4.Name <> "triangle1_3" Then
                                    triangle1_3.Enabled = True
                                    triangle1_3.Top = triangle1_2.Top
                                    triangle1_3.Left = triangle1_2.Left
                                    triangle1_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Window for a left-of placement. Row 1 pairs the anchor's g number (chiffre2g) with
            ' this tile's d number. Row 2 pairs the left neighbour's d number with this tile's g
            ' number. Row 3 uses the neighbour below, as before.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()


                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger first again: chiffre2g = 7 against chiffre1d = 5 shows 7 − 5, while 4
                    ' against 5 shows 5 − 4.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d

                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g

                    End If
                    calculseul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' An independent draw between 1 and 2 again decides the factor order for this
                    ' window's first row.
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)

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

                ' Row 2 appears only when the left neighbour matched. It uses chiffre3d against
                ' chiffre1g.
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
                        mul = Int(Rnd() * 2 + 1)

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

                ' Row 3 mirrors the first window and pairs chiffre4h with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b

                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h

                        End If
                        calculseul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)

                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b

                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h

                        End If
                        calculseul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b

                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h

                        End If
                        calculseul2.signe3.Text = ":"

                    End If

                End If
                ' Blanking follows the first window's rules, keyed on trd2 and trh2.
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

                ' Multiplier prefixes go on row 1 always, and on rows 2 and 3 only when their
                ' flags are 1.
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

        ' Third attempt, reached only if neither side attempt snapped. The tile goes directly
        ' above a placed tile, whose h edge must be code 2 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Window around the slot 53 px above the candidate. Example: a
                                ' candidate at Top 300, Left 80 and a tile at Top 250, Left 84
                                ' give 250 − 300 + 53 = 3 and 84 − 80 = 4. Both are inside the
                                ' window, so the tile moves to Top 247, Left 80.
                                If triangle1_3.Top - ctrl.Top + 53 <= 10 And triangle1_3.Top - ctrl.Top + 53 >= -10 And triangle1_3.Left - ctrl.Left <= 10 And triangle1_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The lower tile's h number becomes chiffre2h, which is
                                        ' the first operand source of this window's row 1.
                                        chiffre2h = chiffreh
                                        triangle1_3.Top = ctrl.Top - 53
                                        triangle1_3.Left = ctrl.Left
                                        triangle1_3.Enabled = False
                                        trg3 = 1

                                    Else

                                        ' A mismatch returns the tile and exits. The tile was not
                                        ' yet disabled here, so nothing needs undoing.
                                        triangle1_3.Top = triangle1_2.Top
                                        triangle1_3.Left = triangle1_2.Left

                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next

            Next
            ' Side neighbours of an above placement, starting with the left one. Its d edge must
            ' be code 1 or 4, and its number is stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The equality test works only because the tile was just moved
                                    ' to an exact slot.
                                    If triangle1_3.Left - 30 = ctrl2.Left And triangle1_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle1_3.Top = triangle1_2.Top
                                            triangle1_3.Left = triangle1_2.Left
                                            triangle1_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next

                Next
            End If
            ' A right-hand neighbour, if one is present, must show code 3 or 4 on its g edge. A
            ' match also sets trd3.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle1_3.Left + 30 = ctrl3.Left And triangle1_3.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle1_3.Top = triangle1_2.Top
                                            triangle1_3.Left = triangle1_2.Left
                                            triangle1_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If
            ' The overlap test runs once more, after the above attempt.
            For h = 1 To 61 Step 1

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' Same exclusion by name as before, so the tile never rejects
                                ' itself.
                                If triangle1_3.Top = ctrl4.Top And triangle1_3.Left = ctrl4.Left And ctrl4.Name <> "triangle1_3" Then
                                    triangle1_3.Enabled = True
                                    triangle1_3.Top = triangle1_2.Top
                                    triangle1_3.Left = triangle1_2.Left
                                    triangle1_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next


            Next
            ' Window for an above placement. Row 1 pairs the lower tile's h number (chiffre2h)
            ' with this tile's b number.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()

                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger first for "-": chiffre2h = 2 against chiffre1b = 6 shows 6 − 2.
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b

                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h

                    End If
                    calculseul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)

                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b

                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h

                    End If

                    calculseul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b

                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h

                    End If
                    calculseul3.signe1.Text = ":"

                End If

                ' Row 2 is shown when trd3 is 1. It reads chiffre3d and chiffre1g under the same
                ' sign rules.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g

                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d

                        End If
                        calculseul3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)

                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g

                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d

                        End If
                        calculseul3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g

                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d

                        End If
                        calculseul3.signe2.Text = ":"

                    End If

                End If

                ' Row 3 reads chiffre4h and chiffre1b, and is filled only when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b

                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h

                        End If
                        calculseul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)

                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b

                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h

                        End If
                        calculseul3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b

                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h

                        End If
                        calculseul3.signe3.Text = ":"

                    End If

                End If

                ' The blanking and total rules are the same as in the other two windows, keyed on
                ' trd3 and trh3.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False

                End If

                ' Multiplier prefixes follow the same rule as the earlier windows.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If

        End If

        ' No side snapped, so the tile goes back to triangle1_2's position. Rejections have
        ' already returned the tile and exited, so this covers drops that never came within any
        ' snap window.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle1_3.Top = triangle1_2.Top
            triangle1_3.Left = triangle1_2.Left
        End If
        ' At most one of trg1, trg2 and trg3 can be 1, because each later attempt runs only when
        ' the earlier ones failed. Each accepted drop therefore adds exactly one, for example
        ' taking 4 to 5, and the label shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
