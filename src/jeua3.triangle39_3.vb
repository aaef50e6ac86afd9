' Handles the release of the draggable piece triangle39_3 on Panel1: a right click swaps it for
' triangle39_4, and any other release tries to snap it against a piece that is already placed
' (disabled). Three attempts run in turn: beside an anchor on its left, then beside one on its
' right, then on top of one. In each attempt, the touching edges of the neighbours are checked by
' colour through couleur_triangle and read as numbers through chiffrage. Both exchange data with
' this handler through fields: couleur1/couleur and chiffre/chiffreg/chiffred/chiffreh. A colour
' mismatch or an overlap sends the piece back to where triangle39_2 sits and ends the handler. A
' successful placement opens a calculseul form with one exercise per touching edge and increments
' compteurtriangle.
Imports AxTransPicture

Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Only e.button is read from the event arguments. Positions come from the controls themselves,
    ''' so the checks below see wherever the drag left triangle39_3.
    ''' </summary>
    Private Sub triangle39_3_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle39_3.MouseUpEvent

        ' The right button swaps this piece for triangle39_4. The placement checks below do not run
        ' after a right release, because the handler leaves here.
        If e.button = 2 Then
            Me.triangle39_3.Visible = False
            Me.triangle39_4.Visible = True
            ' BringToFront makes the substitute piece draw over any control it overlaps on the
            ' panel.
            Me.triangle39_4.BringToFront()
            Exit Sub
        End If

        ' _mouseDown is cleared only on a left release. Any other button that is not the right one
        ' still reaches the placement checks with _mouseDown untouched.
        If e.button = 1 Then
            Me._mouseDown = False
        End If


        ' Each attempt has three flags: g for an anchor found, d for a side neighbour and h for a
        ' piece underneath. Suffixes 1, 2 and 3 match the three attempts. Every later block is
        ' gated on these flags, so they start at 0 on each release.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own edge values: 3 on its left edge, 6 on its right edge and 9 on
        ' its bottom. Each exercise row pairs one of them with the number on the neighbouring edge
        ' that touches it.
        chiffre1g = 3
        chiffre1d = 6
        chiffre1b = 9


        ' The first attempt places the piece to the right of an anchor. It scans the 183 names
        ' triangle1_2 to triangle61_6, using even suffixes only, and walks all of Panel1's
        ' controls for each name.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' CStr gives the digits without the leading space that Str would add, so names
                ' such as "triangle39_4" compare equal to control names.
                triangle = ("triangle" + CStr(a) + "_" + CStr(b))
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is the placed state; this handler sets it on
                        ' triangle39_3 when it snaps. The Top test keeps only pieces more than one
                        ' piece height above socle1. For example, with socle1.Top = 500 and
                        ' triangle1_1.Height = 50, an anchor needs Top < 450.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives couleur1 = "coul12_4d". couleur is read right
                            ' after the call, so the code relies on couleur_triangle to set it
                            ' from couleur1. The colour is computed for every placed piece, even
                            ' those outside the snap window.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The snap window is ±10 px around the spot 30 px right of the anchor
                            ' at the same Top. Example: an anchor at Left 200, Top 100 gives the
                            ' target (230, 100). A release at Left 236, Top 95 differs by 6 and
                            ' -5, so it matches and the piece moves exactly onto (230, 100).
                            If triangle39_3.Top - ctrl.Top <= 10 And triangle39_3.Top - ctrl.Top >= -10 And triangle39_3.Left - (ctrl.Left + 30) <= 10 And triangle39_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour 4 passes all three edge checks in this handler. Colour 1
                                ' passes only the left-edge ("g") checks, 2 only the right-edge
                                ' ("d") checks and 3 only the bottom ("h") checks.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage is handed the name in chiffre and its result is
                                    ' read from chiffred. The anchor's right-edge number becomes
                                    ' chiffre2d, which the form later sets against chiffre1g (3).
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle39_3.Top = ctrl.Top
                                    triangle39_3.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same state the
                                    ' scans look for in other pieces. The scan continues after
                                    ' this match, so a later name whose piece also falls inside
                                    ' the window moves the piece again and overwrites chiffre2d.
                                    triangle39_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On an anchor colour mismatch the piece returns to
                                    ' triangle39_2's position and the handler ends. No form is
                                    ' shown and the counter is not changed.
                                    triangle39_3.Top = triangle39_2.Top
                                    triangle39_3.Left = triangle39_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Once snapped, the position is exact, so this check uses plain equality. A placed even
        ' piece whose Left is exactly 30 more, at the same Top, touches this piece's right edge.
        ' That neighbour's left-edge colour must be 1 or 4, and its number goes to chiffre3g to be
        ' paired with chiffre1d (6). No socle1 filter applies here.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = ("triangle" + CStr(c) + "_" + CStr(d))
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle39_3.Left + 30 = ctrl2.Left And triangle39_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour mismatch also re-enables the piece. This
                                        ' undoes the Enabled = False set when it snapped, so the
                                        ' piece can be dragged again.
                                        triangle39_3.Top = triangle39_2.Top
                                        triangle39_3.Left = triangle39_2.Left
                                        triangle39_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' A placed even piece exactly 53 px lower at the same Left sits under this piece. Its "h"
        ' colour must be 3 or 4, and its number goes to chiffre4h to be paired with chiffre1b (9).
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = ("triangle" + CStr(f) + "_" + CStr(g))
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle39_3.Top + 53 = ctrl3.Top And triangle39_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle39_3.Top = triangle39_2.Top
                                        triangle39_3.Left = triangle39_2.Left
                                        triangle39_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap guard runs whether or not an anchor was found. If any placed piece with an
        ' odd suffix (_1, _3, _5) sits at exactly this Top and Left, the piece is sent back. The
        ' name test skips triangle39_3 itself, which has an odd suffix and, once snapped, is
        ' disabled at that very spot.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = ("triangle" + CStr(h) + "_" + CStr(i))
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle39_3.Top = ctrl4.Top And triangle39_3.Left = ctrl4.Left And ctrl4.Name <> "triangle39_3" Then
                                ' Enabled is restored so the returned piece can be picked up
                                ' again, even if it had snapped earlier in this call.
                                triangle39_3.Enabled = True
                                triangle39_3.Top = triangle39_2.Top
                                triangle39_3.Left = triangle39_2.Left
                                triangle39_3.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This block builds the exercise form for the first attempt. operation picks the sign. For
        ' 1 the sign is "+". For 2 ("-") and 4 (":") the larger value is written first. For 3
        ' ("x") the operand order is random. Example: with operation 2, chiffre2d = 2 gives the
        ' row 3 - 2, while chiffre2d = 5 gives 5 - 3. The numbers are assigned to Text by implicit
        ' conversion.
        If trg1 = 1 Then
            ' A new calculseul is created and shown on every counted placement; this handler keeps
            ' no reference to earlier ones.
            Dim tr1 As New calculseul
            tr1.Show()
            If operation = 1 Then
                tr1.chiffre1.Text = chiffre2d
                tr1.chiffre2.Text = chiffre1g
                tr1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' When the two values are equal, the Else branch puts chiffre1g first. The row
                ' reads the same either way.
                If chiffre2d > chiffre1g Then
                    tr1.chiffre1.Text = chiffre2d
                    tr1.chiffre2.Text = chiffre1g
                Else
                    tr1.chiffre1.Text = chiffre1g
                    tr1.chiffre2.Text = chiffre2d
                End If
                tr1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator. Rnd returns a value in [0, 1), so Int(2 *
                ' Rnd()) + 1 is 1 or 2 with equal odds and chooses which operand comes first.
                Randomize()
                mul = Int(2 * Rnd()) + 1
                If mul = 1 Then
                    tr1.chiffre1.Text = chiffre2d
                    tr1.chiffre2.Text = chiffre1g
                Else
                    tr1.chiffre1.Text = chiffre1g
                    tr1.chiffre2.Text = chiffre2d
                End If

                tr1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    tr1.chiffre1.Text = chiffre2d
                    tr1.chiffre2.Text = chiffre1g
                Else
                    tr1.chiffre1.Text = chiffre1g
                    tr1.chiffre2.Text = chiffre2d
                End If
                tr1.signe1.Text = ":"
            End If
            ' The second row is filled only when a right-hand neighbour was found. It pairs the
            ' neighbour's chiffre3g with this piece's right value chiffre1d, using the same
            ' operand rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    tr1.chiffre3.Text = chiffre3g
                    tr1.chiffre4.Text = chiffre1d
                    tr1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        tr1.chiffre3.Text = chiffre3g
                        tr1.chiffre4.Text = chiffre1d
                    Else
                        tr1.chiffre3.Text = chiffre1d
                        tr1.chiffre4.Text = chiffre3g
                    End If
                    tr1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd()) + 1
                    If mul = 1 Then
                        tr1.chiffre3.Text = chiffre3g
                        tr1.chiffre4.Text = chiffre1d
                    Else
                        tr1.chiffre3.Text = chiffre1d
                        tr1.chiffre4.Text = chiffre3g
                    End If
                    tr1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        tr1.chiffre3.Text = chiffre3g
                        tr1.chiffre4.Text = chiffre1d
                    Else
                        tr1.chiffre3.Text = chiffre1d
                        tr1.chiffre4.Text = chiffre3g
                    End If
                    tr1.signe2.Text = ":"
                End If
            End If
            ' The third row covers the piece underneath and pairs chiffre4h with chiffre1b, again
            ' with the same rules per operation.
            If trh1 = 1 Then
                If operation = 1 Then
                    tr1.chiffre5.Text = chiffre4h
                    tr1.chiffre6.Text = chiffre1b
                    tr1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        tr1.chiffre5.Text = chiffre4h
                        tr1.chiffre6.Text = chiffre1b
                    Else
                        tr1.chiffre5.Text = chiffre1b
                        tr1.chiffre6.Text = chiffre4h
                    End If
                    tr1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd()) + 1
                    If mul = 1 Then
                        tr1.chiffre5.Text = chiffre4h
                        tr1.chiffre6.Text = chiffre1b
                    Else
                        tr1.chiffre5.Text = chiffre1b
                        tr1.chiffre6.Text = chiffre4h
                    End If
                    tr1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        tr1.chiffre5.Text = chiffre4h
                        tr1.chiffre6.Text = chiffre1b
                    Else
                        tr1.chiffre5.Text = chiffre1b
                        tr1.chiffre6.Text = chiffre4h
                    End If
                    tr1.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows "/" in its operands and result, and its result box
            ' is disabled so it takes no answer. When both extra rows are empty, the total box is
            ' blanked the same way, leaving only the first row active.
            If trd1 = 0 Then
                tr1.chiffre3.Text = "/"
                tr1.chiffre4.Text = "/"
                tr1.resultat2.Text = "/"
                tr1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                tr1.chiffre5.Text = "/"
                tr1.chiffre6.Text = "/"
                tr1.resultat3.Text = "/"
                tr1.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                tr1.total.Text = "/"
                tr1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, every operand of a filled row gets the label
            ' nombrechiffre & " x"; for example, nombrechiffre = 10 gives "10 x". m1 and m2 are
            ' always set because row 1 exists whenever this block runs.
            If chiffremultiple = 1 Then
                tr1.m1.Text = nombrechiffre & " x"
                tr1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    tr1.m3.Text = nombrechiffre & " x"
                    tr1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    tr1.m5.Text = nombrechiffre & " x"
                    tr1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The second attempt runs only if no anchor was found on the left; it places the piece to
        ' the left of an anchor. The anchor's left-edge ("g") colour must be 1 or 4. Its number
        ' becomes chiffre2g, which is later paired with this piece's right value chiffre1d (6).
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = ("triangle" + CStr(a) + "_" + CStr(b))
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' This window mirrors the first one, with the target at ctrl.Left
                                ' - 30. Example: an anchor at (200, 100) gives target Left 170. A
                                ' release at Left 162, Top 104 differs by -8 and 4, so it matches.
                                If triangle39_3.Top - ctrl.Top <= 10 And triangle39_3.Top - ctrl.Top >= -10 And triangle39_3.Left - (ctrl.Left - 30) <= 10 And triangle39_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle39_3.Top = ctrl.Top
                                        triangle39_3.Left = ctrl.Left - 30
                                        triangle39_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt; this handler never
                                        ' reads it.
                                        gauche = 1
                                    Else
                                        triangle39_3.Top = triangle39_2.Top
                                        triangle39_3.Left = triangle39_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This check looks for a neighbour on the far side, now to the left. A placed even
            ' piece exactly 30 px left at the same Top needs a right-edge colour of 2 or 4, and
            ' its number, chiffre3d, meets chiffre1g (3).
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle" + CStr(c) + "_" + CStr(d))
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle39_3.Left - 30 = ctrl2.Left And triangle39_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle39_3.Top = triangle39_2.Top
                                            triangle39_3.Left = triangle39_2.Left
                                            triangle39_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The bottom neighbour uses the same 53 px test as in the first attempt and records
            ' its number in chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" + CStr(f) + "_" + CStr(g))
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle39_3.Top + 53 = ctrl3.Top And triangle39_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle39_3.Top = triangle39_2.Top
                                            triangle39_3.Left = triangle39_2.Left
                                            triangle39_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This repeats the overlap guard, checking the position the second attempt may have
            ' snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle" + CStr(h) + "_" + CStr(i))
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_3.Top = ctrl4.Top And triangle39_3.Left = ctrl4.Left And ctrl4.Name <> "triangle39_3" Then
                                    triangle39_3.Enabled = True
                                    triangle39_3.Top = triangle39_2.Top
                                    triangle39_3.Left = triangle39_2.Left
                                    triangle39_3.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form for the second attempt mirrors the first. The anchor's chiffre2g meets
            ' chiffre1d (6), the left neighbour's chiffre3d meets chiffre1g (3), and the piece
            ' underneath (chiffre4h) meets chiffre1b (9).
            If trg2 = 1 Then
                Dim tr2 As New calculseul
                tr2.Show()
                If operation = 1 Then
                    tr2.chiffre1.Text = chiffre2g
                    tr2.chiffre2.Text = chiffre1d
                    tr2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        tr2.chiffre1.Text = chiffre2g
                        tr2.chiffre2.Text = chiffre1d
                    Else
                        tr2.chiffre1.Text = chiffre1d
                        tr2.chiffre2.Text = chiffre2g
                    End If
                    tr2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd()) + 1
                    If mul = 1 Then
                        tr2.chiffre1.Text = chiffre2g
                        tr2.chiffre2.Text = chiffre1d
                    Else
                        tr2.chiffre1.Text = chiffre1d
                        tr2.chiffre2.Text = chiffre2g
                    End If
                    tr2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        tr2.chiffre1.Text = chiffre2g
                        tr2.chiffre2.Text = chiffre1d
                    Else
                        tr2.chiffre1.Text = chiffre1d
                        tr2.chiffre2.Text = chiffre2g
                    End If
                    tr2.signe1.Text = ":"
                End If


                If trd2 = 1 Then
                    If operation = 1 Then
                        tr2.chiffre3.Text = chiffre3d
                        tr2.chiffre4.Text = chiffre1g
                        tr2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            tr2.chiffre3.Text = chiffre3d
                            tr2.chiffre4.Text = chiffre1g
                        Else
                            tr2.chiffre3.Text = chiffre1g
                            tr2.chiffre4.Text = chiffre3d
                        End If
                        tr2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd()) + 1
                        If mul = 1 Then
                            tr2.chiffre3.Text = chiffre3d
                            tr2.chiffre4.Text = chiffre1g
                        Else
                            tr2.chiffre3.Text = chiffre1g
                            tr2.chiffre4.Text = chiffre3d
                        End If
                        tr2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            tr2.chiffre3.Text = chiffre3d
                            tr2.chiffre4.Text = chiffre1g
                        Else
                            tr2.chiffre3.Text = chiffre1g
                            tr2.chiffre4.Text = chiffre3d
                        End If
                        tr2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        tr2.chiffre5.Text = chiffre4h
                        tr2.chiffre6.Text = chiffre1b
                        tr2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            tr2.chiffre5.Text = chiffre4h
                            tr2.chiffre6.Text = chiffre1b
                        Else
                            tr2.chiffre5.Text = chiffre1b
                            tr2.chiffre6.Text = chiffre4h
                        End If
                        tr2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd()) + 1
                        If mul = 1 Then
                            tr2.chiffre5.Text = chiffre4h
                            tr2.chiffre6.Text = chiffre1b
                        Else
                            tr2.chiffre5.Text = chiffre1b
                            tr2.chiffre6.Text = chiffre4h
                        End If
                        tr2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            tr2.chiffre5.Text = chiffre4h
                            tr2.chiffre6.Text = chiffre1b
                        Else
                            tr2.chiffre5.Text = chiffre1b
                            tr2.chiffre6.Text = chiffre4h
                        End If
                        tr2.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then
                    tr2.chiffre3.Text = "/"
                    tr2.chiffre4.Text = "/"
                    tr2.resultat2.Text = "/"
                    tr2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    tr2.chiffre5.Text = "/"
                    tr2.chiffre6.Text = "/"
                    tr2.resultat3.Text = "/"
                    tr2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    tr2.total.Text = "/"
                    tr2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    tr2.m1.Text = nombrechiffre & " x"
                    tr2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        tr2.m3.Text = nombrechiffre & " x"
                        tr2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        tr2.m5.Text = nombrechiffre & " x"
                        tr2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The third attempt runs only if neither side attachment found an anchor; it stacks the
        ' piece on top of an anchor. The anchor's "h" colour must be 3 or 4, and its number
        ' becomes chiffre2h, paired with chiffre1b (9).
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = ("triangle" + CStr(a) + "_" + CStr(b))
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The test uses Top - anchor.Top + 53, so the target Top is the
                                ' anchor's Top minus 53 at the same Left. Example: an anchor at
                                ' (200, 300) and a release at Left 205, Top 240 give 240 - 300 +
                                ' 53 = -7 and 5. Both are within ±10, so the piece snaps to (200,
                                ' 247).
                                If triangle39_3.Top - ctrl.Top + 53 <= 10 And triangle39_3.Top - ctrl.Top + 53 >= -10 And triangle39_3.Left - ctrl.Left <= 10 And triangle39_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' Setting Top 53 px above the anchor uses the same offset
                                        ' as the bottom-neighbour checks. Pieces stacked this way
                                        ' therefore line up exactly for those equality tests.
                                        triangle39_3.Top = ctrl.Top - 53
                                        triangle39_3.Left = ctrl.Left
                                        triangle39_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle39_3.Top = triangle39_2.Top
                                        triangle39_3.Left = triangle39_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' From its new spot, a placed even piece exactly 30 px to the left at the same Top
            ' needs a right-edge colour of 2 or 4. Its number goes to chiffre3d to meet chiffre1g
            ' (3).
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle" + CStr(c) + "_" + CStr(d))
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle39_3.Left - 30 = ctrl2.Left And triangle39_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle39_3.Top = triangle39_2.Top
                                            triangle39_3.Left = triangle39_2.Left
                                            triangle39_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Here a placed even piece exactly 30 px to the right at the same Top needs a
            ' left-edge colour of 1 or 4. A mismatch sends the piece back and re-enables it.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" + CStr(f) + "_" + CStr(g))
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle39_3.Left + 30 = ctrl3.Left And triangle39_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle39_3.Top = triangle39_2.Top
                                            triangle39_3.Left = triangle39_2.Left
                                            triangle39_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This overlap guard checks the position the third attempt may have snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle" + CStr(h) + "_" + CStr(i))
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_3.Top = ctrl4.Top And triangle39_3.Left = ctrl4.Left And ctrl4.Name <> "triangle39_3" Then
                                    triangle39_3.Enabled = True
                                    triangle39_3.Top = triangle39_2.Top
                                    triangle39_3.Left = triangle39_2.Left
                                    triangle39_3.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form for the third attempt puts the anchor's chiffre2h against chiffre1b (9) in
            ' row 1 and chiffre3d against chiffre1g (3) in row 2, using the same sign and order
            ' rules.
            If trg3 = 1 Then
                Dim tr3 As New calculseul
                tr3.Show()
                If operation = 1 Then
                    tr3.chiffre1.Text = chiffre2h
                    tr3.chiffre2.Text = chiffre1b
                    tr3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        tr3.chiffre1.Text = chiffre2h
                        tr3.chiffre2.Text = chiffre1b
                    Else
                        tr3.chiffre1.Text = chiffre1b
                        tr3.chiffre2.Text = chiffre2h
                    End If
                    tr3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd()) + 1
                    If mul = 1 Then
                        tr3.chiffre1.Text = chiffre2h
                        tr3.chiffre2.Text = chiffre1b
                    Else
                        tr3.chiffre1.Text = chiffre1b
                        tr3.chiffre2.Text = chiffre2h
                    End If
                    tr3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        tr3.chiffre1.Text = chiffre2h
                        tr3.chiffre2.Text = chiffre1b
                    Else
                        tr3.chiffre1.Text = chiffre1b
                        tr3.chiffre2.Text = chiffre2h
                    End If
                    tr3.signe1.Text = ":"
                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        tr3.chiffre3.Text = chiffre3d
                        tr3.chiffre4.Text = chiffre1g
                        tr3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            tr3.chiffre3.Text = chiffre3d
                            tr3.chiffre4.Text = chiffre1g
                        Else
                            tr3.chiffre3.Text = chiffre1g
                            tr3.chiffre4.Text = chiffre3d
                        End If
                        tr3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd()) + 1
                        If mul = 1 Then
                            tr3.chiffre3.Text = chiffre3d
                            tr3.chiffre4.Text = chiffre1g
                        Else
                            tr3.chiffre3.Text = chiffre1g
                            tr3.chiffre4.Text = chiffre3d
                        End If
                        tr3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            tr3.chiffre3.Text = chiffre3d
                            tr3.chiffre4.Text = chiffre1g
                        Else
                            tr3.chiffre3.Text = chiffre1g
                            tr3.chiffre4.Text = chiffre3d
                        End If
                        tr3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        tr3.chiffre5.Text = chiffre4h
                        tr3.chiffre6.Text = chiffre1b
                        tr3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            tr3.chiffre5.Text = chiffre4h
                            tr3.chiffre6.Text = chiffre1b
                        Else
                            tr3.chiffre5.Text = chiffre1b
                            tr3.chiffre6.Text = chiffre4h
                        End If
                        tr3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd()) + 1
                        If mul = 1 Then
                            tr3.chiffre5.Text = chiffre4h
                            tr3.chiffre6.Text = chiffre1b
                        Else
                            tr3.chiffre5.Text = chiffre1b
                            tr3.chiffre6.Text = chiffre4h
                        End If
                        tr3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            tr3.chiffre5.Text = chiffre4h
                            tr3.chiffre6.Text = chiffre1b
                        Else
                            tr3.chiffre5.Text = chiffre1b
                            tr3.chiffre6.Text = chiffre4h
                        End If
                        tr3.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    tr3.chiffre3.Text = "/"
                    tr3.chiffre4.Text = "/"
                    tr3.resultat2.Text = "/"
                    tr3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    tr3.chiffre5.Text = "/"
                    tr3.chiffre6.Text = "/"
                    tr3.resultat3.Text = "/"
                    tr3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    tr3.total.Text = "/"
                    tr3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    tr3.m1.Text = nombrechiffre & " x"
                    tr3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        tr3.m3.Text = nombrechiffre & " x"
                        tr3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        tr3.m5.Text = nombrechiffre & " x"
                        tr3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' A placement is counted once, whichever attempt produced it, and compteurtriangle is
        ' shown in compteur. Paths that leave early on a mismatch or overlap never reach this
        ' line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When none of the three attempts found an anchor, the piece returns to triangle39_2's
        ' position and its Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle39_3.Top = triangle39_2.Top
            triangle39_3.Left = triangle39_2.Left
        End If
    End Sub
End Class
