' Handles the release of the mouse over the piece triangle48_3 on the seul form. A right click
' swaps the piece for triangle48_4. Any other release tries to snap the dropped piece against an
' already placed piece in Panel1, and when the drop is accepted it opens a calculseul window with
' arithmetic rows built from the numbers on the touching sides. Three anchor passes run in a fixed
' order: a placed piece on the left, then one on the right, then one below. Each later pass runs
' only if the earlier ones found nothing. After snapping, a pass looks for further neighbours and
' runs an overlap check, and any mismatch sends the piece back to triangle48_2's position. Colour
' codes come from setting couleur1 and calling couleur_triangle, and numbers from setting chiffre
' and calling chiffrage, both through class fields.
Imports System.Math
Partial Public Class seul
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs on every button release over triangle48_3. Button 2 returns at once after swapping
    ''' pieces. Any other button falls through to the placement logic, and only button 1 also clears
    ''' _mouseDown.
    ''' </summary>
    Private Sub triangle48_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_3.MouseUpEvent
        ' At most one pass reaches the code that creates this window, because pass 2 needs trg1 =
        ' 0 and pass 3 needs both trg1 and trg2 = 0. So a single release opens no more than one
        ' calculseul.
        Dim calc As calculseul

        ' Right button: triangle48_3 is hidden and triangle48_4 is made visible and brought to the
        ' front. No snapping, flag reset or counting takes place on this path.
        If e.button = 2 Then
            triangle48_3.Visible = False
            triangle48_4.Visible = True
            triangle48_4.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is a class field, so clearing it here ends the drag state for the whole form.
        ' It is cleared only for the left button.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine class-level flags must be zeroed on every release, because the rest of the
        ' handler reads them to choose which pass runs and which calculseul rows are filled. trg1
        ' to trg3 mark an anchor found by pass 1, 2 or 3. The trd and trh flags mark extra
        ' contacts found in that pass.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the dropped piece's own numbers. chiffre1g is paired with a contact on its
        ' left, chiffre1d with one on its right and chiffre1b with one below. Example: a left
        ' anchor whose chiffre2d is 3, with operation 1, gives the row 3 + 4.
        chiffre1g = 4
        chiffre1d = 2
        chiffre1b = 7

        '-------------------------1er calcul -------------------------
        ''test si il y a un triangle a gauche
        For a = 1 To 61 Step 1

            ' Candidate anchors are controls named triangle<a>_<b>, with a from 1 to 61 and b in
            ' 2, 4 or 6. Odd suffixes, including this piece's own 3, are looked at only by the
            ' overlap check further down.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                ' Panel1 is scanned once for each of the 183 candidate names. A name with no
                ' control on the panel simply matches nothing. The scan continues after a match.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece, because this handler
                        ' disables triangle48_3 itself when it snaps. The anchor must also lie
                        ' above socle1.Top minus one triangle1_1 height. The neighbour searches
                        ' that follow do not apply this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid starting at character 9 drops the eight letters of "triangle",
                            ' so triangle12_4 gives the key coul12_4d. The length of 12 just takes
                            ' whatever remains. couleur_triangle is called only after couleur1 is
                            ' set, and couleur is tested after the call.
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d"
                            couleur_triangle()

                            ' Snap window: this piece must be within 10 pixels vertically of the
                            ' anchor and within 10 pixels of a point 30 pixels to its right.
                            ' Example: an anchor at Left 200, Top 100 accepts Left 220 to 240 and
                            ' Top 90 to 110. The piece is then moved to exactly 230, 100.
                            If (triangle48_3.Top - ctrl.Top <= 10 And triangle48_3.Top - ctrl.Top >= -10 And triangle48_3.Left - (ctrl.Left + 30) <= 10 And triangle48_3.Left - (ctrl.Left + 30) >= -10) Then
                                ' A left-hand anchor touches through its right key (suffix d), and
                                ' only codes 1 and 4 allow the contact. Any other code ends the
                                ' handler at once: the piece goes back to triangle48_2's position,
                                ' with no calculation and no count.
                                If couleur = 1 Or couleur = 4 Then

                                    chiffre = "coul" & (Mid(triangle, 9, 12)) & "d"
                                    ' The key read by chiffrage is the same string used for the
                                    ' colour. chiffred is read straight after the call and kept in
                                    ' chiffre2d, the first operand of row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The exact placement matters because the later neighbour
                                    ' tests compare positions with = rather than a window. They
                                    ' rely on this piece sitting exactly 30 pixels right of the
                                    ' anchor and at the same Top.
                                    triangle48_3.Top = ctrl.Top
                                    triangle48_3.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The overlap check and
                                    ' every later reject path set Enabled back to True, so a
                                    ' failed drop does not leave the piece locked.
                                    triangle48_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' This reject path comes before the piece is moved or
                                    ' disabled, so only its position is restored.
                                    triangle48_3.Top = triangle48_2.Top
                                    triangle48_3.Left = triangle48_2.Left
                                Exit Sub
                                End If
                            End If


                        End If
                    End If
                Next

            Next
        Next

        ' The right-neighbour search runs only after an anchor matched, since it needs the snapped
        ' position.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1

                For d = 2 To 6 Step 2
                    ' Neighbours are searched only among even suffixes, the same set as anchors,
                    ' with no height limit.
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' A piece on the right touches through its left key (suffix g).
                                ' Codes 1 to 4 are accepted, and any other code rejects the whole
                                ' drop even though the anchor already matched.
                                couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                couleur_triangle()

                                ' Exact test: with this piece at Left 230, Top 100, the neighbour
                                ' must sit at Left 260, Top 100.
                                If triangle48_3.Left + 30 = ctrl2.Left And triangle48_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                        chiffrage()
                                        ' chiffreg is read just after chiffrage. It becomes
                                        ' chiffre3g, which row 2 pairs with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A rejection after snapping has to undo both the move and
                                        ' the disabling. Otherwise the piece would stay marked as
                                        ' placed at a spot that failed.
                                        triangle48_3.Top = triangle48_2.Top
                                        triangle48_3.Left = triangle48_2.Left
                                        triangle48_3.Enabled = True
                                    Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next

        End If

        ' Neighbour below: a placed piece at the same Left and exactly 53 pixels lower. With this
        ' piece at Top 100 it must be at Top 153.
        If trg1 = 1 Then


            For f = 1 To 61 Step 1

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' A piece below touches through its top key (suffix h), and only
                                ' codes 3 and 4 are accepted.
                                couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                couleur_triangle()

                                If triangle48_3.Top + 53 = ctrl3.Top And triangle48_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                        chiffrage()
                                        ' chiffre4h becomes row 3's first operand, paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        ' As with the right neighbour, both the position and
                                        ' Enabled are restored before leaving.
                                        triangle48_3.Top = triangle48_2.Top
                                        triangle48_3.Left = triangle48_2.Left
                                        triangle48_3.Enabled = True
                                    Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next

        End If


        'stop triangle tournant
        For h = 1 To 61 Step 1

            ' Overlap check: this scans the odd suffixes 1, 3 and 5. It runs whether or not pass 1
            ' found an anchor.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Any placed piece at exactly the same Top and Left blocks the drop.
                            ' The name test is needed because triangle48_3 has an odd suffix and,
                            ' once disabled after snapping, would match its own position.
                            If triangle48_3.Top = ctrl4.Top And triangle48_3.Left = ctrl4.Left And ctrl4.Name <> "triangle48_3" Then

                                ' The piece is re-enabled and moved back so it can be dragged
                                ' again. Leaving here skips the calculation window and the
                                ' counter.
                                triangle48_3.Enabled = True
                                triangle48_3.Top = triangle48_2.Top
                                triangle48_3.Left = triangle48_2.Left
                                triangle48_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next

            Next
        Next

        ' An accepted pass-1 drop opens a new calculseul window and fills it from the values
        ' gathered above. Timer2 is started and valide is set to "1" at the moment the window
        ' appears.
        If trg1 = 1 Then
            calc = New calculseul()
            calc.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the exercise: 1 for addition, 2 for subtraction, 3 for
            ' multiplication and 4 for division, shown through signe1. Any other value leaves row
            ' 1's operands and sign as the new form has them.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the greater value is written first. Example: chiffre2d 3 and
                ' chiffre1g 4 go to the Else branch and give 4 - 3. Equal values also take the
                ' Else branch, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize without an argument seeds from the system timer. Rnd is in [0, 1), so
                ' Int(2 * Rnd() + 1) is 1 or 2. Example: Rnd 0.7 gives Int(2.4) = 2, which puts
                ' chiffre1g first. Multiplication therefore shows its factors in a random order.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands like subtraction, greater first, and shows the sign
                ' ":".
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched. It pairs chiffre3g with
            ' chiffre1d, using the same four rules as row 1, including the random order for
            ' multiplication.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when the neighbour below matched. It pairs chiffre4h with
            ' chiffre1b under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4h
                    calc.chiffre6.Text = chiffre1b
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = ":"
                End If
            End If

            ' Rows without a contact show "/" in both operands and in their answer box, and that
            ' box is disabled so only real contacts can be answered.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' total is disabled only when row 1 is the single exercise, that is, when the piece
            ' touches nothing but its anchor.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each row that exists show nombrechiffre
            ' followed by " x". The labels of missing rows are not written.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '------------------------2e calcul ----------------------
        If trg1 = 0 Then
            ' Pass 2 runs only when pass 1 found no anchor. Here the anchor is a placed piece
            ' about 30 pixels to the right. Example: an anchor at Left 200, Top 100 accepts Left
            ' 160 to 180 and Top 90 to 110, then snaps the piece to 170, 100.
            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            ' The same height limit against socle1 applies to this anchor as in
                            ' pass 1.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                ' The anchor lies on this piece's right, so its left key (suffix
                                ' g) is looked up, and codes 1 to 4 are accepted.
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g"
                                couleur_triangle()

                                If triangle48_3.Top - ctrl.Top <= 10 And triangle48_3.Top - ctrl.Top >= -10 And triangle48_3.Left - (ctrl.Left - 30) <= 10 And triangle48_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "g"
                                        chiffrage()
                                        ' chiffre2g is the anchor's number on the touching side,
                                        ' shown first in row 1 against chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle48_3.Top = ctrl.Top
                                        triangle48_3.Left = ctrl.Left - 30
                                        triangle48_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path of the handler.
                                        gauche = 1

                                    Else
                                        ' On a colour mismatch the piece goes back to
                                        ' triangle48_2's position, and the handler ends without a
                                        ' calculation or a count.
                                        triangle48_3.Top = triangle48_2.Top
                                        triangle48_3.Left = triangle48_2.Left
                                    Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' The side-neighbour search mirrors pass 1: it runs only after an anchor snapped the
            ' piece.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' With the anchor on the right, the other side neighbour must
                                    ' be exactly 30 pixels to the left. It touches through its
                                    ' right key (suffix d), and only codes 1 or 4 are accepted, as
                                    ' for any left-hand contact.
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If triangle48_3.Left - 30 = ctrl2.Left And triangle48_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            ' chiffre3d goes into row 2, paired with chiffre1g,
                                            ' because this neighbour touches the left side.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle48_3.Top = triangle48_2.Top
                                            triangle48_3.Left = triangle48_2.Left
                                            ' Re-enabling is needed here because the pass already
                                            ' disabled the piece when it snapped.
                                            triangle48_3.Enabled = True
                                        Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next

            End If

            ' The neighbour below is found as in pass 1: same Left, exactly 53 pixels lower, and a
            ' top key with code 3 or 4.
            If trg2 = 1 Then


                For f = 1 To 61 Step 1

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                    couleur_triangle()

                                    If triangle48_3.Top + 53 = ctrl3.Top And triangle48_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                            chiffrage()
                                            ' This stores chiffre4h and sets trh2, which decides
                                            ' whether row 3 of the window is filled.
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle48_3.Top = triangle48_2.Top
                                            triangle48_3.Left = triangle48_2.Left
                                            triangle48_3.Enabled = True
                                        Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next

                    Next
                Next

            End If

            'stop triangle tournant
            For h = 1 To 61 Step 1

                ' The same overlap check as after pass 1, now guarding the position chosen in pass
                ' 2.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The self-name test matters for the same reason as before: a
                                ' snapped triangle48_3 is disabled and matches its own Top and
                                ' Left.
                                If triangle48_3.Top = ctrl4.Top And triangle48_3.Left = ctrl4.Left And ctrl4.Name <> "triangle48_3" Then

                                    triangle48_3.Enabled = True
                                    triangle48_3.Top = triangle48_2.Top
                                    triangle48_3.Left = triangle48_2.Left
                                    triangle48_3.Enabled = True
                                Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' The rows are built as in pass 1 with the sides swapped. Row 1 pairs chiffre2g from
            ' the right-hand anchor with chiffre1d. Row 2 pairs chiffre3d from a left neighbour
            ' with chiffre1g. Row 3 pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then

                calc = New calculseul()
                calc.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction writes the greater of chiffre2g and chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The factor order is chosen randomly again, independently of any earlier row.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = ":"
                End If

                ' Row 2 appears only when trd2 is 1, using the left neighbour's chiffre3d.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If

                ' Row 3 appears only when trh2 is 1, under the same four operation rules.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If


                ' Missing rows are blanked and their answer boxes disabled, as in pass 1.
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If

                ' The m labels are written only for rows that exist when chiffremultiple is 1.
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If


                End If

            End If

        End If

        '----------------------- 3e calcul ----------------------------

        If trg1 = 0 And trg2 = 0 Then
            ' Pass 3 runs only when neither side gave an anchor, and looks for one below. The test
            ' Top - ctrl.Top + 53 within 10 means this piece sits about 53 pixels above it.
            ' Example: an anchor at Top 300, Left 200 accepts Top 237 to 257 and Left 190 to 210,
            ' then snaps the piece to 247, 200.
            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor below touches through its top key (suffix h), and
                                ' only codes 3 and 4 are accepted, the same rule as for a
                                ' neighbour below in the other passes.
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "h"
                                couleur_triangle()

                                If triangle48_3.Top - ctrl.Top + 53 <= 10 And triangle48_3.Top - ctrl.Top + 53 >= -10 And triangle48_3.Left - ctrl.Left <= 10 And triangle48_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "h"
                                        chiffrage()
                                        ' chiffre2h becomes row 1's first operand, paired with the
                                        ' dropped piece's chiffre1b.
                                        chiffre2h = chiffreh
                                        ' The piece is placed exactly 53 pixels above the anchor
                                        ' and at its Left, so the exact side tests that follow can
                                        ' match.
                                        triangle48_3.Top = ctrl.Top - 53
                                        triangle48_3.Left = ctrl.Left
                                        triangle48_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle48_3.Top = triangle48_2.Top
                                        triangle48_3.Left = triangle48_2.Left
                                    Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' With the piece resting on its anchor, a side neighbour exactly 30 pixels to the left
            ' is checked through its right key (suffix d), accepting codes 1 or 4.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If triangle48_3.Left - 30 = ctrl2.Left And triangle48_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            ' A match stores chiffre3d and sets trd3, which fills
                                            ' row 2.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle48_3.Top = triangle48_2.Top
                                            triangle48_3.Left = triangle48_2.Left
                                            triangle48_3.Enabled = True
                                        Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next

            End If

            ' A piece exactly 30 pixels to the right is then checked through its left key (suffix
            ' g), accepting codes 1 to 4.
            If trg3 = 1 Then


                For f = 1 To 61 Step 1

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                    couleur_triangle()

                                    If triangle48_3.Left + 30 = ctrl3.Left And triangle48_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                            chiffrage()
                                            ' A match stores chiffre3g and also sets trd3.
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle48_3.Top = triangle48_2.Top
                                            triangle48_3.Left = triangle48_2.Left
                                            triangle48_3.Enabled = True
                                        Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next

            End If

            'stop triangle tournant
            For h = 1 To 61 Step 1

                ' The same overlap check, applied to the pass-3 position.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_3.Top = ctrl4.Top And triangle48_3.Left = ctrl4.Left And ctrl4.Name <> "triangle48_3" Then

                                    triangle48_3.Enabled = True
                                    triangle48_3.Top = triangle48_2.Top
                                    triangle48_3.Left = triangle48_2.Left
                                    triangle48_3.Enabled = True
                                Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' Row 1 pairs chiffre2h with chiffre1b. Row 2, when trd3 is 1, pairs chiffre3d with
            ' chiffre1g. Row 3 is filled when trh3 is 1.
            If trg3 = 1 Then

                calc = New calculseul()
                calc.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2h
                    calc.chiffre2.Text = chiffre1b
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction writes the greater of chiffre2h and chiffre1b first, so an
                    ' anchor number of 9 gives 9 - 7.
                    If chiffre2h > chiffre1b Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = ":"
                End If

                ' The row-2 operands follow the same ordering rules as in the earlier passes.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If


                ' Missing rows are blanked and total is disabled on the same rules as in pass 1.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If

                ' The m labels follow the same rule as in the earlier passes.
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If


                End If
            End If

        End If
        '-----------------------------


        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Any accepted pass adds one to compteurtriangle and shows the new value in compteur.
            ' Drops rejected inside a pass never reach this line, because they leave with Exit
            ' Sub.
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' With no anchor found in any pass, the piece returns to triangle48_2's position. Enabled
        ' needs no reset because only a successful snap disables it, and that also sets a trg
        ' flag.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle48_3.Top = triangle48_2.Top
            triangle48_3.Left = triangle48_2.Left
        End If
    End Sub
End Class
