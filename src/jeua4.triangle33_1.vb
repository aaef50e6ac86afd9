' Handles the release of the mouse on the triangle33_1 piece. It tries to snap the piece beside a
' piece already locked in Panel1 and checks each touching edge with couleur_triangle. It then
' opens a calculseul form that lays out the edge numbers as operands with a +, -, x or : sign.
' Three tables are tried in turn, anchoring on a placed piece to the left, to the right, or below
' the drop; each later table runs only when the earlier ones found no anchor. After a snap, the
' other sides are checked against placed pieces at exact offsets of 30 pixels across and 53 down,
' and any refused edge or occupied cell sends the piece back to triangle33_2's position. The trg,
' trd and trh flags record which edges matched and decide both the form's rows and the
' compteurtriangle count.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every piece is found by name through Panel1.Controls, so the checks only see pieces named
    ''' triangleN_M. The module-level values couleur, chiffred, chiffreg and chiffreh are read right
    ''' after the calls to couleur_triangle and chiffrage. Each read therefore takes whatever the
    ''' call just before it left there, and the key variables couleur1 and chiffre must be set
    ''' before each call.
    ''' </summary>
    Private Sub triangle33_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_1.MouseUpEvent

        ' Button 2 is the right button. It swaps this piece for triangle33_2. The handler leaves
        ' here, so the snapping checks below do not run.
        If e.button = 2 Then

            triangle33_1.Visible = False
            triangle33_2.Visible = True
            ' BringToFront raises triangle33_2 in the z-order, so it is drawn above any piece
            ' overlapping it in Panel1.
            triangle33_2.BringToFront()
            Exit Sub


        End If


        ' _mouseDown is cleared only for button 1. A release with any other button except 2 still
        ' runs all the snapping checks below, but leaves the flag as it was.
        If e.button = 1 Then
            _mouseDown = False

        End If


        ' All nine edge flags are cleared on each release, so an earlier drop cannot leak into
        ' this one. The digit tells which table sets the flag, and every result section reads only
        ' the flags of its own table.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0


        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' Fixed numbers on this piece's own edges. As the result sections show, chiffre1g is set
        ' against a neighbour on the left, chiffre1d against one on the right and chiffre1b
        ' against one below.
        chiffre1g = 9
        chiffre1d = 6
        chiffre1b = 9


        ' Table 1 looks for a placed piece just to the left of the drop. Only names with a first
        ' number from 1 to 61 and a second number of 2, 4 or 6 are tried. For each name the whole
        ' of Panel1.Controls is scanned, so this can take up to 183 passes over the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                ' Builds names such as triangle12_4. Mid(triangle, 9, 12) below skips the eight
                ' letters of the prefix and keeps 12_4, so the keys come out as coul12_4d and
                ' similar.
                triangle = "triangle" & a & "_" & b


                For Each ctrl In Panel1.Controls
                    If ctrl.Name = (triangle) Then

                        ' A disabled piece counts as locked in place. It can serve as an anchor
                        ' only if it lies more than one piece height above socle1. For example,
                        ' with socle1.Top at 500 and a height of 50, a piece at Top 460 is skipped
                        ' and one at Top 440 is used.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                            ' The piece would sit to the right of this neighbour, so the
                            ' neighbour's key ends in d.
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d"

                            ' couleur is tested right after this call, so the test below sees
                            ' whatever value the call left for couleur1.
                            couleur_triangle()



                            ' Snap window: the drop must be within 10 pixels, in both directions,
                            ' of the cell 30 pixels to the right of the neighbour. For a neighbour
                            ' at Left 200, Top 100 and a drop at Left 235, Top 95, the differences
                            ' are 5 and -5, both in range, so the piece snaps to Left 230, Top
                            ' 100.
                            If triangle33_1.Top - ctrl.Top <= 10 And triangle33_1.Top - ctrl.Top >= -10 And triangle33_1.Left - (ctrl.Left + 30) <= 10 And triangle33_1.Left - (ctrl.Left + 30) >= -10 Then


                                ' Only couleur 1 or 4 is accepted on this side. A neighbour inside
                                ' the window with any other value refuses the drop at once, and
                                ' tables 2 and 3 are never tried.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffrage gets the same key, and the chiffred it leaves
                                    ' becomes chiffre2d, the neighbour's operand for row 1, paired
                                    ' with chiffre1g.
                                    chiffre = "coul" & (Mid(triangle, 9, 12)) & "d"

                                    chiffrage()


                                    chiffre2d = chiffred


                                    ' The piece is moved exactly onto the cell, not left at the
                                    ' drop point, because the later side checks compare positions
                                    ' with = and would miss by a single pixel. Disabling it marks
                                    ' it as locked, the same state the scans look for in other
                                    ' pieces.
                                    triangle33_1.Top = ctrl.Top
                                    triangle33_1.Left = ctrl.Left + 30
                                    triangle33_1.Enabled = False

                                    ' The loops keep running after a match. A later neighbour that
                                    ' also falls inside the window, now measured from the snapped
                                    ' position, would move the piece again and replace chiffre2d.
                                    trg1 = 1


                                Else


                                    ' Refused drop: the piece goes back to wherever triangle33_2
                                    ' stands now, and the handler ends. No form is shown and
                                    ' compteurtriangle is not raised.
                                    triangle33_1.Top = triangle33_2.Top
                                    triangle33_1.Left = triangle33_2.Left

                                    Exit Sub

                                End If


                            End If

                        End If

                    End If
                Next


            Next
        Next


        '========================================================== partie d2


        If trg1 = 1 Then

            ' The piece is now snapped, so look for a placed piece exactly one step of 30 pixels
            ' to its right. There is no socle1 limit and no tolerance here; positions must match
            ' exactly, which works only because of the snap above.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = (triangle2) Then

                            If ctrl2.Enabled = False Then

                                ' This neighbour touches the piece's right side, so its g key is
                                ' read, and couleur must be 3 or 4.
                                couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g"

                                couleur_triangle()


                                If triangle33_1.Left + 30 = ctrl2.Left And triangle33_1.Top = ctrl2.Top Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"

                                        chiffrage()


                                        ' chiffre3g becomes the neighbour's operand for row 2,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg


                                        trd1 = 1

                                    Else

                                        ' A refused second side undoes the whole drop. The piece
                                        ' goes back to triangle33_2's spot and is enabled again,
                                        ' because the snap had disabled it.
                                        triangle33_1.Top = triangle33_2.Top
                                        triangle33_1.Left = triangle33_2.Left
                                        triangle33_1.Enabled = True

                                        Exit Sub

                                    End If


                                End If

                            End If

                        End If


                    Next


                Next
            Next

        End If


        If trg1 = 1 Then

            ' Lower side: a placed piece exactly 53 pixels below the snapped piece, at the same
            ' Left. Its h key must give couleur 2 or 4, and its number goes to chiffre4h for row
            ' 3.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = (triangle3) Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"

                                couleur_triangle()


                                If triangle33_1.Top + 53 = ctrl3.Top And triangle33_1.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"

                                        chiffrage()


                                        chiffre4h = chiffreh


                                        trh1 = 1

                                    Else


                                        ' Same undo as for the right side, including re-enabling
                                        ' the piece.
                                        triangle33_1.Top = triangle33_2.Top
                                        triangle33_1.Left = triangle33_2.Left
                                        triangle33_1.Enabled = True

                                        Exit Sub

                                    End If


                                End If

                            End If

                        End If


                    Next


                Next
            Next

        End If


        '#########################################################################Partie horizontale
        For h = 1 To 61
            ' Occupancy check on names whose second number is 1, 3 or 5. If any disabled one other
            ' than triangle33_1 sits exactly at this piece's position, the drop is undone. The
            ' check also runs when no anchor was found, but then it takes an exact hit on the raw
            ' drop point.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = (triangle4) Then

                        If ctrl4.Enabled = False Then

                            If triangle33_1.Top = ctrl4.Top And triangle33_1.Left = ctrl4.Left And ctrl4.Name <> "triangle33_1" Then

                                ' Enabled is set back to True because a snap above may have
                                ' disabled the piece; once it returns to triangle33_2's spot, it
                                ' must be movable again.
                                triangle33_1.Enabled = True

                                triangle33_1.Top = triangle33_2.Top
                                triangle33_1.Left = triangle33_2.Left

                                triangle33_1.Enabled = True

                                Exit Sub

                            End If

                        End If

                    End If
                Next
            Next


        Next


        ' Table 1 result: a new calculseul form is opened for this drop. Row 1 (chiffre1,
        ' chiffre2, signe1) always holds the anchor's number and chiffre1g; rows 2 and 3 depend on
        ' trd1 and trh1.
        If trg1 = 1 Then


            Dim resulttriangle As New calculseul

            resulttriangle.Show()


            ' operation picks the sign. For 1 (+), the neighbour's number comes first.
            If operation = 1 Then
                resulttriangle.chiffre1.Text = chiffre2d
                resulttriangle.chiffre2.Text = chiffre1g


                resulttriangle.signe1.Text = "+"

            Else

                If operation = 2 Then


                    ' For 2 (-), the value that compares greater comes first, so the difference is
                    ' never negative. With chiffre2d at 4 and chiffre1g at 9, the row reads 9 - 4;
                    ' on a tie, chiffre1g leads.
                    If chiffre2d > chiffre1g Then


                        resulttriangle.chiffre1.Text = chiffre2d
                        resulttriangle.chiffre2.Text = chiffre1g


                    Else

                        resulttriangle.chiffre1.Text = chiffre1g
                        resulttriangle.chiffre2.Text = chiffre2d


                    End If

                    resulttriangle.signe1.Text = "-"

                Else

                    If operation = 3 Then


                        ' For 3 (x), the order is random. Randomize reseeds from the system timer,
                        ' and Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. For
                        ' example, Rnd 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            resulttriangle.chiffre1.Text = chiffre2d
                            resulttriangle.chiffre2.Text = chiffre1g

                        Else


                            resulttriangle.chiffre1.Text = chiffre1g
                            resulttriangle.chiffre2.Text = chiffre2d


                        End If

                        resulttriangle.signe1.Text = "x"

                    Else

                        If operation = 4 Then


                            ' For 4 (:), the greater value again comes first, as for subtraction.
                            ' Any operation value outside 1 to 4 leaves the row's labels
                            ' untouched.
                            If chiffre2d > chiffre1g Then


                                resulttriangle.chiffre1.Text = chiffre2d
                                resulttriangle.chiffre2.Text = chiffre1g

                            Else


                                resulttriangle.chiffre1.Text = chiffre1g
                                resulttriangle.chiffre2.Text = chiffre2d


                            End If

                            resulttriangle.signe1.Text = ":"

                        End If

                    End If

                End If


            End If


            ' Row 2 is filled only when the right-hand neighbour matched. Its g number is set
            ' against chiffre1d, with the same ordering per operation as row 1.
            If trd1 = 1 Then


                If operation = 1 Then
                    resulttriangle.chiffre3.Text = chiffre3g
                    resulttriangle.chiffre4.Text = chiffre1d


                    resulttriangle.signe2.Text = "+"

                Else

                    If operation = 2 Then


                        If chiffre3g > chiffre1d Then


                            resulttriangle.chiffre3.Text = chiffre3g
                            resulttriangle.chiffre4.Text = chiffre1d

                        Else

                            resulttriangle.chiffre3.Text = chiffre1d
                            resulttriangle.chiffre4.Text = chiffre3g


                        End If

                        resulttriangle.signe2.Text = "-"

                    Else

                        If operation = 3 Then


                            Randomize()
                            mul = Int(2 * Rnd() + 1)

                            If mul = 1 Then

                                resulttriangle.chiffre3.Text = chiffre3g
                                resulttriangle.chiffre4.Text = chiffre1d

                            Else


                                resulttriangle.chiffre3.Text = chiffre1d
                                resulttriangle.chiffre4.Text = chiffre3g


                            End If

                            resulttriangle.signe2.Text = "x"

                        Else

                            If operation = 4 Then


                                If chiffre3g > chiffre1d Then


                                    resulttriangle.chiffre3.Text = chiffre3g
                                    resulttriangle.chiffre4.Text = chiffre1d

                                Else


                                    resulttriangle.chiffre3.Text = chiffre1d
                                    resulttriangle.chiffre4.Text = chiffre3g


                                End If

                                resulttriangle.signe2.Text = ":"

                            End If

                        End If

                    End If


                End If


            End If


            ' Row 3 is filled only when the lower neighbour matched. chiffre4h is set against
            ' chiffre1b under the same rules.
            If trh1 = 1 Then


                If operation = 1 Then
                    resulttriangle.chiffre5.Text = chiffre4h
                    resulttriangle.chiffre6.Text = chiffre1b


                    resulttriangle.signe3.Text = "+"

                Else

                    If operation = 2 Then


                        If chiffre4h > chiffre1b Then


                            resulttriangle.chiffre5.Text = chiffre4h
                            resulttriangle.chiffre6.Text = chiffre1b

                        Else

                            resulttriangle.chiffre5.Text = chiffre1b
                            resulttriangle.chiffre6.Text = chiffre4h


                        End If

                        resulttriangle.signe3.Text = "-"

                    Else

                        If operation = 3 Then


                            Randomize()
                            mul = Int(2 * Rnd() + 1)

                            If mul = 1 Then

                                resulttriangle.chiffre5.Text = chiffre4h
                                resulttriangle.chiffre6.Text = chiffre1b

                            Else


                                resulttriangle.chiffre5.Text = chiffre1b
                                resulttriangle.chiffre6.Text = chiffre4h


                            End If

                            resulttriangle.signe3.Text = "x"

                        Else

                            If operation = 4 Then


                                If chiffre4h > chiffre1b Then


                                    resulttriangle.chiffre5.Text = chiffre4h
                                    resulttriangle.chiffre6.Text = chiffre1b

                                Else


                                    resulttriangle.chiffre5.Text = chiffre1b
                                    resulttriangle.chiffre6.Text = chiffre4h


                                End If

                                resulttriangle.signe3.Text = ":"

                            End If

                        End If

                    End If


                End If


            End If


            ' A row whose neighbour was not found is filled with / and its resultat box is
            ' disabled, so the form offers input only for rows that have a real pair.
            If trd1 = 0 Then


                resulttriangle.chiffre3.Text = "/"
                resulttriangle.chiffre4.Text = "/"
                resulttriangle.resultat2.Text = "/"

                resulttriangle.resultat2.Enabled = False
            End If

            If trh1 = 0 Then


                resulttriangle.chiffre5.Text = "/"
                resulttriangle.chiffre6.Text = "/"
                resulttriangle.resultat3.Text = "/"

                resulttriangle.resultat3.Enabled = False
            End If


            ' With only row 1 in play, the total box is also set to / and disabled.
            If (trd1 = 0) And (trh1 = 0) Then


                resulttriangle.total.Text = "/"

                resulttriangle.total.Enabled = False
            End If


            '########################################################################### Multiplication


            If chiffremultiple = 1 Then

                ' When chiffremultiple is 1, each m label of an active row gets nombrechiffre
                ' followed by " x", e.g. 3 x for nombrechiffre 3. Rows 2 and 3 get theirs only
                ' when their flags are set.
                resulttriangle.m1.Text = nombrechiffre & " x"
                resulttriangle.m2.Text = nombrechiffre & " x"

                If (trd1 = 1) Then


                    resulttriangle.m3.Text = nombrechiffre & " x"
                    resulttriangle.m4.Text = nombrechiffre & " x"

                End If

                If (trh1 = 1) Then


                    resulttriangle.m5.Text = nombrechiffre & " x"
                    resulttriangle.m6.Text = nombrechiffre & " x"

                End If

            End If


        End If


        '############################################################################ --------------partie 2 table---------------------------------------
        If trg1 = 0 Then

            ' Table 2 runs only when table 1 found no anchor. It looks for a placed piece just to
            ' the right of the drop, with the snap cell 30 pixels to that piece's left.
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = (triangle) Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                ' The neighbour's left side faces this piece, so its g key is
                                ' read, and couleur must be 3 or 4.
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g"

                                couleur_triangle()



                                ' Window of ±10 pixels around (ctrl.Left - 30, ctrl.Top). For a
                                ' neighbour at Left 300, Top 120 and a drop at Left 262, Top 128,
                                ' the differences are -8 and 8, so the piece snaps to Left 270,
                                ' Top 120.
                                If triangle33_1.Top - ctrl.Top <= 10 And triangle33_1.Top - ctrl.Top >= -10 And triangle33_1.Left - (ctrl.Left - 30) <= 10 And triangle33_1.Left - (ctrl.Left - 30) >= -10 Then


                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "g"

                                        chiffrage()


                                        ' chiffre2g holds the anchor's number for row 1, paired
                                        ' with chiffre1d.
                                        chiffre2g = chiffreg


                                        triangle33_1.Top = ctrl.Top
                                        triangle33_1.Left = ctrl.Left - 30
                                        triangle33_1.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only here, on a table 2 snap, and this
                                        ' handler never resets it.
                                        gauche = 1

                                    Else


                                        triangle33_1.Top = triangle33_2.Top
                                        triangle33_1.Left = triangle33_2.Left

                                        Exit Sub

                                    End If


                                End If

                            End If

                        End If
                    Next


                Next
            Next


            '========================================================== partie d2


            If trg2 = 1 Then

                ' Second side for table 2: a placed piece exactly 30 pixels to the left of the
                ' snapped piece. Its d key must give couleur 1 or 4, and its number goes to
                ' chiffre3d and sets trd2.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = (triangle2) Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"

                                    couleur_triangle()


                                    If triangle33_1.Left - 30 = ctrl2.Left And triangle33_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"

                                            chiffrage()


                                            chiffre3d = chiffred


                                            trd2 = 1

                                        Else

                                            ' A refused left side undoes the snap and re-enables
                                            ' the piece before leaving.
                                            triangle33_1.Top = triangle33_2.Top
                                            triangle33_1.Left = triangle33_2.Left
                                            triangle33_1.Enabled = True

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

                ' The lower side is checked exactly as in table 1. It reuses chiffre4h and sets
                ' trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = (triangle3) Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"

                                    couleur_triangle()


                                    If triangle33_1.Top + 53 = ctrl3.Top And triangle33_1.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"

                                            chiffrage()


                                            chiffre4h = chiffreh


                                            trh2 = 1

                                        Else


                                            triangle33_1.Top = triangle33_2.Top
                                            triangle33_1.Left = triangle33_2.Left
                                            triangle33_1.Enabled = True

                                            Exit Sub

                                        End If


                                    End If

                                End If

                            End If


                        Next


                    Next
                Next

            End If


            '#########################################################################Partie horizontale
            For h = 1 To 61
                ' Same occupancy check as in table 1. It runs even when table 2 found no anchor,
                ' so the piece is also tested at its raw drop point.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = (triangle4) Then

                            If ctrl4.Enabled = False Then

                                If triangle33_1.Top = ctrl4.Top And triangle33_1.Left = ctrl4.Left And ctrl4.Name <> "triangle33_1" Then

                                    triangle33_1.Enabled = True

                                    triangle33_1.Top = triangle33_2.Top
                                    triangle33_1.Left = triangle33_2.Left

                                    triangle33_1.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If
                    Next
                Next


            Next

            ' Table 2 result: same layout as table 1, with the pairs swapped to match the sides.
            ' Row 1 holds chiffre2g against chiffre1d, and row 2 holds chiffre3d against
            ' chiffre1g.
            If trg2 = 1 Then

                Dim resulttriangle As New calculseul

                resulttriangle.Show()


                If operation = 1 Then
                    resulttriangle.chiffre1.Text = chiffre2g
                    resulttriangle.chiffre2.Text = chiffre1d


                    resulttriangle.signe1.Text = "+"

                Else

                    If operation = 2 Then


                        ' Greater value first for subtraction. With chiffre2g at 7 and chiffre1d
                        ' at 6, the row reads 7 - 6.
                        If chiffre2g > chiffre1d Then


                            resulttriangle.chiffre1.Text = chiffre2g
                            resulttriangle.chiffre2.Text = chiffre1d


                        Else

                            resulttriangle.chiffre1.Text = chiffre1d
                            resulttriangle.chiffre2.Text = chiffre2g


                        End If

                        resulttriangle.signe1.Text = "-"

                    Else

                        If operation = 3 Then


                            Randomize()
                            ' Same random order for x as in table 1: the draw gives 1 or 2 and
                            ' picks which number leads.
                            mul = Int(2 * Rnd() + 1)

                            If mul = 1 Then

                                resulttriangle.chiffre1.Text = chiffre2g
                                resulttriangle.chiffre2.Text = chiffre1d

                            Else


                                resulttriangle.chiffre1.Text = chiffre1d
                                resulttriangle.chiffre2.Text = chiffre2g


                            End If

                            resulttriangle.signe1.Text = "x"

                        Else

                            If operation = 4 Then


                                If chiffre2g > chiffre1d Then


                                    resulttriangle.chiffre1.Text = chiffre2g
                                    resulttriangle.chiffre2.Text = chiffre1d

                                Else


                                    resulttriangle.chiffre1.Text = chiffre1d
                                    resulttriangle.chiffre2.Text = chiffre2g


                                End If

                                resulttriangle.signe1.Text = ":"

                            End If

                        End If

                    End If


                End If


                ' Row 2 here pairs the left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then


                    If operation = 1 Then
                        resulttriangle.chiffre3.Text = chiffre3d
                        resulttriangle.chiffre4.Text = chiffre1g


                        resulttriangle.signe2.Text = "+"

                    Else

                        If operation = 2 Then


                            If chiffre3d > chiffre1g Then


                                resulttriangle.chiffre3.Text = chiffre3d
                                resulttriangle.chiffre4.Text = chiffre1g

                            Else

                                resulttriangle.chiffre3.Text = chiffre1g
                                resulttriangle.chiffre4.Text = chiffre3d


                            End If

                            resulttriangle.signe2.Text = "-"

                        Else

                            If operation = 3 Then


                                Randomize()
                                mul = Int(2 * Rnd() + 1)

                                If mul = 1 Then

                                    resulttriangle.chiffre3.Text = chiffre3d
                                    resulttriangle.chiffre4.Text = chiffre1g

                                Else


                                    resulttriangle.chiffre3.Text = chiffre1g
                                    resulttriangle.chiffre4.Text = chiffre3d


                                End If

                                resulttriangle.signe2.Text = "x"

                            Else

                                If operation = 4 Then


                                    If chiffre3d > chiffre1g Then


                                        resulttriangle.chiffre3.Text = chiffre3d
                                        resulttriangle.chiffre4.Text = chiffre1g

                                    Else


                                        resulttriangle.chiffre3.Text = chiffre1g
                                        resulttriangle.chiffre4.Text = chiffre3d


                                    End If

                                    resulttriangle.signe2.Text = ":"

                                End If

                            End If

                        End If


                    End If


                End If


                ' Row 3 pairs chiffre4h with chiffre1b, just as in table 1.
                If trh2 = 1 Then


                    If operation = 1 Then
                        resulttriangle.chiffre5.Text = chiffre4h
                        resulttriangle.chiffre6.Text = chiffre1b


                        resulttriangle.signe3.Text = "+"

                    Else

                        If operation = 2 Then


                            If chiffre4h > chiffre1b Then


                                resulttriangle.chiffre5.Text = chiffre4h
                                resulttriangle.chiffre6.Text = chiffre1b

                            Else

                                resulttriangle.chiffre5.Text = chiffre1b
                                resulttriangle.chiffre6.Text = chiffre4h


                            End If

                            resulttriangle.signe3.Text = "-"

                        Else

                            If operation = 3 Then


                                Randomize()
                                mul = Int(2 * Rnd() + 1)

                                If mul = 1 Then

                                    resulttriangle.chiffre5.Text = chiffre4h
                                    resulttriangle.chiffre6.Text = chiffre1b

                                Else


                                    resulttriangle.chiffre5.Text = chiffre1b
                                    resulttriangle.chiffre6.Text = chiffre4h


                                End If

                                resulttriangle.signe3.Text = "x"

                            Else

                                If operation = 4 Then


                                    If chiffre4h > chiffre1b Then


                                        resulttriangle.chiffre5.Text = chiffre4h
                                        resulttriangle.chiffre6.Text = chiffre1b

                                    Else


                                        resulttriangle.chiffre5.Text = chiffre1b
                                        resulttriangle.chiffre6.Text = chiffre4h


                                    End If

                                    resulttriangle.signe3.Text = ":"

                                End If

                            End If

                        End If


                    End If


                End If


                ' Rows without a matched neighbour show / and have their resultat box disabled;
                ' the total follows when both extra rows are missing.
                If trd2 = 0 Then


                    resulttriangle.chiffre3.Text = "/"
                    resulttriangle.chiffre4.Text = "/"
                    resulttriangle.resultat2.Text = "/"

                    resulttriangle.resultat2.Enabled = False
                End If

                If trh2 = 0 Then


                    resulttriangle.chiffre5.Text = "/"
                    resulttriangle.chiffre6.Text = "/"
                    resulttriangle.resultat3.Text = "/"

                    resulttriangle.resultat3.Enabled = False
                End If


                If (trd2 = 0) And (trh2 = 0) Then


                    resulttriangle.total.Text = "/"

                    resulttriangle.total.Enabled = False
                End If


                '########################################################################### Multiplication


                If chiffremultiple = 1 Then

                    ' Same m label marking as in table 1, driven by trd2 and trh2.
                    resulttriangle.m1.Text = nombrechiffre & " x"
                    resulttriangle.m2.Text = nombrechiffre & " x"

                    If (trd2 = 1) Then


                        resulttriangle.m3.Text = nombrechiffre & " x"
                        resulttriangle.m4.Text = nombrechiffre & " x"

                    End If

                    If (trh2 = 1) Then


                        resulttriangle.m5.Text = nombrechiffre & " x"
                        resulttriangle.m6.Text = nombrechiffre & " x"

                    End If

                End If


            End If
        End If
        '############################################################################################## --------------partie 3 table---------------------------------------


        If trg1 = 0 And trg2 = 0 Then

            ' Table 3 runs only when neither side gave an anchor. It looks for a placed piece
            ' directly below the drop, with the snap cell 53 pixels above it.
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = (triangle) Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                ' The piece would rest on this neighbour, so the neighbour's h key
                                ' is read, and couleur must be 2 or 4.
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "h"

                                couleur_triangle()



                                ' Top - ctrl.Top + 53 near 0 means the drop sits about 53 pixels
                                ' above the neighbour. For a neighbour at Top 300, Left 150 and a
                                ' drop at Top 250, Left 155, the values are 3 and 5, so the piece
                                ' snaps to Top 247, Left 150.
                                If triangle33_1.Top - ctrl.Top + 53 <= 10 And triangle33_1.Top - ctrl.Top + 53 >= -10 And triangle33_1.Left - ctrl.Left <= 10 And triangle33_1.Left - ctrl.Left >= -10 Then


                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "h"

                                        chiffrage()


                                        ' chiffre2h is the anchor's number for row 1, paired with
                                        ' chiffre1b.
                                        chiffre2h = chiffreh


                                        triangle33_1.Top = ctrl.Top - 53
                                        triangle33_1.Left = ctrl.Left
                                        triangle33_1.Enabled = False

                                        trg3 = 1


                                    Else


                                        triangle33_1.Top = triangle33_2.Top
                                        triangle33_1.Left = triangle33_2.Left

                                        Exit Sub

                                    End If


                                End If

                            End If

                        End If
                    Next


                Next
            Next


            '========================================================== partie d2


            If trg3 = 1 Then

                ' Left side of a piece resting on a bottom anchor: the d key must give couleur 1
                ' or 4, which stores chiffre3d and sets trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = (triangle2) Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"

                                    couleur_triangle()


                                    If triangle33_1.Left - 30 = ctrl2.Left And triangle33_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"

                                            chiffrage()


                                            chiffre3d = chiffred


                                            trd3 = 1

                                        Else

                                            triangle33_1.Top = triangle33_2.Top
                                            triangle33_1.Left = triangle33_2.Left
                                            triangle33_1.Enabled = True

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

                ' The right side is checked too. A g key with couleur 3 or 4 stores chiffre3g and
                ' sets the same trd3 flag as the left side.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = (triangle3) Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g"

                                    couleur_triangle()


                                    If triangle33_1.Left + 30 = ctrl3.Left And triangle33_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"

                                            chiffrage()


                                            chiffre3g = chiffreg


                                            trd3 = 1

                                        Else


                                            triangle33_1.Top = triangle33_2.Top
                                            triangle33_1.Left = triangle33_2.Left
                                            triangle33_1.Enabled = True

                                            Exit Sub

                                        End If


                                    End If

                                End If

                            End If


                        Next


                    Next
                Next

            End If

            '#########################################################################Partie horizontale
            For h = 1 To 61
                ' Same occupancy check as in the other tables. It runs whether or not table 3
                ' found an anchor.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = (triangle4) Then

                            If ctrl4.Enabled = False Then

                                If triangle33_1.Top = ctrl4.Top And triangle33_1.Left = ctrl4.Left And ctrl4.Name <> "triangle33_1" Then

                                    triangle33_1.Enabled = True

                                    triangle33_1.Top = triangle33_2.Top
                                    triangle33_1.Left = triangle33_2.Left

                                    triangle33_1.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If
                    Next
                Next


            Next

            ' Table 3 result: row 1 holds chiffre2h against chiffre1b, and row 2, when trd3 is
            ' set, shows chiffre3d against chiffre1g.
            If trg3 = 1 Then

                Dim resulttriangle As New calculseul

                resulttriangle.Show()


                If operation = 1 Then
                    resulttriangle.chiffre1.Text = chiffre2h
                    resulttriangle.chiffre2.Text = chiffre1b


                    resulttriangle.signe1.Text = "+"

                Else

                    If operation = 2 Then


                        ' Greater value first for subtraction. With chiffre2h at 5 and chiffre1b
                        ' at 9, the row reads 9 - 5.
                        If chiffre2h > chiffre1b Then


                            resulttriangle.chiffre1.Text = chiffre2h
                            resulttriangle.chiffre2.Text = chiffre1b


                        Else

                            resulttriangle.chiffre1.Text = chiffre1b
                            resulttriangle.chiffre2.Text = chiffre2h


                        End If

                        resulttriangle.signe1.Text = "-"

                    Else

                        If operation = 3 Then


                            Randomize()
                            mul = Int(2 * Rnd() + 1)

                            If mul = 1 Then

                                resulttriangle.chiffre1.Text = chiffre2h
                                resulttriangle.chiffre2.Text = chiffre1b

                            Else


                                resulttriangle.chiffre1.Text = chiffre1b
                                resulttriangle.chiffre2.Text = chiffre2h


                            End If

                            resulttriangle.signe1.Text = "x"

                        Else

                            If operation = 4 Then


                                If chiffre2h > chiffre1b Then


                                    resulttriangle.chiffre1.Text = chiffre2h
                                    resulttriangle.chiffre2.Text = chiffre1b

                                Else


                                    resulttriangle.chiffre1.Text = chiffre1b
                                    resulttriangle.chiffre2.Text = chiffre2h


                                End If

                                resulttriangle.signe1.Text = ":"

                            End If

                        End If

                    End If


                End If


                If trd3 = 1 Then


                    If operation = 1 Then
                        resulttriangle.chiffre3.Text = chiffre3d
                        resulttriangle.chiffre4.Text = chiffre1g


                        resulttriangle.signe2.Text = "+"

                    Else

                        If operation = 2 Then


                            If chiffre3d > chiffre1g Then


                                resulttriangle.chiffre3.Text = chiffre3d
                                resulttriangle.chiffre4.Text = chiffre1g

                            Else

                                resulttriangle.chiffre3.Text = chiffre1g
                                resulttriangle.chiffre4.Text = chiffre3d


                            End If

                            resulttriangle.signe2.Text = "-"

                        Else

                            If operation = 3 Then


                                Randomize()
                                mul = Int(2 * Rnd() + 1)

                                If mul = 1 Then

                                    resulttriangle.chiffre3.Text = chiffre3d
                                    resulttriangle.chiffre4.Text = chiffre1g

                                Else


                                    resulttriangle.chiffre3.Text = chiffre1g
                                    resulttriangle.chiffre4.Text = chiffre3d


                                End If

                                resulttriangle.signe2.Text = "x"

                            Else

                                If operation = 4 Then


                                    If chiffre3d > chiffre1g Then


                                        resulttriangle.chiffre3.Text = chiffre3d
                                        resulttriangle.chiffre4.Text = chiffre1g

                                    Else


                                        resulttriangle.chiffre3.Text = chiffre1g
                                        resulttriangle.chiffre4.Text = chiffre3d


                                    End If

                                    resulttriangle.signe2.Text = ":"

                                End If

                            End If

                        End If


                    End If


                End If

                ' Row 3 pairs chiffre4h with chiffre1b when trh3 is 1.
                If trh3 = 1 Then


                    If operation = 1 Then
                        resulttriangle.chiffre5.Text = chiffre4h
                        resulttriangle.chiffre6.Text = chiffre1b


                        resulttriangle.signe3.Text = "+"

                    Else

                        If operation = 2 Then


                            If chiffre4h > chiffre1b Then


                                resulttriangle.chiffre5.Text = chiffre4h
                                resulttriangle.chiffre6.Text = chiffre1b

                            Else

                                resulttriangle.chiffre5.Text = chiffre1b
                                resulttriangle.chiffre6.Text = chiffre4h


                            End If

                            resulttriangle.signe3.Text = "-"

                        Else

                            If operation = 3 Then


                                Randomize()
                                mul = Int(2 * Rnd() + 1)

                                If mul = 1 Then

                                    resulttriangle.chiffre5.Text = chiffre4h
                                    resulttriangle.chiffre6.Text = chiffre1b

                                Else


                                    resulttriangle.chiffre5.Text = chiffre1b
                                    resulttriangle.chiffre6.Text = chiffre4h


                                End If

                                resulttriangle.signe3.Text = "x"

                            Else

                                If operation = 4 Then


                                    If chiffre4h > chiffre1b Then


                                        resulttriangle.chiffre5.Text = chiffre4h
                                        resulttriangle.chiffre6.Text = chiffre1b

                                    Else


                                        resulttriangle.chiffre5.Text = chiffre1b
                                        resulttriangle.chiffre6.Text = chiffre4h


                                    End If

                                    resulttriangle.signe3.Text = ":"

                                End If

                            End If

                        End If


                    End If


                End If

                ' Rows without a matched neighbour show / and have their resultat box disabled;
                ' the total follows when both extra rows are missing.
                If trd3 = 0 Then


                    resulttriangle.chiffre3.Text = "/"
                    resulttriangle.chiffre4.Text = "/"
                    resulttriangle.resultat2.Text = "/"

                    resulttriangle.resultat2.Enabled = False
                End If

                If trh3 = 0 Then


                    resulttriangle.chiffre5.Text = "/"
                    resulttriangle.chiffre6.Text = "/"
                    resulttriangle.resultat3.Text = "/"

                    resulttriangle.resultat3.Enabled = False
                End If


                If (trd3 = 0) And (trh3 = 0) Then


                    resulttriangle.total.Text = "/"

                    resulttriangle.total.Enabled = False
                End If


                '########################################################################### Multiplication


                If chiffremultiple = 1 Then

                    ' Same m label marking as in the other tables, driven by trd3 and trh3.
                    resulttriangle.m1.Text = nombrechiffre & " x"
                    resulttriangle.m2.Text = nombrechiffre & " x"

                    If (trd3 = 1) Then


                        resulttriangle.m3.Text = nombrechiffre & " x"
                        resulttriangle.m4.Text = nombrechiffre & " x"

                    End If

                    If (trh3 = 1) Then


                        resulttriangle.m5.Text = nombrechiffre & " x"
                        resulttriangle.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If

        End If


        ' An accepted snap from any table raises compteurtriangle and shows it in compteur.
        ' Refused drops leave earlier through Exit Sub and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then


            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If


        ' No table found an anchor, so the piece returns to triangle33_2's position. It stays
        ' enabled, because only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle33_1.Top = triangle33_2.Top
            triangle33_1.Left = triangle33_2.Left


        End If

    End Sub

End Class
