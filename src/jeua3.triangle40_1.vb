' Handles the mouse release on the triangle40_1 piece. It tries to snap the piece next to a piece
' already placed on Panel1, and a snap needs the facing side colour to match. It then checks the
' other sides that now touch placed pieces, rejects a drop that lands exactly on another placed
' piece, and opens a calculseul form with one arithmetic row per matched side. Colours and numbers
' come from building a key in couleur1 or chiffre and calling couleur_triangle or chiffrage, whose
' answers are read back from couleur, chiffred, chiffreg and chiffreh. Three placement tries run
' in order (right of a target, left of it, above it), and each later try runs only when the
' earlier ones snapped nothing. Any rejection puts the piece back at triangle40_2's position and
' jumps to the fin label, so no form opens and the counter does not move.
Imports AxTransPicture

Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' e.button follows the classic ActiveX mouse event values, where 1 is the left button and 2
    ''' the right button.
    ''' </summary>
    Private Sub triangle40_1_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) _
    Handles triangle40_1.MouseUpEvent

        ' Right button swaps in triangle40_2. The placement checks below do not run for triangle40_1
        ' afterwards.
        If e.button = 2 Then
            triangle40_1.Visible = False
            triangle40_2.Visible = True
            triangle40_2.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown. The placement logic below still runs for every
        ' button other than 2.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' Reset all nine flags before each drop. trg1 to trg3 record which placement try snapped
        ' the piece, and the trd and trh flags record whether the side neighbour and the piece
        ' below also matched. They are not locals, so without this reset values from an earlier
        ' drop would leak into the form filled at the end.
        trg1 = 0

        trd1 = 0

        trh1 = 0

        trg2 = 0

        trd2 = 0

        trh2 = 0

        trg3 = 0

        trd3 = 0

        trh3 = 0

        ' These are this piece's own operands for the side facing left (g), the side facing right
        ' (d) and the bottom (b). Each calculation row pairs one of them with the number read from
        ' the touching side of a neighbour.
        chiffre1g = 8

        chiffre1d = 7

        chiffre1b = 8

        ' First try: look for a placed piece that triangle40_1 was dropped just to the right of.
        ' Names are built from a number from 1 to 61 and an even suffix 2, 4 or 6, which gives 183
        ' candidate names.
        For a = 1 To 61 Step 1

            For b = 2 To 6 Step 2

                ' Example: a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" & a & "_" & b

                ' Each candidate name is compared against every control in Panel1, so each scan
                ' walks the panel's controls 183 times.
                For Each ctrl In Panel1.Controls



                    If ctrl.Name = triangle Then


                        ' Only disabled pieces count as placed targets, and only those whose Top
                        ' is less than socle1.Top minus one triangle height. For example, with
                        ' socle1.Top = 500 and a height of 50, a target at Top 440 is considered
                        ' and one at Top 460 is skipped.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so "triangle12_4" becomes "coul12_4d". The length 12 is
                            ' more than any name here needs. The trailing letter chooses which
                            ' side of the target is asked about, here its right side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur_triangle is called with couleur1 just set, and couleur is
                            ' read after it. The call happens for every placed candidate, before
                            ' the position test.
                            couleur_triangle()

                            ' Snap window: the drop counts when triangle40_1 is within 10 pixels
                            ' on each axis of the spot 30 to the right of the target, on the same
                            ' Top. Example: a target at Left 100, Top 200 and a drop at Left 138,
                            ' Top 195 give 138 - 130 = 8 and -5, both in range, so the piece
                            ' snaps. A drop at Left 141 gives 11 and fails.
                            If triangle40_1.Top - ctrl.Top <= 10 And triangle40_1.Top - ctrl.Top >= -10 And triangle40_1.Left - (ctrl.Left + 30) <= 10 And triangle40_1.Left - (ctrl.Left + 30) >= -10 Then


                                ' A d side accepts colour codes 1 or 4. Code 4 is accepted for
                                ' every side letter in this handler, together with 3 for g and 2
                                ' for h.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffre gets the same key just used for the colour, so the
                                    ' number comes from the same side of the same target.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' After chiffrage, the result is read from chiffred for a d
                                    ' key, from chiffreg for a g key and from chiffreh for an h
                                    ' key.
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' Snapping to exact coordinates matters because the neighbour
                                    ' and overlap checks that follow compare positions with
                                    ' equality. A position that is only within the tolerance would
                                    ' never match them.
                                    triangle40_1.Top = ctrl.Top


                                    triangle40_1.Left = ctrl.Left + 30

                                    ' Disabling marks the piece as placed, which is the state the
                                    ' scans use to recognise targets. Later drops of other pieces
                                    ' can then snap against this one.
                                    triangle40_1.Enabled = False


                                    trg1 = 1

                                Else
                                    ' A mismatched colour sends the piece back to where
                                    ' triangle40_2 sits and skips everything else, including the
                                    ' counter and the calculation form.
                                    triangle40_1.Top = triangle40_2.Top
                                    triangle40_1.Left = triangle40_2.Left
                                    GoTo fin
                                End If

                            End If


                        End If

                    End If

                Next



            Next

        Next

        ' Once snapped, look for a placed piece exactly one step (30 pixels) to the right. Its
        ' left side now touches this piece's right side.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then


                            If ctrl2.Enabled = False Then

                                ' The g key reads that neighbour's left-side colour. Unlike the
                                ' first scan, no height limit against socle1 applies here.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' This is exact equality with no tolerance. It works because both
                                ' pieces were snapped onto the same 30-pixel step and the same
                                ' row.
                                If triangle40_1.Left + 30 = ctrl2.Left And triangle40_1.Top = ctrl2.Top Then


                                    ' Codes 3 or 4 accept a left side. On success, chiffre3g holds
                                    ' the neighbour's number for the second calculation row.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        chiffre3g = chiffreg


                                        trd1 = 1

                                    Else

                                        ' A conflicting neighbour undoes the placement. The piece
                                        ' returns to triangle40_2's spot and is re-enabled, so it
                                        ' is no longer treated as placed.
                                        triangle40_1.Top = triangle40_2.Top
                                        triangle40_1.Left = triangle40_2.Left

                                        triangle40_1.Enabled = True

                                        GoTo fin

                                    End If

                                End If

                            End If

                        End If

                    Next



                Next
            Next

        End If

        ' Check below the snapped piece. A placed piece whose Top is exactly 53 greater at the
        ' same Left touches this piece's bottom, and its h colour must be 2 or 4.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then


                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                If triangle40_1.Top + 53 = ctrl3.Top And triangle40_1.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()


                                        ' chiffre4h is the number paired with chiffre1b in the
                                        ' third calculation row.
                                        chiffre4h = chiffreh



                                        trh1 = 1

                                    Else

                                        triangle40_1.Top = triangle40_2.Top
                                        triangle40_1.Left = triangle40_2.Left

                                        triangle40_1.Enabled = True


                                        GoTo fin


                                    End If

                                End If
                            End If

                        End If

                    Next



                Next

            Next
        End If

        ' Overlap check over the odd suffixes 1, 3 and 5: a placed piece at exactly the same Top
        ' and Left means the spot is taken. It also runs when nothing snapped, and then only an
        ' exact coincidence with the drop position matches.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                ' triangle40_1 itself is among these names, when h = 40 and i = 1.
                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then


                        If ctrl4.Enabled = False Then

                            ' The name test stops triangle40_1, which is disabled once snapped,
                            ' from matching itself.
                            If triangle40_1.Top = ctrl4.Top And triangle40_1.Left = ctrl4.Left And ctrl4.Name <> "triangle40_1" Then

                                ' The piece is re-enabled and moved back to triangle40_2's
                                ' position before the jump to fin.
                                triangle40_1.Enabled = True
                                triangle40_1.Top = triangle40_2.Top
                                triangle40_1.Left = triangle40_2.Left
                                triangle40_1.Enabled = True

                                GoTo fin

                            End If
                        End If
                    End If


                Next

            Next

        Next


        ' A successful first try opens a new calculseul form. Show displays it without waiting, so
        ' the fields filled below appear on the open form.
        If trg1 = 1 Then

            Dim calcul_h As New calculseul()


            calcul_h.Show()

            ' operation chooses the sign: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division. Any other value leaves the first row as it is. Row 1 pairs the target's
            ' right-side number chiffre2d with this piece's chiffre1g.
            If operation = 1 Then


                calcul_h.chiffre1.Text = chiffre2d
                calcul_h.chiffre2.Text = chiffre1g
                calcul_h.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction the larger number goes first, so 5 and 8 give 8 - 5 rather than
                ' 5 - 8. When the values are equal, chiffre1g is written first.
                If chiffre2d > chiffre1g Then

                    calcul_h.chiffre1.Text = chiffre2d
                    calcul_h.chiffre2.Text = chiffre1g
                Else
                    calcul_h.chiffre1.Text = chiffre1g
                    calcul_h.chiffre2.Text = chiffre2d
                End If

                calcul_h.signe1.Text = "-"

            ElseIf operation = 3 Then

                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2, each about half the time. This only decides which operand is written first
                ' for multiplication. Randomize reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    calcul_h.chiffre1.Text = chiffre2d
                    calcul_h.chiffre2.Text = chiffre1g
                Else
                    calcul_h.chiffre1.Text = chiffre1g
                    calcul_h.chiffre2.Text = chiffre2d
                End If

                calcul_h.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division also puts the larger number first, so 7 and 3 give 7 : 3.
                If chiffre2d > chiffre1g Then

                    calcul_h.chiffre1.Text = chiffre2d
                    calcul_h.chiffre2.Text = chiffre1g
                Else
                    calcul_h.chiffre1.Text = chiffre1g
                    calcul_h.chiffre2.Text = chiffre2d
                End If

                calcul_h.signe1.Text = ":"


            End If


            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's chiffre3g with this piece's chiffre1d under the same sign rules as row
            ' 1.
            If trd1 = 1 Then


                If operation = 1 Then


                    calcul_h.chiffre3.Text = chiffre3g
                    calcul_h.chiffre4.Text = chiffre1d
                    calcul_h.signe2.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        calcul_h.chiffre3.Text = chiffre3g
                        calcul_h.chiffre4.Text = chiffre1d
                    Else
                        calcul_h.chiffre3.Text = chiffre1d
                        calcul_h.chiffre4.Text = chiffre3g
                    End If

                    calcul_h.signe2.Text = "-"

                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)


                    If mul = 1 Then

                        calcul_h.chiffre3.Text = chiffre3g
                        calcul_h.chiffre4.Text = chiffre1d
                    Else
                        calcul_h.chiffre3.Text = chiffre1d
                        calcul_h.chiffre4.Text = chiffre3g
                    End If


                    calcul_h.signe2.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        calcul_h.chiffre3.Text = chiffre3g
                        calcul_h.chiffre4.Text = chiffre1d
                    Else
                        calcul_h.chiffre3.Text = chiffre1d
                        calcul_h.chiffre4.Text = chiffre3g
                    End If

                    calcul_h.signe2.Text = ":"


                End If

            End If


            ' Row 3 is filled only when the piece below matched. It pairs that piece's chiffre4h
            ' with chiffre1b.
            If trh1 = 1 Then


                If operation = 1 Then


                    calcul_h.chiffre5.Text = chiffre4h
                    calcul_h.chiffre6.Text = chiffre1b
                    calcul_h.signe3.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then

                        calcul_h.chiffre5.Text = chiffre4h
                        calcul_h.chiffre6.Text = chiffre1b
                    Else
                        calcul_h.chiffre5.Text = chiffre1b
                        calcul_h.chiffre6.Text = chiffre4h

                    End If

                    calcul_h.signe3.Text = "-"


                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul_h.chiffre5.Text = chiffre4h
                        calcul_h.chiffre6.Text = chiffre1b
                    Else
                        calcul_h.chiffre5.Text = chiffre1b
                        calcul_h.chiffre6.Text = chiffre4h

                    End If

                    calcul_h.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        calcul_h.chiffre5.Text = chiffre4h
                        calcul_h.chiffre6.Text = chiffre1b
                    Else
                        calcul_h.chiffre5.Text = chiffre1b
                        calcul_h.chiffre6.Text = chiffre4h

                    End If

                    calcul_h.signe3.Text = ":"

                End If

            End If

            ' Rows without a matching neighbour show "/" and their result field is disabled, so
            ' only matched sides ask for an answer.
            If trd1 = 0 Then
                calcul_h.chiffre3.Text = "/"
                calcul_h.chiffre4.Text = "/"
                calcul_h.resultat2.Text = "/"

                calcul_h.resultat2.Enabled = False
            End If


            If trh1 = 0 Then
                calcul_h.chiffre5.Text = "/"
                calcul_h.chiffre6.Text = "/"
                calcul_h.resultat3.Text = "/"

                calcul_h.resultat3.Enabled = False
            End If

            ' When only row 1 is filled, the total is also shown as "/" and disabled. A total is
            ' asked for only when at least two rows are present.
            If trd1 = 0 And trh1 = 0 Then

                calcul_h.total.Text = "/"

                calcul_h.total.Enabled = False
            End If

            ' With chiffremultiple = 1, the two operand labels of each filled row get
            ' nombrechiffre followed by " x". Rows shown as "/" keep their m labels unchanged.
            If chiffremultiple = 1 Then

                calcul_h.m1.Text = nombrechiffre & " x"
                calcul_h.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    calcul_h.m3.Text = nombrechiffre & " x"
                    calcul_h.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    calcul_h.m5.Text = nombrechiffre & " x"
                    calcul_h.m6.Text = nombrechiffre & " x"

                End If


            End If

        End If

        ' Second try, run only when the first snapped nothing: look for a target that the piece
        ' was dropped just to the left of, within 10 pixels of the spot 30 to its left.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            ' The same limits as the first try apply: the target must be placed,
                            ' and its Top must be less than socle1's Top minus one triangle
                            ' height.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' Example: a target at Left 100, Top 200 and a drop at Left 75,
                                ' Top 206 give 75 - 70 = 5 and 6, so the piece snaps to Left 70,
                                ' Top 200.
                                If triangle40_1.Top - ctrl.Top <= 10 And triangle40_1.Top - ctrl.Top >= -10 And triangle40_1.Left - (ctrl.Left - 30) <= 10 And triangle40_1.Left - (ctrl.Left - 30) >= -10 Then


                                    ' This time the target's left side (g) faces the piece, so its
                                    ' colour must be 3 or 4. Its number, chiffre2g, is later
                                    ' paired with this piece's chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        chiffre2g = chiffreg
                                        triangle40_1.Top = ctrl.Top


                                        triangle40_1.Left = ctrl.Left - 30

                                        triangle40_1.Enabled = False


                                        trg2 = 1

                                        ' gauche is set only on this path and is not read in this
                                        ' handler.
                                        gauche = 1

                                    Else
                                        triangle40_1.Top = triangle40_2.Top
                                        triangle40_1.Left = triangle40_2.Left
                                        GoTo fin
                                    End If

                                End If
                            End If
                        End If

                    Next

                Next

            Next

            ' After snapping, check the placed piece one step to the left. Its right side (d) now
            ' touches this piece's left side.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    ' The neighbour must sit exactly at Left - 30 on the same row.
                                    ' Its d colour must be 1 or 4, and its number goes to
                                    ' chiffre3d.
                                    If triangle40_1.Left - 30 = ctrl2.Left And triangle40_1.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred


                                            trd2 = 1

                                        Else
                                            triangle40_1.Top = triangle40_2.Top
                                            triangle40_1.Left = triangle40_2.Left

                                            triangle40_1.Enabled = True

                                            GoTo fin

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next

            End If

            ' The check below the piece is the same as in the first try and writes the same
            ' chiffre4h, with trh2 as its flag.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If triangle40_1.Top + 53 = ctrl3.Top And triangle40_1.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()


                                            chiffre4h = chiffreh


                                            trh2 = 1

                                        Else
                                            triangle40_1.Top = triangle40_2.Top
                                            triangle40_1.Left = triangle40_2.Left

                                            triangle40_1.Enabled = True

                                            GoTo fin


                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next

            End If
            ' This overlap check is the same as in the first try. A taken spot sends the piece
            ' back before any form opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then
                                If triangle40_1.Top = ctrl4.Top And triangle40_1.Left = ctrl4.Left And ctrl4.Name <> "triangle40_1" Then

                                    triangle40_1.Enabled = True
                                    triangle40_1.Top = triangle40_2.Top
                                    triangle40_1.Left = triangle40_2.Left
                                    triangle40_1.Enabled = True

                                    GoTo fin

                                End If
                            End If
                        End If

                    Next

                Next

            Next

            ' Form for the second try: row 1 is the target's chiffre2g against chiffre1d, row 2
            ' the left neighbour's chiffre3d against chiffre1g, and row 3 chiffre4h against
            ' chiffre1b.
            If trg2 = 1 Then

                Dim calcul_bg As New calculseul()


                calcul_bg.Show()

                If operation = 1 Then

                    calcul_bg.chiffre1.Text = chiffre2g
                    calcul_bg.chiffre2.Text = chiffre1d
                    calcul_bg.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' The ordering rule matches the first form: for subtraction and division, the
                    ' larger of the two numbers goes into chiffre1.
                    If chiffre2g > chiffre1d Then

                        calcul_bg.chiffre1.Text = chiffre2g
                        calcul_bg.chiffre2.Text = chiffre1d
                    Else
                        calcul_bg.chiffre1.Text = chiffre1d
                        calcul_bg.chiffre2.Text = chiffre2g
                    End If

                    calcul_bg.signe1.Text = "-"

                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul_bg.chiffre1.Text = chiffre2g
                        calcul_bg.chiffre2.Text = chiffre1d
                    Else
                        calcul_bg.chiffre1.Text = chiffre1d
                        calcul_bg.chiffre2.Text = chiffre2g
                    End If


                    calcul_bg.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        calcul_bg.chiffre1.Text = chiffre2g
                        calcul_bg.chiffre2.Text = chiffre1d
                    Else
                        calcul_bg.chiffre1.Text = chiffre1d
                        calcul_bg.chiffre2.Text = chiffre2g
                    End If

                    calcul_bg.signe1.Text = ":"

                End If


                ' Row 2 appears only when the left neighbour's d side matched.
                If trd2 = 1 Then

                    If operation = 1 Then

                        calcul_bg.chiffre3.Text = chiffre3d
                        calcul_bg.chiffre4.Text = chiffre1g

                        calcul_bg.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calcul_bg.chiffre3.Text = chiffre3d
                            calcul_bg.chiffre4.Text = chiffre1g
                        Else
                            calcul_bg.chiffre3.Text = chiffre1g
                            calcul_bg.chiffre4.Text = chiffre3d
                        End If

                        calcul_bg.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calcul_bg.chiffre3.Text = chiffre3d
                            calcul_bg.chiffre4.Text = chiffre1g
                        Else
                            calcul_bg.chiffre3.Text = chiffre1g
                            calcul_bg.chiffre4.Text = chiffre3d
                        End If


                        calcul_bg.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calcul_bg.chiffre3.Text = chiffre3d
                            calcul_bg.chiffre4.Text = chiffre1g
                        Else
                            calcul_bg.chiffre3.Text = chiffre1g
                            calcul_bg.chiffre4.Text = chiffre3d
                        End If

                        calcul_bg.signe2.Text = ":"

                    End If

                End If

                If trh2 = 1 Then

                    If operation = 1 Then

                        calcul_bg.chiffre5.Text = chiffre4h
                        calcul_bg.chiffre6.Text = chiffre1b

                        calcul_bg.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calcul_bg.chiffre5.Text = chiffre4h
                            calcul_bg.chiffre6.Text = chiffre1b
                        Else
                            calcul_bg.chiffre5.Text = chiffre1b
                            calcul_bg.chiffre6.Text = chiffre4h

                        End If

                        calcul_bg.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)


                        If mul = 1 Then

                            calcul_bg.chiffre5.Text = chiffre4h
                            calcul_bg.chiffre6.Text = chiffre1b
                        Else
                            calcul_bg.chiffre5.Text = chiffre1b
                            calcul_bg.chiffre6.Text = chiffre4h

                        End If

                        calcul_bg.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calcul_bg.chiffre5.Text = chiffre4h
                            calcul_bg.chiffre6.Text = chiffre1b
                        Else
                            calcul_bg.chiffre5.Text = chiffre1b
                            calcul_bg.chiffre6.Text = chiffre4h

                        End If

                        calcul_bg.signe3.Text = ":"

                    End If

                End If


                ' Rows whose neighbour did not match are shown as "/" and disabled, as in the
                ' first form.
                If trd2 = 0 Then
                    calcul_bg.chiffre3.Text = "/"
                    calcul_bg.chiffre4.Text = "/"
                    calcul_bg.resultat2.Text = "/"

                    calcul_bg.resultat2.Enabled = False
                End If


                If trh2 = 0 Then
                    calcul_bg.chiffre5.Text = "/"
                    calcul_bg.chiffre6.Text = "/"
                    calcul_bg.resultat3.Text = "/"

                    calcul_bg.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then

                    calcul_bg.total.Text = "/"

                    calcul_bg.total.Enabled = False
                End If

                ' The multiplier labels again follow chiffremultiple and appear only on filled
                ' rows.
                If chiffremultiple = 1 Then

                    calcul_bg.m1.Text = nombrechiffre & " x"
                    calcul_bg.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        calcul_bg.m3.Text = nombrechiffre & " x"
                        calcul_bg.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        calcul_bg.m5.Text = nombrechiffre & " x"
                        calcul_bg.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If


        ' Third try, run only when neither side placement worked: look for a target directly
        ' below, so the piece snaps 53 pixels above it at the same Left.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' The test uses Top - ctrl.Top + 53, which is the distance from
                                ' the spot 53 above the target. Example: a target at Top 300, Left
                                ' 120 and a drop at Top 250, Left 125 give 250 - 300 + 53 = 3 and
                                ' 5, so the piece snaps to Top 247, Left 120.
                                If triangle40_1.Top - ctrl.Top + 53 <= 10 And triangle40_1.Top - ctrl.Top + 53 >= -10 And triangle40_1.Left - ctrl.Left <= 10 And triangle40_1.Left - ctrl.Left >= -10 Then

                                    ' The target's top side (h) faces this piece's bottom, so
                                    ' codes 2 or 4 accept it, and chiffre2h is paired with
                                    ' chiffre1b.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()

                                        chiffre2h = chiffreh
                                        ' Snapping to exactly 53 above the target makes the
                                        ' equality tests that follow line up.
                                        triangle40_1.Top = ctrl.Top - 53
                                        triangle40_1.Left = ctrl.Left
                                        triangle40_1.Enabled = False
                                        ' trg3 alone marks a placement above a target. trg1 and
                                        ' trg2 stay 0 on this path.
                                        trg3 = 1

                                    Else
                                        triangle40_1.Top = triangle40_2.Top
                                        triangle40_1.Left = triangle40_2.Left
                                        GoTo fin


                                    End If

                                End If

                            End If
                        End If

                    Next

                Next

            Next

            ' After snapping above the target, the placed piece one step to the left is checked
            ' for a right-side (d) match, as in the second try.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle40_1.Left - 30 = ctrl2.Left And triangle40_1.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred


                                            trd3 = 1

                                        Else
                                            triangle40_1.Top = triangle40_2.Top
                                            triangle40_1.Left = triangle40_2.Left
                                            triangle40_1.Enabled = True
                                            GoTo fin
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next

            End If

            ' Next, the piece one step to the right is checked for a left-side (g) colour of 3 or
            ' 4.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle40_1.Left + 30 = ctrl3.Left And triangle40_1.Top = ctrl3.Top Then


                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                            chiffrage()

                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            triangle40_1.Top = triangle40_2.Top
                                            triangle40_1.Left = triangle40_2.Left
                                            triangle40_1.Enabled = True
                                            GoTo fin
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next

            End If


            ' This overlap check is the same as in the other two tries.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then
                                If triangle40_1.Top = ctrl4.Top And triangle40_1.Left = ctrl4.Left And ctrl4.Name <> "triangle40_1" Then

                                    triangle40_1.Enabled = True
                                    triangle40_1.Top = triangle40_2.Top
                                    triangle40_1.Left = triangle40_2.Left
                                    triangle40_1.Enabled = True

                                    GoTo fin

                                End If
                            End If
                        End If

                    Next

                Next

            Next

            ' Form for the third try: row 1 is the lower target's chiffre2h against chiffre1b. Row
            ' 2 uses chiffre3d against chiffre1g when trd3 is set, and row 3 uses chiffre4h
            ' against chiffre1b when trh3 is set.
            If trg3 = 1 Then

                Dim calcul_b As New calculseul()


                calcul_b.Show()

                If operation = 1 Then

                    calcul_b.chiffre1.Text = chiffre2h
                    calcul_b.chiffre2.Text = chiffre1b
                    calcul_b.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then

                        calcul_b.chiffre1.Text = chiffre2h
                        calcul_b.chiffre2.Text = chiffre1b
                    Else
                        calcul_b.chiffre1.Text = chiffre1b
                        calcul_b.chiffre2.Text = chiffre2h
                    End If

                    calcul_b.signe1.Text = "-"

                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul_b.chiffre1.Text = chiffre2h
                        calcul_b.chiffre2.Text = chiffre1b
                    Else
                        calcul_b.chiffre1.Text = chiffre1b
                        calcul_b.chiffre2.Text = chiffre2h
                    End If


                    calcul_b.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        calcul_b.chiffre1.Text = chiffre2h
                        calcul_b.chiffre2.Text = chiffre1b
                    Else
                        calcul_b.chiffre1.Text = chiffre1b
                        calcul_b.chiffre2.Text = chiffre2h
                    End If

                    calcul_b.signe1.Text = ":"

                End If


                ' Row 2 follows the same sign and ordering rules as the other forms.
                If trd3 = 1 Then


                    If operation = 1 Then

                        calcul_b.chiffre3.Text = chiffre3d
                        calcul_b.chiffre4.Text = chiffre1g

                        calcul_b.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calcul_b.chiffre3.Text = chiffre3d
                            calcul_b.chiffre4.Text = chiffre1g
                        Else
                            calcul_b.chiffre3.Text = chiffre1g
                            calcul_b.chiffre4.Text = chiffre3d
                        End If

                        calcul_b.signe2.Text = "-"

                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int((2 * Rnd()) + 1)


                        If mul = 1 Then

                            calcul_b.chiffre3.Text = chiffre3d
                            calcul_b.chiffre4.Text = chiffre1g
                        Else
                            calcul_b.chiffre3.Text = chiffre1g
                            calcul_b.chiffre4.Text = chiffre3d
                        End If

                        calcul_b.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calcul_b.chiffre3.Text = chiffre3d
                            calcul_b.chiffre4.Text = chiffre1g
                        Else
                            calcul_b.chiffre3.Text = chiffre1g
                            calcul_b.chiffre4.Text = chiffre3d
                        End If

                        calcul_b.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        calcul_b.chiffre5.Text = chiffre4h
                        calcul_b.chiffre6.Text = chiffre1b

                        calcul_b.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calcul_b.chiffre5.Text = chiffre4h
                            calcul_b.chiffre6.Text = chiffre1b
                        Else
                            calcul_b.chiffre5.Text = chiffre1b
                            calcul_b.chiffre6.Text = chiffre4h

                        End If

                        calcul_b.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calcul_b.chiffre5.Text = chiffre4h
                            calcul_b.chiffre6.Text = chiffre1b
                        Else
                            calcul_b.chiffre5.Text = chiffre1b
                            calcul_b.chiffre6.Text = chiffre4h

                        End If

                        calcul_b.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calcul_b.chiffre5.Text = chiffre4h
                            calcul_b.chiffre6.Text = chiffre1b
                        Else
                            calcul_b.chiffre5.Text = chiffre1b
                            calcul_b.chiffre6.Text = chiffre4h

                        End If

                        calcul_b.signe3.Text = ":"

                    End If

                End If


                ' Rows with no matching neighbour are shown as "/" and disabled, as in the other
                ' forms.
                If trd3 = 0 Then
                    calcul_b.chiffre3.Text = "/"
                    calcul_b.chiffre4.Text = "/"
                    calcul_b.resultat2.Text = "/"

                    calcul_b.resultat2.Enabled = False
                End If


                If trh3 = 0 Then
                    calcul_b.chiffre5.Text = "/"
                    calcul_b.chiffre6.Text = "/"
                    calcul_b.resultat3.Text = "/"

                    calcul_b.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then

                    calcul_b.total.Text = "/"

                    calcul_b.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    calcul_b.m1.Text = nombrechiffre & " x"
                    calcul_b.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        calcul_b.m3.Text = nombrechiffre & " x"
                        calcul_b.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then

                        calcul_b.m5.Text = nombrechiffre & " x"
                        calcul_b.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If

        End If



        ' Only a successful placement reaches this point with a trg flag set, so the counter
        ' advances by one per placed piece. Rejected drops jumped past it to fin.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then


            ' compteurtriangle keeps the running total across drops, and its value is written into
            ' compteur's Text.
            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle

        End If
        ' When nothing snapped and nothing was rejected, the drop was not near any target, so the
        ' piece goes back to triangle40_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle40_1.Top = triangle40_2.Top
            triangle40_1.Left = triangle40_2.Left
        End If
' Every rejection path jumps here, skipping both the counter and the return-to-start step above.
fin:


    End Sub


End Class
