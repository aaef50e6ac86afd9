' Handles the release of the draggable piece triangle27_5 on panel1: a right click swaps it for
' triangle27_6, and any other release tries to snap it next to a piece already placed. Three
' placement attempts run in a fixed order: to the right of a placed piece, then to its left, then
' above it, each only if the earlier ones found no anchor. After an anchor is found, other placed
' pieces touching the new spot are checked, and every touching edge must pass a couleur test or
' the piece goes back to triangle27_2's position. Each accepted edge pair becomes one row of a new
' calculseul form, with operands and sign chosen from the shared operation value, and
' compteurtriangle rises by one for each drop that is snapped and not rejected. Placed pieces are
' recognised by Enabled = False, and matching and pairing work through form-level fields shared
' with couleur_triangle and chiffrage.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs when a mouse button is released over triangle27_5. Only the value 2 takes the swap
    ''' path; 1 also clears _MouseDown, and any other button value skips that reset but still runs
    ''' all the placement checks below.
    ''' </summary>
    Private Sub triangle27_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_5.MouseUpEvent
        ' On a right click, triangle27_6 is shown in place of this piece. The handler leaves here,
        ' so the drop checks below do not run on triangle27_5.
        If e.button = 2 Then
            Me.triangle27_5.Visible = False
            Me.triangle27_6.Visible = True
            Me.triangle27_6.BringToFront()
            Exit Sub
        End If
        ' The left button clears the form's _MouseDown flag before the placement logic runs.
        If e.button = 1 Then
            Me._MouseDown = False
        End If
        ' The nine flags are fields, not locals, so each release must reset them; otherwise a 1
        ' left from an earlier drop would make a later attempt skip or fill a form row it never
        ' matched. trg1, trg2 and trg3 record which snap attempt found an anchor, and the d and h
        ' flags with the same number record whether a second or third edge pair was found for that
        ' attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers of this piece: chiffre1g is paired with a neighbour on its left, chiffre1d
        ' with one on its right, and chiffre1b with one 53 pixels below it, in every form row
        ' built below.
        chiffre1g = 4
        chiffre1d = 7
        chiffre1b = 5


        ' First attempt: find a placed piece to serve as an anchor, with this piece landing 30
        ' pixels to its right. Names are built for a from 1 to 61 and b in 2, 4, 6, so only
        ' even-suffixed pieces can be anchors, and each name is matched by scanning every control
        ' in panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                ' The built name is only compared with control names; a name that no control
                ' carries matches nothing and is skipped.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Me.panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Enabled = False marks an already placed piece. The Top test keeps only
                        ' pieces higher than socle1.Top minus one piece height; for example with
                        ' socle1.Top 500 and a height of 53, a piece at Top 447 or lower on screen
                        ' is never an anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "12_4" and couleur1 becomes "coul12_4d"; the
                            ' length 12 only has to reach the end of the name. The letter d is the
                            ' one used when this piece sits to the anchor's right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur_triangle is called right after couleur1 is set and couleur
                            ' is tested just after it, so this order must be kept.
                            couleur_triangle()
                            ' Snap tolerance: the Top difference and the difference between this
                            ' piece's Left and the anchor's Left plus 30 must both lie in -10..10.
                            ' An anchor at Left 200, Top 100 accepts a drop at Left 236, Top 95
                            ' (differences 6 and -5) and snaps it to Left 230, Top 100.
                            If triangle27_5.Top - ctrl.Top <= 10 And triangle27_5.Top - ctrl.Top >= -10 And triangle27_5.Left - (ctrl.Left + 30) <= 10 And triangle27_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 3 or 4 accepts this edge; any other value sends the
                                ' piece back to triangle27_2's spot and ends the handler before
                                ' any form or counter update.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre is given the same name as couleur1 so chiffrage
                                    ' works on the same anchor edge; chiffred is read right after
                                    ' the call and kept as row 1's number from the anchor.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is put on the exact snapped spot, because the
                                    ' neighbour tests that follow compare positions with = and
                                    ' rely on it.
                                    triangle27_5.Top = ctrl.Top
                                    triangle27_5.Left = ctrl.Left + 30
                                    ' Disabling gives this piece the same placed mark that all the
                                    ' loops use to find placed pieces.
                                    triangle27_5.Enabled = False
                                    ' trg1 = 1 makes the neighbour searches and the form below
                                    ' run, and blocks the second and third attempts.
                                    trg1 = 1
                                Else
                                    ' A colour mismatch on the anchor ends the whole drop here,
                                    ' with no counter change.
                                    triangle27_5.Top = triangle27_2.Top
                                    triangle27_5.Left = triangle27_2.Left
                                    Exit Sub


                                End If

                            End If
                        End If
                    End If


                Next
            Next
        Next
        ' Second edge for the first attempt: a placed piece at this piece's Left plus 30 and the
        ' same Top is on its right side; its g edge is tested and paired with chiffre1d.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    ' The same even-suffix names are scanned, so triangle27_5 itself is never a
                    ' candidate here.
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor search, no height filter applies to neighbours;
                            ' any placed piece at the exact spot counts.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                ' Exact equality works because the piece was just moved onto the
                                ' anchor's grid: an anchor at Left 200 puts this piece at 230, so
                                ' a right neighbour must be at Left 260 and the same Top.
                                If triangle27_5.Left + 30 = ctrl2.Left And triangle27_5.Top = ctrl2.Top Then

                                    ' Couleur 1 or 4 accepts a g edge, as 3 or 4 accepts a d edge.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg, read after chiffrage, becomes row 2's number
                                        ' from the neighbour.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' This mismatch happens after the snap, so the piece is
                                        ' both moved back and re-enabled, undoing the placed mark.
                                        triangle27_5.Top = triangle27_2.Top
                                        triangle27_5.Left = triangle27_2.Left
                                        triangle27_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If
        ' Third edge for the first attempt: a placed piece exactly 53 pixels lower at the same
        ' Left; its h edge needs couleur 2 or 4 and is paired with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' For example, this piece at Top 100, Left 230 pairs with a placed
                                ' piece at Top 153, Left 230.
                                If triangle27_5.Top + 53 = ctrl3.Top And triangle27_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffreh becomes row 3's number from the lower
                                        ' neighbour.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle27_5.Top = triangle27_2.Top
                                        triangle27_5.Left = triangle27_2.Left
                                        triangle27_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next

                Next

            Next

        End If


        ' Overlap check, run whatever the first attempt found: odd-suffixed names 1, 3 and 5 are
        ' scanned, and a placed one at exactly this piece's position sends it back and re-enables
        ' it. Because this exits, a drop onto an occupied spot shows no form and adds nothing to
        ' the count.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle27_5 has the odd suffix 5
                            ' itself and always sits at its own position.
                            If triangle27_5.Top = ctrl4.Top And triangle27_5.Left = ctrl4.Left And ctrl4.Name <> "triangle27_5" Then
                                triangle27_5.Enabled = True
                                triangle27_5.Top = triangle27_2.Top
                                triangle27_5.Left = triangle27_2.Left
                                triangle27_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If


                Next
            Next
        Next

        ' Only a snapped first attempt builds a form; a new calculseul is created and shown on
        ' every successful drop, and its fields are filled after Show.
        If trg1 = 1 Then

            Dim form7 As New calculseul
            form7.Show()


            ' Row 1 pairs the anchor's chiffre2d with chiffre1g; operation 1 keeps that order with
            ' a plus sign.
            If operation = 1 Then
                form7.chiffre1.Text = chiffre2d
                form7.chiffre2.Text = chiffre1g
                form7.signe1.Text = "+"

            Else
                ' For subtraction the value that compares greater goes first: with chiffre2d 3 and
                ' chiffre1g 4 the row reads 4 - 3. Equal values take the Else branch and put
                ' chiffre1g first.
                If operation = 2 Then
                    If chiffre2d > chiffre1g Then
                        form7.chiffre1.Text = chiffre2d
                        form7.chiffre2.Text = chiffre1g

                    Else
                        form7.chiffre1.Text = chiffre1g
                        form7.chiffre2.Text = chiffre2d

                    End If
                    form7.signe1.Text = "-"

                Else
                    If operation = 3 Then

                        ' Rnd gives a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int
                        ' yields 1 or 2, picking the operand order of the product at random.
                        ' Randomize reseeds from the system timer before each draw.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            form7.chiffre1.Text = chiffre2d
                            form7.chiffre2.Text = chiffre1g
                        Else
                            form7.chiffre1.Text = chiffre1g
                            form7.chiffre2.Text = chiffre2d

                        End If
                        form7.signe1.Text = "x"
                    Else
                        ' Division also puts the greater-comparing value first. An operation value
                        ' outside 1 to 4 leaves row 1's operands and sign unset.
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                form7.chiffre1.Text = chiffre2d
                                form7.chiffre2.Text = chiffre1g
                            Else
                                form7.chiffre1.Text = chiffre1g
                                form7.chiffre2.Text = chiffre2d

                            End If
                            form7.signe1.Text = ":"

                        End If

                    End If
                End If

            End If
            ' Row 2 is filled only when the right-side neighbour matched, pairing chiffre3g with
            ' chiffre1d under the same four rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    form7.chiffre3.Text = chiffre3g
                    form7.chiffre4.Text = chiffre1d
                    form7.signe2.Text = "+"

                Else
                    If operation = 2 Then
                        ' Example: chiffre3g 2 and chiffre1d 7 take the Else branch and show 7 -
                        ' 2.
                        If chiffre3g > chiffre1d Then
                            form7.chiffre3.Text = chiffre3g
                            form7.chiffre4.Text = chiffre1d

                        Else
                            form7.chiffre3.Text = chiffre1d
                            form7.chiffre4.Text = chiffre3g

                        End If
                        form7.signe2.Text = "-"

                    Else
                        If operation = 3 Then

                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                form7.chiffre3.Text = chiffre3g
                                form7.chiffre4.Text = chiffre1d

                            Else
                                form7.chiffre3.Text = chiffre1d
                                form7.chiffre4.Text = chiffre3g

                            End If
                            form7.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    form7.chiffre3.Text = chiffre3g
                                    form7.chiffre4.Text = chiffre1d
                                Else
                                    form7.chiffre3.Text = chiffre1d
                                    form7.chiffre4.Text = chiffre3g

                                End If
                                form7.signe2.Text = ":"

                            End If

                        End If
                    End If

                End If

            End If

            ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    form7.chiffre5.Text = chiffre4h
                    form7.chiffre6.Text = chiffre1b
                    form7.signe3.Text = "+"

                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            form7.chiffre5.Text = chiffre4h
                            form7.chiffre6.Text = chiffre1b

                        Else
                            form7.chiffre5.Text = chiffre1b
                            form7.chiffre6.Text = chiffre4h

                        End If
                        form7.signe3.Text = "-"

                    Else
                        If operation = 3 Then

                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                form7.chiffre5.Text = chiffre4h
                                form7.chiffre6.Text = chiffre1b
                            Else
                                form7.chiffre5.Text = chiffre1b
                                form7.chiffre6.Text = chiffre4h

                            End If
                            form7.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    form7.chiffre5.Text = chiffre4h
                                    form7.chiffre6.Text = chiffre1b

                                Else
                                    form7.chiffre5.Text = chiffre1b
                                    form7.chiffre6.Text = chiffre4h

                                End If
                                form7.signe3.Text = ":"

                            End If

                        End If
                    End If

                End If

            End If

            ' A row with no matched neighbour shows "/" in both operands and its result control is
            ' disabled.
            If trd1 = 0 Then
                form7.chiffre3.Text = "/"
                form7.chiffre4.Text = "/"
                form7.resultat2.Text = "/"
                form7.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                form7.chiffre5.Text = "/"
                form7.chiffre6.Text = "/"
                form7.resultat3.Text = "/"
                form7.resultat3.Enabled = False


            End If
            ' The total is disabled only when both extra rows are empty, so a form with row 1
            ' alone has no total.
            If trd1 = 0 And trh1 = 0 Then
                form7.total.Text = "/"
                form7.total.Enabled = False

            End If

            ' When chiffremultiple is 1, the m label beside each filled operand shows
            ' nombrechiffre followed by " x"; m1 and m2 always belong to row 1, the others only to
            ' matched rows.
            If chiffremultiple = 1 Then
                form7.m1.Text = nombrechiffre & " x"
                form7.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    form7.m3.Text = nombrechiffre & " x"
                    form7.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    form7.m5.Text = nombrechiffre & " x"
                    form7.m6.Text = nombrechiffre & " x"

                End If

            End If


        End If

        ' Second attempt, tried only when the first found no anchor: this piece lands 30 pixels to
        ' the left of a placed piece, whose g edge must have couleur 1 or 4.
        If trg1 = 0 Then

            '%%%%%%%%%%%%%%% si on pose les triangles gauches %%%%%%%%%%%%%

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 tolerance, now around the anchor's Left minus 30: an
                                ' anchor at Left 200, Top 100 accepts a drop at Left 165, Top 108
                                ' (differences -5 and 8) and snaps it to Left 170, Top 100.
                                If triangle27_5.Top - ctrl.Top <= 10 And triangle27_5.Top - ctrl.Top >= -10 And triangle27_5.Left - (ctrl.Left - 30) <= 10 And triangle27_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes row 1's number from the anchor, paired
                                        ' with chiffre1d since the anchor is on this piece's
                                        ' right.
                                        chiffre2g = chiffreg
                                        triangle27_5.Top = ctrl.Top
                                        triangle27_5.Left = ctrl.Left - 30
                                        triangle27_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle27_5.Top = triangle27_2.Top
                                        triangle27_5.Left = triangle27_2.Left
                                        ' As in the first attempt, a colour mismatch on the anchor
                                        ' ends the drop with no count.
                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Other side: a placed piece exactly 30 pixels to the left at the same Top is tested
            ' on its d edge with couleur 3 or 4, giving chiffre3d for row 2, paired with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    ' Example: this piece snapped to Left 170 needs a left
                                    ' neighbour at Left 140 and the same Top.
                                    If triangle27_5.Left - 30 = ctrl2.Left And triangle27_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle27_5.Top = triangle27_2.Top
                                            triangle27_5.Left = triangle27_2.Left
                                            triangle27_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Lower neighbour as before: 53 pixels down, h edge, couleur 2 or 4, giving chiffre4h
            ' and trh2 for row 3.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle27_5.Top + 53 = ctrl3.Top And triangle27_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle27_5.Top = triangle27_2.Top
                                            triangle27_5.Left = triangle27_2.Left
                                            triangle27_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs again because the piece may now sit on a new snapped spot
            ' that the earlier check never saw.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle27_5.Top = ctrl4.Top And triangle27_5.Left = ctrl4.Left And ctrl4.Name <> "triangle27_5" Then
                                    triangle27_5.Enabled = True
                                    triangle27_5.Top = triangle27_2.Top
                                    triangle27_5.Left = triangle27_2.Left
                                    triangle27_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If


                    Next
                Next
            Next

            ' Form for the second attempt: row 1 pairs chiffre2g with chiffre1d, row 2 chiffre3d
            ' with chiffre1g and row 3 chiffre4h with chiffre1b, with the same sign and ordering
            ' rules.
            If trg2 = 1 Then
                Dim form7 As New calculseul
                form7.Show()


                If operation = 1 Then
                    form7.chiffre1.Text = chiffre2g
                    form7.chiffre2.Text = chiffre1d
                    form7.signe1.Text = "+"

                Else
                    If operation = 2 Then
                        ' Example: chiffre2g 9 and chiffre1d 7 show 9 - 7.
                        If chiffre2g > chiffre1d Then
                            form7.chiffre1.Text = chiffre2g
                            form7.chiffre2.Text = chiffre1d

                        Else
                            form7.chiffre1.Text = chiffre1d
                            form7.chiffre2.Text = chiffre2g

                        End If
                        form7.signe1.Text = "-"

                    Else
                        If operation = 3 Then

                            Randomize()
                            ' Same draw as above: mul is 1 or 2, each about equally likely.
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                form7.chiffre1.Text = chiffre2g
                                form7.chiffre2.Text = chiffre1d

                            Else
                                form7.chiffre1.Text = chiffre1d
                                form7.chiffre2.Text = chiffre2g

                            End If
                            form7.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    form7.chiffre1.Text = chiffre2g
                                    form7.chiffre2.Text = chiffre1d

                                Else
                                    form7.chiffre1.Text = chiffre1d
                                    form7.chiffre2.Text = chiffre2g

                                End If
                                form7.signe1.Text = ":"

                            End If

                        End If
                    End If

                End If

                ' Row 2 follows the right-hand pairing swapped for this side: the neighbour's
                ' chiffre3d against chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        form7.chiffre3.Text = chiffre3d
                        form7.chiffre4.Text = chiffre1g
                        form7.signe2.Text = "+"

                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                form7.chiffre3.Text = chiffre3d
                                form7.chiffre4.Text = chiffre1g

                            Else
                                form7.chiffre3.Text = chiffre1g
                                form7.chiffre4.Text = chiffre3d

                            End If
                            form7.signe2.Text = "-"

                        Else
                            If operation = 3 Then

                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    form7.chiffre3.Text = chiffre3d
                                    form7.chiffre4.Text = chiffre1g

                                Else
                                    form7.chiffre3.Text = chiffre1g
                                    form7.chiffre4.Text = chiffre3d

                                End If
                                form7.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        form7.chiffre3.Text = chiffre3d
                                        form7.chiffre4.Text = chiffre1g
                                    Else
                                        form7.chiffre3.Text = chiffre1g
                                        form7.chiffre4.Text = chiffre3d

                                    End If
                                    form7.signe2.Text = ":"

                                End If

                            End If
                        End If

                    End If

                End If


                ' Row 3 is built exactly as in the first attempt's form.
                If trh2 = 1 Then
                    If operation = 1 Then
                        form7.chiffre5.Text = chiffre4h
                        form7.chiffre6.Text = chiffre1b
                        form7.signe3.Text = "+"

                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                form7.chiffre5.Text = chiffre4h
                                form7.chiffre6.Text = chiffre1b
                            Else
                                form7.chiffre5.Text = chiffre1b
                                form7.chiffre6.Text = chiffre4h

                            End If
                            form7.signe3.Text = "-"

                        Else
                            If operation = 3 Then

                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    form7.chiffre5.Text = chiffre4h
                                    form7.chiffre6.Text = chiffre1b
                                Else
                                    form7.chiffre5.Text = chiffre1b
                                    form7.chiffre6.Text = chiffre4h

                                End If
                                form7.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        form7.chiffre5.Text = chiffre4h
                                        form7.chiffre6.Text = chiffre1b
                                    Else
                                        form7.chiffre5.Text = chiffre1b
                                        form7.chiffre6.Text = chiffre4h

                                    End If
                                    form7.signe3.Text = ":"

                                End If

                            End If
                        End If

                    End If

                End If

                ' Empty rows are marked and disabled as in the first attempt.
                If trd2 = 0 Then
                    form7.chiffre3.Text = "/"
                    form7.chiffre4.Text = "/"
                    form7.resultat2.Text = "/"
                    form7.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    form7.chiffre5.Text = "/"
                    form7.chiffre6.Text = "/"
                    form7.resultat3.Text = "/"
                    form7.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    form7.total.Text = "/"
                    form7.total.Enabled = False

                End If
                ' The m labels follow the same rule as the first attempt, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    form7.m1.Text = nombrechiffre & " x"
                    form7.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        form7.m3.Text = nombrechiffre & " x"
                        form7.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        form7.m5.Text = nombrechiffre & " x"
                        form7.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Third attempt, only when neither side snap found an anchor: this piece lands 53 pixels
        ' above a placed piece, whose h edge must have couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.panel1.Controls
                        If ctrl.Name = triangle Then


                            ' The same height filter on anchors applies as in the side attempts.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 makes the target the anchor's Top minus 53: an anchor
                                ' at Top 300, Left 230 accepts a drop at Top 251, Left 236 (251 -
                                ' 300 + 53 = 4, and 6 on Left) and snaps it to Top 247, Left 230.
                                If triangle27_5.Top - ctrl.Top + 53 <= 10 And triangle27_5.Top - ctrl.Top + 53 >= -10 And triangle27_5.Left - ctrl.Left <= 10 And triangle27_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h, from the piece below, is paired with
                                        ' chiffre1b in row 1.
                                        chiffre2h = chiffreh
                                        triangle27_5.Top = ctrl.Top - 53
                                        triangle27_5.Left = ctrl.Left
                                        triangle27_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle27_5.Top = triangle27_2.Top
                                        triangle27_5.Left = triangle27_2.Left
                                        Exit Sub


                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Neighbour 30 pixels to the left at the same Top, tested on its d edge with couleur 3
            ' or 4; a match fills chiffre3d and sets trd3 for row 2.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    ' Exact positions again: this piece at Left 230 needs a left
                                    ' neighbour at Left 200.
                                    If triangle27_5.Left - 30 = ctrl2.Left And triangle27_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle27_5.Top = triangle27_2.Top
                                            triangle27_5.Left = triangle27_2.Left
                                            triangle27_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Neighbour 30 pixels to the right at the same Top, tested on its g edge with couleur
            ' 1 or 4; a match writes chiffre3g and also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle27_5.Left + 30 = ctrl3.Left And triangle27_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle27_5.Top = triangle27_2.Top
                                            triangle27_5.Left = triangle27_2.Left
                                            triangle27_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check for the position set by the third attempt, with the same rule and exit
            ' as before.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle27_5.Top = ctrl4.Top And triangle27_5.Left = ctrl4.Left And ctrl4.Name <> "triangle27_5" Then
                                    triangle27_5.Enabled = True
                                    triangle27_5.Top = triangle27_2.Top
                                    triangle27_5.Left = triangle27_2.Left
                                    triangle27_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If


                    Next
                Next
            Next

            ' Form for the third attempt, held in calculseulform: row 1 pairs chiffre2h with
            ' chiffre1b, row 2 chiffre3d with chiffre1g, and row 3 uses chiffre4h with chiffre1b.
            If trg3 = 1 Then

                Dim calculseulform As New calculseul

                calculseulform.Show()

                If operation = 1 Then
                    calculseulform.chiffre1.Text = chiffre2h
                    calculseulform.chiffre2.Text = chiffre1b
                    calculseulform.signe1.Text = "+"

                Else
                    If operation = 2 Then
                        ' Example: chiffre2h 8 and chiffre1b 5 show 8 - 5.
                        If chiffre2h > chiffre1b Then
                            calculseulform.chiffre1.Text = chiffre2h
                            calculseulform.chiffre2.Text = chiffre1b

                        Else
                            calculseulform.chiffre1.Text = chiffre1b
                            calculseulform.chiffre2.Text = chiffre2h

                        End If
                        calculseulform.signe1.Text = "-"

                    Else
                        If operation = 3 Then

                            ' Same random order choice for the product as in the other forms.
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseulform.chiffre1.Text = chiffre2h
                                calculseulform.chiffre2.Text = chiffre1b
                            Else
                                calculseulform.chiffre1.Text = chiffre1b
                                calculseulform.chiffre2.Text = chiffre2h

                            End If
                            calculseulform.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    calculseulform.chiffre1.Text = chiffre2h
                                    calculseulform.chiffre2.Text = chiffre1b

                                Else
                                    calculseulform.chiffre1.Text = chiffre1b
                                    calculseulform.chiffre2.Text = chiffre2h

                                End If
                                calculseulform.signe1.Text = ":"

                            End If

                        End If

                    End If


                End If

                ' Row 2 is filled when trd3 is 1, from chiffre3d and chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseulform.chiffre3.Text = chiffre3d
                        calculseulform.chiffre4.Text = chiffre1g
                        calculseulform.signe2.Text = "+"

                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseulform.chiffre3.Text = chiffre3d
                                calculseulform.chiffre4.Text = chiffre1g

                            Else
                                calculseulform.chiffre3.Text = chiffre1g
                                calculseulform.chiffre4.Text = chiffre3d

                            End If
                            calculseulform.signe2.Text = "-"

                        Else
                            If operation = 3 Then

                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseulform.chiffre3.Text = chiffre3d
                                    calculseulform.chiffre4.Text = chiffre1g

                                Else
                                    calculseulform.chiffre3.Text = chiffre1g
                                    calculseulform.chiffre4.Text = chiffre3d

                                End If
                                calculseulform.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseulform.chiffre3.Text = chiffre3d
                                        calculseulform.chiffre4.Text = chiffre1g
                                    Else
                                        calculseulform.chiffre3.Text = chiffre1g
                                        calculseulform.chiffre4.Text = chiffre3d

                                    End If
                                    calculseulform.signe2.Text = ":"

                                End If

                            End If
                        End If

                    End If

                End If
                ' Row 3 is filled when trh3 is 1, from chiffre4h and chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseulform.chiffre5.Text = chiffre4h
                        calculseulform.chiffre6.Text = chiffre1b
                        calculseulform.signe3.Text = "+"

                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calculseulform.chiffre5.Text = chiffre4h
                                calculseulform.chiffre6.Text = chiffre1b

                            Else
                                calculseulform.chiffre5.Text = chiffre1b
                                calculseulform.chiffre6.Text = chiffre4h

                            End If
                            calculseulform.signe3.Text = "-"

                        Else
                            If operation = 3 Then

                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseulform.chiffre5.Text = chiffre4h
                                    calculseulform.chiffre6.Text = chiffre1b
                                Else
                                    calculseulform.chiffre5.Text = chiffre1b
                                    calculseulform.chiffre6.Text = chiffre4h

                                End If
                                calculseulform.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calculseulform.chiffre5.Text = chiffre4h
                                        calculseulform.chiffre6.Text = chiffre1b

                                    Else
                                        calculseulform.chiffre5.Text = chiffre1b
                                        calculseulform.chiffre6.Text = chiffre4h

                                    End If
                                    calculseulform.signe3.Text = ":"

                                End If

                            End If
                        End If

                    End If

                End If

                ' Rows without a match are marked "/" and disabled, and the total only when both
                ' are empty.
                If trd3 = 0 Then
                    calculseulform.chiffre3.Text = "/"
                    calculseulform.chiffre4.Text = "/"
                    calculseulform.resultat2.Text = "/"
                    calculseulform.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calculseulform.chiffre5.Text = "/"
                    calculseulform.chiffre6.Text = "/"
                    calculseulform.resultat3.Text = "/"
                    calculseulform.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseulform.total.Text = "/"
                    calculseulform.total.Enabled = False

                End If
                ' The m labels follow the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculseulform.m1.Text = nombrechiffre & " x"
                    calculseulform.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseulform.m3.Text = nombrechiffre & " x"
                        calculseulform.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseulform.m5.Text = nombrechiffre & " x"
                        calculseulform.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If


        End If


        ' A drop counts once whichever attempt snapped, and compteur shows the running
        ' compteurtriangle; drops ended early by a mismatch or an overlap never reach here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle

        End If


        ' With no anchor in any attempt the piece returns to triangle27_2's spot; Enabled is left
        ' alone because no snap set it False on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle27_5.Top = triangle27_2.Top
            triangle27_5.Left = triangle27_2.Left

        End If
    End Sub

End Class
