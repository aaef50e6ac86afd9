' Handles the mouse release on the tile triangle45_1. Apart from the button-2 swap, a release
' tries to snap the tile beside an even-numbered triangle already placed on Panel1. Three
' placements are tried in order: to the right of a placed triangle, to its left, then above it.
' Each later placement runs only if no earlier one snapped. A placement reads the placed
' triangle's side value through couleur_triangle and chiffrage, then checks the tile's other
' neighbours and any overlap with a placed odd-numbered triangle. A snap opens a calculseul form
' with up to three operand pairs and raises the compteur count, while any rejection sends the tile
' back to triangle45_2's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle45_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_1.MouseUpEvent
        ' Button 2 is the right button. It hides this tile and brings triangle45_2 to the front in
        ' its place, and the rest of the handler does not run afterwards.
        If e.button = 2 Then
            triangle45_1.Visible = False
            triangle45_2.Visible = True
            triangle45_2.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. A release with any other button except 2 still runs all
        ' the snap checks below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags record which placement snapped (trg1, trg2, trg3) and which extra
        ' neighbours matched it (trd and trh for each). They are cleared first so the checks and
        ' the filling of calculseul below depend only on this drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the tile's own values for its g, d and b sides. Each one is the partner paired
        ' with a neighbour's value in a calculseul row. For example, in the first placement
        ' chiffre1g = 2 meets the left triangle's chiffre2d in row 1, and chiffre1d = 8 meets the
        ' right neighbour's chiffre3g in row 2.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1b = 2

        ' First placement: the tile goes to the right of a placed triangle. The loops build the
        ' names triangle1_2 through triangle61_6, with b taking 2, 4 and 6. Each name walks every
        ' control on Panel1, so one sweep makes 183 full passes. A control counts only if it is
        ' disabled and its Top is above socle1.Top by more than one tile height. For example, with
        ' socle1.Top 500 and a height of 53, only a Top below 447 qualifies.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives couleur1 "coul12_4d". The code reads couleur
                            ' right after couleur_triangle runs, but it only uses that value when
                            ' the position test below passes.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The test accepts a tile within 10 pixels, in both directions, of the
                            ' spot 30 pixels right of the placed triangle. Example: a triangle at
                            ' Left 100, Top 200 and a tile dropped at Left 135, Top 195 give 135 -
                            ' 130 = 5 and 195 - 200 = -5. Both are in range, so the tile snaps to
                            ' Left 130, Top 200.
                            If triangle45_1.Top - ctrl.Top <= 10 And triangle45_1.Top - ctrl.Top >= -10 And triangle45_1.Left - (ctrl.Left + 30) <= 10 And triangle45_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' The placed triangle's d side must read 1 to 4. Any other value
                                ' returns the tile to triangle45_2's spot and ends the handler, so
                                ' neither the counter nor a calculseul form is touched.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffred is read right after chiffrage runs with chiffre set
                                    ' to the same coul name, and it is kept as chiffre2d for row
                                    ' 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle45_1.Top = ctrl.Top
                                    triangle45_1.Left = ctrl.Left + 30
                                    ' Disabling the tile puts it in the same state as the placed
                                    ' pieces, since every sweep in this handler only looks at
                                    ' disabled controls. Snapping to the neighbour's exact
                                    ' coordinates lets the later neighbour tests use plain
                                    ' equality instead of a tolerance.
                                    triangle45_1.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle45_1.Top = triangle45_2.Top
                                    triangle45_1.Left = triangle45_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This checks the right-hand neighbour of the snapped tile: a placed even triangle exactly
        ' 30 pixels further right on the same Top. Its g side must show 2 or 4, which becomes
        ' chiffre3g for row 2. Any other value sends the tile back, re-enables it and stops. With
        ' no triangle at that spot, trd1 stays 0 and row 2 is blanked later.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle45_1.Left + 30 = ctrl2.Left And triangle45_1.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle45_1.Top = triangle45_2.Top
                                        triangle45_1.Left = triangle45_2.Left
                                        triangle45_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This checks the neighbour below: a placed even triangle exactly 53 pixels lower at the
        ' same Left. Its h side must show 1 or 4, which gives chiffre4h for row 3 and trh1 = 1.
        ' Any other value rejects the drop like the test above.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle45_1.Top + 53 = ctrl3.Top And triangle45_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle45_1.Top = triangle45_2.Top
                                        triangle45_1.Left = triangle45_2.Left
                                        triangle45_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This is the overlap test on odd-numbered names, with i taking 1, 3 and 5. A placed odd
        ' triangle at exactly the tile's Top and Left rejects the drop. The name test is needed
        ' because triangle45_1 is itself odd-numbered; once snapped and disabled, it would
        ' otherwise match its own position. The sweep runs even when nothing snapped, and then
        ' only an odd triangle at exactly the free drop position triggers it.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle45_1.Top = ctrl4.Top And triangle45_1.Left = ctrl4.Left And ctrl4.Name <> "triangle45_1" Then
                                ' A rejection here ends the handler, so the later placements are
                                ' never tried for this drop, even if the first one did not snap.
                                triangle45_1.Enabled = True
                                triangle45_1.Top = triangle45_2.Top
                                triangle45_1.Left = triangle45_2.Left
                                triangle45_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul form is created and shown for each successful drop, then Timer2 starts
        ' and valide is set to "1" before the fields are filled. Row 1 always pairs the left
        ' triangle's chiffre2d with chiffre1g. operation picks the sign: 1 gives "+", 2 gives "-",
        ' 3 gives "x" and 4 gives ":".
        If trg1 = 1 Then
            Dim calc As New calculseul
            calc.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' For an operation outside 1 to 4, this block leaves row 1's operands and sign unset.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For "-", the larger value goes first. chiffre2d = 5 against chiffre1g = 2 shows
                ' 5 - 2, and chiffre2d = 1 shows 2 - 1. Equal values take the else branch, which
                ' shows the same two numbers.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2. For example, 0.7 gives 2.4 and then 2. The two
                ' factors of the product therefore appear in a random order.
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
                ' Division uses the same larger-first rule as subtraction, so 8 and 2 always show
                ' as 8 : 2.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's chiffre3g with the tile's chiffre1d and follows
            ' the same sign, ordering and random-order rules as row 1.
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

            ' Row 3 pairs the lower neighbour's chiffre4h with the tile's chiffre1b, under the
            ' same rules.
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

            ' A row with no matching neighbour shows "/" in both operands and in its result box,
            ' and that result box is disabled.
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
            ' total is blanked and disabled only when rows 2 and 3 are both missing. With a single
            ' pair there is nothing to add up, but with two or three pairs total stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If

            ' With chiffremultiple = 1, each shown operand gets a label of nombrechiffre followed
            ' by " x". Row 1 always gets its labels, and rows 2 and 3 get them only when their
            ' neighbour matched, so blanked rows keep their labels untouched.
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

        ' Second placement, tried only when the first did not snap: the tile goes 30 pixels left
        ' of a placed even triangle. That triangle's g side must be 2 or 4. The same height limit
        ' above socle1 and the same reject-and-exit handling apply.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10-pixel window now centres on ctrl.Left - 30. A
                                ' triangle at Left 100 accepts a tile dropped between Left 60 and
                                ' 80, and the tile snaps to Left 70.
                                If triangle45_1.Top - ctrl.Top <= 10 And triangle45_1.Top - ctrl.Top >= -10 And triangle45_1.Left - (ctrl.Left - 30) <= 10 And triangle45_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle45_1.Top = ctrl.Top
                                        triangle45_1.Left = ctrl.Left - 30
                                        triangle45_1.Enabled = False
                                        trg2 = 1
                                        ' Only this placement sets gauche, and the handler does
                                        ' not clear it at the top with the tr flags.
                                        gauche = 1

                                    Else
                                        triangle45_1.Top = triangle45_2.Top
                                        triangle45_1.Left = triangle45_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This checks the neighbour further left: a placed even triangle exactly 30 pixels
            ' left of the snapped tile. Its d side must show 1 to 4, which gives chiffre3d for row
            ' 2 and trd2 = 1. Any other value sends the tile back and stops.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle45_1.Left - 30 = ctrl2.Left And triangle45_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle45_1.Top = triangle45_2.Top
                                            triangle45_1.Left = triangle45_2.Left
                                            triangle45_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The neighbour-below test is the same as in the first placement. It fills chiffre4h
            ' and sets trh2 for row 3.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle45_1.Top + 53 = ctrl3.Top And triangle45_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle45_1.Top = triangle45_2.Top
                                            triangle45_1.Left = triangle45_2.Left
                                            triangle45_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This repeats the odd-triangle overlap rejection. A rejection here also prevents the
            ' third placement from running.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_1.Top = ctrl4.Top And triangle45_1.Left = ctrl4.Left And ctrl4.Name <> "triangle45_1" Then
                                    triangle45_1.Enabled = True
                                    triangle45_1.Top = triangle45_2.Top
                                    triangle45_1.Left = triangle45_2.Left
                                    triangle45_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 now pairs the right-hand triangle's chiffre2g with the tile's chiffre1d, and
            ' row 2 pairs the further-left neighbour's chiffre3d with chiffre1g. Example for "-":
            ' chiffre2g = 3 against chiffre1d = 8 shows 8 - 3 because the larger goes first.
            If trg2 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"

                ElseIf operation = 3 Then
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

                ' Row 2 uses chiffre3d and chiffre1g, with the same sign choice and larger-first
                ' or random ordering as row 1.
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

                ' Row 3 is filled exactly as in the first placement, from chiffre4h and chiffre1b.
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
                ' Missing rows get the same "/" placeholders and disabled result boxes, and total
                ' is disabled when both rows are missing.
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

                ' The prefix labels follow the first placement's rule, using trd2 and trh2 for
                ' rows 2 and 3.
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

        ' Third placement, tried only when neither side placement snapped: the tile sits above a
        ' placed even triangle at the same Left. The lower triangle's h side must show 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 moves the target 53 pixels above the placed triangle.
                                ' With ctrl.Top 200 and tile Top 150, 150 - 200 + 53 = 3 is inside
                                ' the window, so the tile snaps to Top 147 at the triangle's Left.
                                ' This is the same 53-pixel step the side placements use to look
                                ' for a neighbour below.
                                If triangle45_1.Top - ctrl.Top + 53 <= 10 And triangle45_1.Top - ctrl.Top + 53 >= -10 And triangle45_1.Left - ctrl.Left <= 10 And triangle45_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle45_1.Top = ctrl.Top - 53
                                        triangle45_1.Left = ctrl.Left
                                        triangle45_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle45_1.Top = triangle45_2.Top
                                        triangle45_1.Left = triangle45_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This checks the neighbour on the left of the snapped tile. A d side of 1 to 4 gives
            ' chiffre3d and trd3 = 1, and any other value rejects the drop.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle45_1.Left - 30 = ctrl2.Left And triangle45_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle45_1.Top = triangle45_2.Top
                                            triangle45_1.Left = triangle45_2.Left
                                            triangle45_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This checks the neighbour on the right of the snapped tile: a placed even triangle
            ' exactly 30 pixels further right. Its g side must be 2 or 4, and a match stores
            ' chiffre3g and also sets trd3 = 1, so row 2 uses a single flag for either side.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle45_1.Left + 30 = ctrl3.Left And triangle45_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle45_1.Top = triangle45_2.Top
                                            triangle45_1.Left = triangle45_2.Left
                                            triangle45_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This repeats the overlap rejection against placed odd triangles at the snapped
            ' position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_1.Top = ctrl4.Top And triangle45_1.Left = ctrl4.Left And ctrl4.Name <> "triangle45_1" Then
                                    triangle45_1.Enabled = True
                                    triangle45_1.Top = triangle45_2.Top
                                    triangle45_1.Left = triangle45_2.Left
                                    triangle45_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the lower triangle's chiffre2h with the tile's chiffre1b. The sign,
            ' larger-first ordering and random order follow operation as in the other placements.
            If trg3 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2h
                    calc.chiffre2.Text = chiffre1b
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                ' Whenever trd3 is 1, row 2 shows chiffre3d against chiffre1g.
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

                ' When trh3 is 1, row 3 pairs chiffre4h with chiffre1b.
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
                ' Rows without a flag set get "/" placeholders, and their result boxes are
                ' disabled.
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

                ' The labels follow the same chiffremultiple rule, keyed on trd3 and trh3.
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

        ' Each successful placement adds one to compteurtriangle and shows it in compteur. Drops
        ' that end through Exit Sub never reach this point, so rejected drops are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' A drop that matched no placement and was not rejected earlier goes back to
        ' triangle45_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle45_1.Top = triangle45_2.Top
            triangle45_1.Left = triangle45_2.Left
        End If

    End Sub
End Class
