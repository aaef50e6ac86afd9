' Handles the release of the draggable tile triangle46_4 on Panel1. It tries to snap the tile next
' to, or below, a tile already placed, checks that the touching sides have compatible codes, and
' opens one calculseul window with an arithmetic exercise for each pair of touching sides. Three
' placement attempts run in a fixed order, each only when the ones before it did not anchor the
' tile, and each records its outcome in the trg, trd and trh flags. Codes and values are fetched
' through couleur_triangle and chiffrage via shared fields that must be set just before each call
' and read right after it. A rejected placement sends the tile back to triangle46_1's position and
' leaves early; an anchored one adds one to the shared placement counter.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Button 2 is the right button and button 1 the left, as in the usual ActiveX mouse codes. Any
    ''' other button value skips both branches and still runs the whole placement logic.
    ''' </summary>
    Private Sub triangle46_4_MouseUpEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_4.MouseUpEvent
        ' At most one of these three windows is created per call, because each one belongs to a
        ' different attempt and only one attempt can anchor the tile.
        Dim fensilisse As calculseul
        Dim fensilisse2 As calculseul
        Dim fensilisse3 As calculseul
        ' A right-click swaps this tile for triangle46_5. The rest of the handler does not run for
        ' triangle46_4 after the swap.
        If eventArgs.button = 2 Then
            triangle46_4.Visible = False
            triangle46_5.Visible = True
            ' BringToFront puts triangle46_5 on top of the panel's z-order, so it is drawn above
            ' any control that overlaps it.
            triangle46_5.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown, a flag declared outside this handler.
        If eventArgs.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are reset on every release, so nothing from an earlier drop carries into
        ' this one. trgN marks that attempt N anchored the tile; trdN and trhN mark the two extra
        ' neighbours found during that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed side values of triangle46_4 that each neighbour's value is paired
        ' with. Attempt 1 pairs its anchor with chiffre1g (6), attempt 2 with chiffre1d (2) and
        ' attempt 3 with chiffre1h (3).
        chiffre1g = 6
        chiffre1d = 2
        chiffre1h = 3
        ' Attempt 1 builds every name from triangle1_1 to triangle61_5 with an odd suffix (1, 3 or
        ' 5) and looks each one up among Panel1's controls. That is 183 names, each costing a full
        ' pass over Panel1.Controls, and a name with no control simply matches nothing.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as placed. The drop must also sit higher than
                        ' socle1.Top minus the height of triangle1_1, so a tile released close to
                        ' socle1 never snaps here.
                        If (ctrl.Enabled = False) And (triangle46_4.Top < socle1.Top - triangle1_1.Height) Then 'ce triangle est un gauche
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so "triangle12_3" gives "coul12_3d". couleur is read right
                            ' after couleur_triangle is called, so this set, call, read order must
                            ' be kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"  'recuperation de couleur
                            couleur_triangle()
                            ' This is a window of plus or minus 10 px around the spot 30 px to the
                            ' right of the placed tile. Example: placed tile at Top 200, Left 100
                            ' and a drop at Top 205, Left 137 give 205 - 200 = 5 and 137 - 130 =
                            ' 7, both within 10, so the tile snaps to Top 200, Left 130.
                            If (triangle46_4.Top - ctrl.Top <= 10) And (triangle46_4.Top - ctrl.Top >= -10) And (triangle46_4.Left - (ctrl.Left + 30) <= 10) And (triangle46_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only codes 2 and 4 on the neighbour's "d" key are accepted. Any
                                ' other code rejects the drop even though it fell inside the
                                ' window.
                                If (couleur = 2) Or (couleur = 4) Then
                                    ' chiffre gets the same key that couleur1 was given, so the
                                    ' code and the value read for a neighbour always refer to the
                                    ' same tile.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is driven by the key in chiffre, and its result is
                                    ' read from chiffred, the field with the same "d" suffix. The
                                    ' value is kept in chiffre2d for the first exercise row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle46_4.Top = ctrl.Top  'alignement
                                    triangle46_4.Left = ctrl.Left + 30 'alignement
                                    ' Disabling marks the tile as placed, which is how every scan
                                    ' in this handler tells placed tiles apart from free ones.
                                    triangle46_4.Enabled = False 'desactivation
                                    trg1 = 1
                                Else
                                    ' On a rejected drop the tile returns to triangle46_1's
                                    ' position. The handler then exits before any window opens or
                                    ' the counter changes.
                                    triangle46_4.Top = triangle46_1.Top
                                    triangle46_4.Left = triangle46_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next b
        Next a
        ' This looks for the second neighbour of attempt 1: a placed odd-suffix tile exactly 30 px
        ' to the right of the snapped tile. Exact equality is used rather than the 10 px window,
        ' so a tile off by a single pixel is ignored rather than rejected.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right-hand neighbour is judged on its "g" key, while the
                                ' anchor was judged on its "d" key.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle46_4.Left + 30 = ctrl2.Left) And triangle46_4.Top = ctrl2.Top Then
                                    ' All four codes 1 to 4 are accepted on this side. Any other
                                    ' code rejects the placement.
                                    If (couleur = 1) Or (couleur = 2) Or (couleur = 3) Or (couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The value goes to chiffre3g, and trd1 turns on the
                                        ' second exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection also re-enables the tile, undoing the
                                        ' disable done when it snapped, so it can be dragged
                                        ' again. trg1 stays 1, but the early exit skips both the
                                        ' window and the counter.
                                        triangle46_4.Top = triangle46_1.Top
                                        triangle46_4.Left = triangle46_1.Left
                                        triangle46_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next d
            Next c
        End If
        ' This looks for the third neighbour of attempt 1: a placed odd-suffix tile at the same
        ' Left and exactly 53 px higher. Example: a tile snapped at Top 200 matches a tile at Top
        ' 147.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If (triangle46_4.Top - 53 = ctrl3.Top) And (triangle46_4.Left = ctrl3.Left) Then
                                    ' Only codes 1 and 4 on the neighbour's "b" key are accepted.
                                    ' The value goes to chiffre4b for the third row.
                                    If (couleur = 1) Or (couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle46_4.Top = triangle46_1.Top
                                        triangle46_4.Left = triangle46_1.Left
                                        triangle46_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next g
            Next f
        End If
        ' Overlap check: a placed even-suffix tile (suffix 2, 4 or 6) at exactly the same Top and
        ' Left means the spot is taken, so the tile is sent back and re-enabled. It runs after the
        ' neighbour checks but before any window opens, so a taken spot yields no exercise and no
        ' count. It runs whether or not attempt 1 anchored the tile.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle46_4 itself. It is an even-suffix
                            ' tile too and, once disabled by the snap, it would always match its
                            ' own position.
                            If (triangle46_4.Top = ctrl4.Top) And (triangle46_4.Left = ctrl4.Left) And (ctrl4.Name <> "triangle46_4") Then
                                triangle46_4.Enabled = True
                                triangle46_4.Top = triangle46_1.Top
                                triangle46_4.Left = triangle46_1.Left
                                triangle46_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next i
        Next h
        ' The exercise window is built only when attempt 1 anchored the tile. Each row pairs one
        ' neighbour value with the matching fixed side value of this tile.
        If trg1 = 1 Then
            ' The window is shown first and its fields are then filled on the live instance.
            fensilisse = New calculseul
            fensilisse.Show()
            ' operation chooses the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' Any other value leaves the first row's operands and sign unset.
            If operation = 1 Then
                ' With Option Strict Off, values that are not strings are converted implicitly
                ' when assigned to Text, and the comparisons below are late-bound.
                fensilisse.chiffre1.Text = chiffre2d
                fensilisse.chiffre2.Text = chiffre1g
                fensilisse.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the larger value is written first. Example: chiffre2d 4 and chiffre1g 6
                ' show 6 - 4. Equal values take the Else branch, which shows the same pair either
                ' way.
                If chiffre2d > chiffre1g Then
                    fensilisse.chiffre1.Text = chiffre2d
                    fensilisse.chiffre2.Text = chiffre1g
                Else
                    fensilisse.chiffre1.Text = chiffre1g
                    fensilisse.chiffre2.Text = chiffre2d
                End If
                fensilisse.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2, which picks the operand order for "x".
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    fensilisse.chiffre1.Text = chiffre2d
                    fensilisse.chiffre2.Text = chiffre1g
                Else
                    fensilisse.chiffre1.Text = chiffre1g
                    fensilisse.chiffre2.Text = chiffre2d
                End If
                fensilisse.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' ":" uses the same larger-first ordering as "-".
                If chiffre2d > chiffre1g Then
                    fensilisse.chiffre1.Text = chiffre2d
                    fensilisse.chiffre2.Text = chiffre1g
                Else
                    fensilisse.chiffre1.Text = chiffre1g
                    fensilisse.chiffre2.Text = chiffre2d
                End If
                fensilisse.signe1.Text = ":"
            End If
            ' The second row is filled only when the right-hand neighbour was found, and it pairs
            ' chiffre3g with chiffre1d (2).
            If trd1 = 1 Then
                If operation = 1 Then
                    fensilisse.chiffre3.Text = chiffre3g
                    fensilisse.chiffre4.Text = chiffre1d
                    fensilisse.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Same larger-first rule, applied to chiffre3g and chiffre1d.
                    If chiffre3g > chiffre1d Then
                        fensilisse.chiffre3.Text = chiffre3g
                        fensilisse.chiffre4.Text = chiffre1d
                    Else
                        fensilisse.chiffre3.Text = chiffre1d
                        fensilisse.chiffre4.Text = chiffre3g
                    End If
                    fensilisse.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so the three rows of one window can
                    ' have different operand orders.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fensilisse.chiffre3.Text = chiffre3g
                        fensilisse.chiffre4.Text = chiffre1d
                    Else
                        fensilisse.chiffre3.Text = chiffre1d
                        fensilisse.chiffre4.Text = chiffre3g
                    End If
                    fensilisse.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fensilisse.chiffre3.Text = chiffre3g
                        fensilisse.chiffre4.Text = chiffre1d
                    Else
                        fensilisse.chiffre3.Text = chiffre1d
                        fensilisse.chiffre4.Text = chiffre3g
                    End If
                    fensilisse.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the upper neighbour's chiffre4b with chiffre1h (3).
            If trh1 = 1 Then
                If operation = 1 Then
                    fensilisse.chiffre5.Text = chiffre4b
                    fensilisse.chiffre6.Text = chiffre1h
                    fensilisse.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' Same larger-first rule for the third row, with chiffre1h shown first when
                    ' the two values are equal.
                    If chiffre4b > chiffre1h Then
                        fensilisse.chiffre5.Text = chiffre4b
                        fensilisse.chiffre6.Text = chiffre1h
                    Else
                        fensilisse.chiffre5.Text = chiffre1h
                        fensilisse.chiffre6.Text = chiffre4b
                    End If
                    fensilisse.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fensilisse.chiffre5.Text = chiffre4b
                        fensilisse.chiffre6.Text = chiffre1h
                    Else
                        fensilisse.chiffre5.Text = chiffre1h
                        fensilisse.chiffre6.Text = chiffre4b
                    End If
                    fensilisse.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        fensilisse.chiffre5.Text = chiffre4b
                        fensilisse.chiffre6.Text = chiffre1h
                    Else
                        fensilisse.chiffre5.Text = chiffre1h
                        fensilisse.chiffre6.Text = chiffre4b
                    End If
                    fensilisse.signe3.Text = ":"
                End If
            End If
            ' A missing neighbour turns its row into "/" placeholders and disables its result box.
            ' Example: with only the anchor found, both resultat2 and resultat3 show "/" and
            ' cannot be edited.
            If trd1 = 0 Then
                fensilisse.chiffre3.Text = "/"
                fensilisse.chiffre4.Text = "/"
                fensilisse.resultat2.Text = "/"
                fensilisse.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fensilisse.chiffre5.Text = "/"
                fensilisse.chiffre6.Text = "/"
                fensilisse.resultat3.Text = "/"
                fensilisse.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing, that is when the window
            ' holds a single exercise.
            If trd1 = 0 And trh1 = 0 Then
                fensilisse.total.Text = "/"
                fensilisse.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets a label built from nombrechiffre, so
            ' 10 gives "10 x". m1 and m2 belong to the first row, which is always filled; m3 to m6
            ' are labelled only for rows that exist.
            If chiffremultiple = 1 Then
                fensilisse.m1.Text = nombrechiffre & " x"
                fensilisse.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fensilisse.m3.Text = nombrechiffre & " x"
                    fensilisse.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fensilisse.m5.Text = nombrechiffre & " x"
                    fensilisse.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Attempt 2 runs only when attempt 1 did not anchor. The tile may snap 30 px to the left
        ' of a placed odd-suffix tile, judged on that tile's "g" key with codes 1 to 4 accepted.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False) And (triangle46_4.Top < socle1.Top - triangle1_1.Height) Then 'ce triangle est un gauche
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'recuperation de couleur
                                couleur_triangle()
                                ' Example: placed tile at Top 200, Left 100 makes the target Left
                                ' 70. A drop at Top 196, Left 75 gives differences of -4 and 5, so
                                ' the tile snaps to Top 200, Left 70.
                                If (triangle46_4.Top - ctrl.Top <= 10) And (triangle46_4.Top - ctrl.Top >= -10) And (triangle46_4.Left - (ctrl.Left - 30) <= 10) And (triangle46_4.Left - (ctrl.Left - 30) >= -10) Then
                                    If (couleur = 1) Or (couleur = 2) Or (couleur = 3) Or (couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is paired later with chiffre1d in the first
                                        ' row of fensilisse2.
                                        chiffre2g = chiffreg
                                        triangle46_4.Top = ctrl.Top  'alignement
                                        triangle46_4.Left = ctrl.Left - 30 'alignement
                                        triangle46_4.Enabled = False 'desactivation
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is not read in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle46_4.Top = triangle46_1.Top
                                        triangle46_4.Left = triangle46_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next a
            ' Second neighbour of attempt 2: a tile exactly 30 px to the left of the snapped tile,
            ' judged on its "d" key with only codes 2 and 4 accepted. Its value goes to chiffre3d
            ' and trd2 is set.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle46_4.Left - 30 = ctrl2.Left) And triangle46_4.Top = ctrl2.Top Then
                                        If (couleur = 2) Or (couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Rejection re-enables the tile, undoing the snap's
                                            ' disable, and exits before the window and the
                                            ' counter.
                                            triangle46_4.Top = triangle46_1.Top
                                            triangle46_4.Left = triangle46_1.Left
                                            triangle46_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If
            ' Third neighbour of attempt 2: a tile exactly 53 px above at the same Left, judged on
            ' its "b" key as in attempt 1. chiffre4b is shared with attempt 1, which is harmless
            ' because only one attempt can anchor per call.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle46_4.Top - 53 = ctrl3.Top) And (triangle46_4.Left = ctrl3.Left) Then
                                        If (couleur = 1) Or (couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle46_4.Top = triangle46_1.Top
                                            triangle46_4.Left = triangle46_1.Left
                                            triangle46_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If
            ' Same overlap check as after attempt 1, now for the position attempt 2 settled on; it
            ' re-enables and sends back the tile when the spot is taken.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle46_4.Top = ctrl4.Top) And (triangle46_4.Left = ctrl4.Left) And (ctrl4.Name <> "triangle46_4") Then
                                    triangle46_4.Enabled = True
                                    triangle46_4.Top = triangle46_1.Top
                                    triangle46_4.Left = triangle46_1.Left
                                    triangle46_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' fensilisse2 fills the same layout as fensilisse with different pairs. Row 1 pairs
            ' chiffre2g with chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row 3 pairs
            ' chiffre4b with chiffre1h as before.
            If trg2 = 1 Then
                fensilisse2 = New calculseul
                fensilisse2.Show()
                If operation = 1 Then
                    fensilisse2.chiffre1.Text = chiffre2g
                    fensilisse2.chiffre2.Text = chiffre1d
                    fensilisse2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' The sign and ordering rules for each operation are the same as in the first
                    ' window; only the operands differ.
                    If chiffre2g > chiffre1d Then
                        fensilisse2.chiffre1.Text = chiffre2g
                        fensilisse2.chiffre2.Text = chiffre1d
                    Else
                        fensilisse2.chiffre1.Text = chiffre1d
                        fensilisse2.chiffre2.Text = chiffre2g
                    End If
                    fensilisse2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' Random operand order for "x", drawn as 1 or 2 as described above.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fensilisse2.chiffre1.Text = chiffre2g
                        fensilisse2.chiffre2.Text = chiffre1d
                    Else
                        fensilisse2.chiffre1.Text = chiffre1d
                        fensilisse2.chiffre2.Text = chiffre2g
                    End If
                    fensilisse2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fensilisse2.chiffre1.Text = chiffre2g
                        fensilisse2.chiffre2.Text = chiffre1d
                    Else
                        fensilisse2.chiffre1.Text = chiffre1d
                        fensilisse2.chiffre2.Text = chiffre2g
                    End If
                    fensilisse2.signe1.Text = ":"
                End If
                ' The second row exists only when the left-hand neighbour of attempt 2 was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        fensilisse2.chiffre3.Text = chiffre3d
                        fensilisse2.chiffre4.Text = chiffre1g
                        fensilisse2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fensilisse2.chiffre3.Text = chiffre3d
                            fensilisse2.chiffre4.Text = chiffre1g
                        Else
                            fensilisse2.chiffre3.Text = chiffre1g
                            fensilisse2.chiffre4.Text = chiffre3d
                        End If
                        fensilisse2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fensilisse2.chiffre3.Text = chiffre3d
                            fensilisse2.chiffre4.Text = chiffre1g
                        Else
                            fensilisse2.chiffre3.Text = chiffre1g
                            fensilisse2.chiffre4.Text = chiffre3d
                        End If
                        fensilisse2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fensilisse2.chiffre3.Text = chiffre3d
                            fensilisse2.chiffre4.Text = chiffre1g
                        Else
                            fensilisse2.chiffre3.Text = chiffre1g
                            fensilisse2.chiffre4.Text = chiffre3d
                        End If
                        fensilisse2.signe2.Text = ":"
                    End If
                End If
                ' The third row exists only when a tile was found directly above.
                If trh2 = 1 Then
                    If operation = 1 Then
                        fensilisse2.chiffre5.Text = chiffre4b
                        fensilisse2.chiffre6.Text = chiffre1h
                        fensilisse2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fensilisse2.chiffre5.Text = chiffre4b
                            fensilisse2.chiffre6.Text = chiffre1h
                        Else
                            fensilisse2.chiffre5.Text = chiffre1h
                            fensilisse2.chiffre6.Text = chiffre4b
                        End If
                        fensilisse2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fensilisse2.chiffre5.Text = chiffre4b
                            fensilisse2.chiffre6.Text = chiffre1h
                        Else
                            fensilisse2.chiffre5.Text = chiffre1h
                            fensilisse2.chiffre6.Text = chiffre4b
                        End If
                        fensilisse2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fensilisse2.chiffre5.Text = chiffre4b
                            fensilisse2.chiffre6.Text = chiffre1h
                        Else
                            fensilisse2.chiffre5.Text = chiffre1h
                            fensilisse2.chiffre6.Text = chiffre4b
                        End If
                        fensilisse2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows get "/" placeholders and disabled result boxes, exactly as in the
                ' first window.
                If trd2 = 0 Then
                    fensilisse2.chiffre3.Text = "/"
                    fensilisse2.chiffre4.Text = "/"
                    fensilisse2.resultat2.Text = "/"
                    fensilisse2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fensilisse2.chiffre5.Text = "/"
                    fensilisse2.chiffre6.Text = "/"
                    fensilisse2.resultat3.Text = "/"
                    fensilisse2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fensilisse2.total.Text = "/"
                    fensilisse2.total.Enabled = False
                End If
                ' The labels from nombrechiffre follow the same rule: the first row always gets
                ' them, the other two only when they exist.
                If chiffremultiple = 1 Then
                    fensilisse2.m1.Text = nombrechiffre & " x"
                    fensilisse2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fensilisse2.m3.Text = nombrechiffre & " x"
                        fensilisse2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fensilisse2.m5.Text = nombrechiffre & " x"
                        fensilisse2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Attempt 3 runs only when both earlier attempts failed. The tile may snap 53 px below a
        ' placed odd-suffix tile at the same Left, judged on that tile's "b" key with only codes 1
        ' and 4 accepted.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False) And (triangle46_4.Top < socle1.Top - triangle1_1.Height) Then 'ce triangle est moyen
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b" 'recuperation de couleur
                                couleur_triangle()
                                ' Example: placed tile at Top 100, Left 60 and a drop at Top 150,
                                ' Left 64 give 150 - 100 - 53 = -3 and 64 - 60 = 4, so the tile
                                ' snaps to Top 153, Left 60.
                                If (triangle46_4.Top - ctrl.Top - 53 <= 10) And (triangle46_4.Top - ctrl.Top - 53 >= -10) And (triangle46_4.Left - ctrl.Left <= 10) And (triangle46_4.Left - ctrl.Left >= -10) Then
                                    If (couleur = 1) Or (couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b is paired later with chiffre1h in the first
                                        ' row of fensilisse3.
                                        chiffre2b = chiffreb
                                        triangle46_4.Top = ctrl.Top + 53 'alignement
                                        triangle46_4.Left = ctrl.Left 'alignement
                                        triangle46_4.Enabled = False 'desactivation
                                        trg3 = 1
                                    Else
                                        triangle46_4.Top = triangle46_1.Top
                                        triangle46_4.Left = triangle46_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next a
            ' Second neighbour of attempt 3: a tile exactly 30 px to the left, on its "d" key with
            ' codes 2 or 4. Its value goes to chiffre3d and is paired later with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle46_4.Left - 30 = ctrl2.Left) And triangle46_4.Top = ctrl2.Top Then
                                        If (couleur = 2) Or (couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle46_4.Top = triangle46_1.Top
                                            triangle46_4.Left = triangle46_1.Left
                                            triangle46_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next d
                Next c
            End If
            ' Third neighbour of attempt 3: a tile exactly 30 px to the right, on its "g" key with
            ' codes 1 to 4, and its value goes to chiffre4g. In this attempt trh3 marks this
            ' right-hand neighbour, not a tile above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle46_4.Left + 30 = ctrl3.Left) And triangle46_4.Top = ctrl3.Top Then
                                        If (couleur = 1) Or (couleur = 2) Or (couleur = 3) Or (couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle46_4.Top = triangle46_1.Top
                                            triangle46_4.Left = triangle46_1.Left
                                            triangle46_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If
            ' Overlap check for the position attempt 3 settled on, with the same send-back and
            ' re-enable as before.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle46_4.Top = ctrl4.Top) And (triangle46_4.Left = ctrl4.Left) And (ctrl4.Name <> "triangle46_4") Then
                                    triangle46_4.Enabled = True
                                    triangle46_4.Top = triangle46_1.Top
                                    triangle46_4.Left = triangle46_1.Left
                                    triangle46_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' Row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with chiffre1g, and row
            ' 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                fensilisse3 = New calculseul
                fensilisse3.Show()
                If operation = 1 Then
                    fensilisse3.chiffre1.Text = chiffre2b
                    fensilisse3.chiffre2.Text = chiffre1h
                    fensilisse3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        fensilisse3.chiffre1.Text = chiffre2b
                        fensilisse3.chiffre2.Text = chiffre1h
                    Else
                        fensilisse3.chiffre1.Text = chiffre1h
                        fensilisse3.chiffre2.Text = chiffre2b
                    End If
                    fensilisse3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' Random operand order for "x" in the first row.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fensilisse3.chiffre1.Text = chiffre2b
                        fensilisse3.chiffre2.Text = chiffre1h
                    Else
                        fensilisse3.chiffre1.Text = chiffre1h
                        fensilisse3.chiffre2.Text = chiffre2b
                    End If
                    fensilisse3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        fensilisse3.chiffre1.Text = chiffre2b
                        fensilisse3.chiffre2.Text = chiffre1h
                    Else
                        fensilisse3.chiffre1.Text = chiffre1h
                        fensilisse3.chiffre2.Text = chiffre2b
                    End If
                    fensilisse3.signe1.Text = ":"
                End If
                ' The second row is filled only when the left-hand neighbour was found in attempt
                ' 3.
                If trd3 = 1 Then
                    If operation = 1 Then
                        fensilisse3.chiffre3.Text = chiffre3d
                        fensilisse3.chiffre4.Text = chiffre1g
                        fensilisse3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fensilisse3.chiffre3.Text = chiffre3d
                            fensilisse3.chiffre4.Text = chiffre1g
                        Else
                            fensilisse3.chiffre3.Text = chiffre1g
                            fensilisse3.chiffre4.Text = chiffre3d
                        End If
                        fensilisse3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fensilisse3.chiffre3.Text = chiffre3d
                            fensilisse3.chiffre4.Text = chiffre1g
                        Else
                            fensilisse3.chiffre3.Text = chiffre1g
                            fensilisse3.chiffre4.Text = chiffre3d
                        End If
                        fensilisse3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fensilisse3.chiffre3.Text = chiffre3d
                            fensilisse3.chiffre4.Text = chiffre1g
                        Else
                            fensilisse3.chiffre3.Text = chiffre1g
                            fensilisse3.chiffre4.Text = chiffre3d
                        End If
                        fensilisse3.signe2.Text = ":"
                    End If
                End If
                ' The third row is filled only when the right-hand neighbour was found in attempt
                ' 3.
                If trh3 = 1 Then
                    If operation = 1 Then
                        fensilisse3.chiffre5.Text = chiffre4g
                        fensilisse3.chiffre6.Text = chiffre1d
                        fensilisse3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            fensilisse3.chiffre5.Text = chiffre4g
                            fensilisse3.chiffre6.Text = chiffre1d
                        Else
                            fensilisse3.chiffre5.Text = chiffre1d
                            fensilisse3.chiffre6.Text = chiffre4g
                        End If
                        fensilisse3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fensilisse3.chiffre5.Text = chiffre4g
                            fensilisse3.chiffre6.Text = chiffre1d
                        Else
                            fensilisse3.chiffre5.Text = chiffre1d
                            fensilisse3.chiffre6.Text = chiffre4g
                        End If
                        fensilisse3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            fensilisse3.chiffre5.Text = chiffre4g
                            fensilisse3.chiffre6.Text = chiffre1d
                        Else
                            fensilisse3.chiffre5.Text = chiffre1d
                            fensilisse3.chiffre6.Text = chiffre4g
                        End If
                        fensilisse3.signe3.Text = ":"
                    End If
                End If
                ' "/" placeholders and disabled boxes for the rows of attempt 3 that have no
                ' neighbour.
                If trd3 = 0 Then
                    fensilisse3.chiffre3.Text = "/"
                    fensilisse3.chiffre4.Text = "/"
                    fensilisse3.resultat2.Text = "/"
                    fensilisse3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fensilisse3.chiffre5.Text = "/"
                    fensilisse3.chiffre6.Text = "/"
                    fensilisse3.resultat3.Text = "/"
                    fensilisse3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fensilisse3.total.Text = "/"
                    fensilisse3.total.Enabled = False
                End If
                ' nombrechiffre labels for the rows that exist in this window.
                If chiffremultiple = 1 Then
                    fensilisse3.m1.Text = nombrechiffre & " x"
                    fensilisse3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fensilisse3.m3.Text = nombrechiffre & " x"
                        fensilisse3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fensilisse3.m5.Text = nombrechiffre & " x"
                        fensilisse3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' When no attempt anchored, the tile returns to triangle46_1's position. Its Enabled state
        ' is unchanged, since none of the attempts disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle46_4.Top = triangle46_1.Top
            triangle46_4.Left = triangle46_1.Left
        End If
        ' Only drops that reach this point with an anchor are counted, because every rejection
        ' above exits first. Example: compteurtriangle 7 becomes 8 and compteur shows "8".
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
