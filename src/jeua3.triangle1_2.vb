' Handles the release of a dragged triangle piece and decides whether it snaps against a piece
' already on the board. Three placement modes are tried in order: 30 pixels to the right of a
' placed piece, 30 pixels to its left, then 53 pixels below it. A later mode runs only when no
' earlier one found a target inside its snapping window. Each mode checks colour codes on the
' touching edges, copies the neighbours' numbers into shared fields and rejects overlaps. It then
' opens a new calculseul form with one operation per contact. Placed pieces are recognised only by
' being disabled, and a rejected drop sends the piece back to triangle1_1's Top and Left.
Imports System.Math
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Right button hides this piece and shows triangle1_3 in front in its place. Left button ends
    ''' the drag. The placement checks below do not run after a right release.
    ''' </summary>
    Private Sub triangle1_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_2.MouseUpEvent
        ' Only visibility and z-order change on this path. triangle1_3's Top and Left are not set
        ' here, and no flag or counter is reset.
        If e.button = 2 Then
            Me.triangle1_2.Visible = False
            Me.triangle1_3.Visible = True
            Me.triangle1_3.BringToFront()
            Exit Sub
        End If
        ' Button codes other than 1 or 2 leave _mouseDown as it is, but they still run every check
        ' below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine contact flags are shared fields, so they are cleared on each release. Without
        ' this, a contact from an earlier drop would add a row to the next form. It would also
        ' block the later modes, which run only while trg1 and trg2 are 0.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These three values are this piece's own numbers. Each contact found below pairs one of
        ' them with the neighbour's number. For example, the first-mode neighbour's chiffre2d is
        ' shown beside chiffre1g = 3.
        chiffre1g = 3  ''modif du 05022012
        chiffre1d = 6
        chiffre1h = 5
        ' First mode: the piece may sit 30 pixels to the right of a placed piece. The candidate
        ' names run from triangle1_1 to triangle61_5 with odd suffixes only, which gives 183
        ' names.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' For each candidate name, every control in Panel1 is visited, so a piece is found
                ' by its Name rather than by index. A name with no control is simply skipped.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled means placed throughout this handler. The height test refuses
                        ' snapping while the piece is within one piece height of socle1. With
                        ' socle1.Top 500 and triangle1_1.Height 53, only a Top below 447
                        ' qualifies.
                        If ctrl.Enabled = False And triangle1_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight letters of "triangle", so
                            ' triangle12_3 gives the key coul12_3d. The final letter chooses which
                            ' edge code of the neighbour is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called for every disabled candidate, before the
                            ' distance test. couleur is read afterwards as its outcome.
                            couleur_triangle()
                            ' The window is ±10 pixels around the spot 30 pixels right of the
                            ' candidate. Example: a candidate at Left 100, Top 200 and the piece
                            ' at Left 137, Top 195 give 137 - 130 = 7 and 195 - 200 = -5. Both are
                            ' in range, so the piece is pulled to Left 130, Top 200.
                            If triangle1_2.Top - ctrl.Top <= 10 And triangle1_2.Top - ctrl.Top >= -10 And triangle1_2.Left - (ctrl.Left + 30) <= 10 And triangle1_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 1 and 4 accept this contact. Any other code inside
                                ' the window is a mismatch and ends the handler, so the other two
                                ' modes are never tried.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage takes its input from chiffre, and chiffred is read
                                    ' right after it. The copy in chiffre2d is what the form shows
                                    ' later.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle1_2.Top = ctrl.Top
                                    triangle1_2.Left = ctrl.Left + 30
                                    ' Setting Enabled to 0 (False) marks the piece as placed,
                                    ' which the overlap check relies on. The exact snapped
                                    ' coordinates are what the next two scans compare with
                                    ' equality.
                                    triangle1_2.Enabled() = 0
                                    trg1 = 1
                                Else
                                    ' A mismatching code sends the piece back to triangle1_1's
                                    ' position and stops. trg1 stays 0, so the counter is not
                                    ' increased.
                                    triangle1_2.Top = triangle1_1.Top
                                    triangle1_2.Left() = triangle1_1.Left()
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '' E/
        If trg1 = 1 Then
            ' This runs only after a snap, because the exact comparisons below need the snapped
            ' coordinates. It looks for a second placed piece directly to the right on the same
            ' row, using that piece's g-keyed code.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This is equality, not a window. After snapping to Left 130, a
                                ' neighbour counts only at Left 160 with the same Top.
                                If triangle1_2.Left + 30 = ctrl2.Left And triangle1_2.Top = ctrl2.Top Then
                                    ' Codes 2 and 4 accept. On success, the neighbour's number
                                    ' goes to chiffre3g and the form gets a second row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle1_2.Top = triangle1_1.Top
                                        triangle1_2.Left() = triangle1_1.Left()
                                        ' The snap above already disabled the piece, so a mismatch
                                        ' here must re-enable it as well as move it back.
                                        ' Otherwise its disabled state would keep marking it as
                                        ' placed.
                                        triangle1_2.Enabled() = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '' B/
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' A placed piece counts as being above only when its Top is
                                ' exactly 53 pixels higher and its Left is identical. Its bottom
                                ' edge is then paired with this piece's top value.
                                If triangle1_2.Top - 53 = ctrl3.Top And triangle1_2.Left() = ctrl3.Left() Then
                                    ' Codes 3 and 4 accept and fill chiffre4b. A mismatch undoes
                                    ' the placement the same way as the right-hand check,
                                    ' including re-enabling the piece.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle1_2.Top = triangle1_1.Top
                                        triangle1_2.Left() = triangle1_1.Left()
                                        triangle1_2.Enabled() = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '' C/
        For h = 1 To 61
            ' The overlap check runs whether or not a snap happened. Any placed piece with an even
            ' suffix (_2, _4 or _6) at exactly the same Top and Left rejects the drop, moves this
            ' piece back and re-enables it. Odd-suffix pieces are not tested here.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test matters because triangle1_2 itself has an even suffix
                            ' and is disabled after a snap. Without it, the piece would always
                            ' collide with itself.
                            If triangle1_2.Top = ctrl4.Top And triangle1_2.Left() = ctrl4.Left() And ctrl4.Name <> "triangle1_2" Then
                                triangle1_2.Enabled() = 1
                                triangle1_2.Top = triangle1_1.Top
                                triangle1_2.Left() = triangle1_1.Left()
                                triangle1_2.Enabled() = 1
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' A new calculseul form is created and shown on every successful first-mode drop. Its
            ' fields are filled after Show: row 1 always, and rows 2 and 3 only for the contacts
            ' found.
            Dim calculseul2 As calculseul = New calculseul
            calculseul2.Show()
            ' operation selects the sign for every row. For 1 the pair is shown in found order:
            ' the neighbour's number first, then this piece's chiffre1g.
            If operation = 1 Then
                calculseul2.chiffre1.Text = chiffre2d
                calculseul2.chiffre2.Text = chiffre1g
                calculseul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the difference cannot be negative.
                ' chiffre2d 2 against chiffre1g 3 is shown as 3 - 2.
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator. Rnd returns a value from 0 up to but not
                ' including 1, so Int(2 * Rnd() + 1) is 1 or 2. For example, 0.7 gives Int(2.4) =
                ' 2, and the operand order is swapped.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, so 2 and 6 appear as 6 : 2.
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = ":"
            End If
            ' The second row appears only when the right-hand neighbour was found. chiffre3g faces
            ' this piece's chiffre1d, with the same ordering rule for each operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul2.chiffre3.Text = chiffre3g
                    calculseul2.chiffre4.Text = chiffre1d
                    calculseul2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = ":"
                End If
            End If
            ' The third row is for the piece above: chiffre4b faces chiffre1h, built with the same
            ' rules as the first two rows.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul2.chiffre5.Text = chiffre4b
                    calculseul2.chiffre6.Text = chiffre1h
                    calculseul2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                    Else
                        calculseul2.chiffre5.Text = chiffre1h
                        calculseul2.chiffre6.Text = chiffre4b
                    End If
                    calculseul2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                    Else
                        calculseul2.chiffre5.Text = chiffre1h
                        calculseul2.chiffre6.Text = chiffre4b
                    End If
                    calculseul2.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                    Else
                        calculseul2.chiffre5.Text = chiffre1h
                        calculseul2.chiffre6.Text = chiffre4b
                    End If
                    calculseul2.signe3.Text = ":"
                End If
            End If
            ' A missing contact blanks its row with "/" and disables the matching result box, so
            ' no answer can be typed there.
            If trd1 = 0 Then
                calculseul2.chiffre3.Text = "/"
                calculseul2.chiffre4.Text = "/"
                calculseul2.resultat2.Text = "/"
                calculseul2.resultat2.Enabled = 0
            End If
            If trh1 = 0 Then
                calculseul2.chiffre5.Text = "/"
                calculseul2.chiffre6.Text = "/"
                calculseul2.resultat3.Text = "/"
                calculseul2.resultat3.Enabled = 0
            End If
            ' When neither extra row exists, the total box is blanked and disabled as well,
            ' leaving only row 1 to answer.
            If trd1 = 0 And trh1 = 0 Then
                calculseul2.total.Text = "/"
                calculseul2.total.Enabled = 0
            End If
            ' When chiffremultiple is 1, each shown operand gets a label of nombrechiffre followed
            ' by " x", so 3 gives "3 x". Rows 2 and 3 get labels only when they hold numbers.
            If chiffremultiple = 1 Then
                calculseul2.m1.Text = nombrechiffre & " x"
                calculseul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul2.m3.Text = nombrechiffre & " x"
                    calculseul2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul2.m5.Text = nombrechiffre & " x"
                    calculseul2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' The second mode is reached only when the first mode found no target inside its window.
        ' Here the piece may sit 30 pixels to the left of a placed piece, whose g-keyed code must
        ' be 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle1_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This mirrors the first window. A candidate at Left 100, Top 200
                                ' and the piece at Left 65, Top 204 give 65 - 70 = -5 and 4, so
                                ' the piece snaps to Left 70, Top 200.
                                If triangle1_2.Top - ctrl.Top <= 10 And triangle1_2.Top - ctrl.Top >= -10 And triangle1_2.Left - (ctrl.Left - 30) <= 10 And triangle1_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle1_2.Top = ctrl.Top
                                        triangle1_2.Left = ctrl.Left - 30
                                        triangle1_2.Enabled() = 0
                                        trg2 = 1
                                        ' gauche is set only in this mode and is neither read nor
                                        ' reset in this handler.
                                        gauche = 1
                                    Else
                                        triangle1_2.Top = triangle1_1.Top
                                        triangle1_2.Left() = triangle1_1.Left()
                                        ' Unlike the later mismatches, this one does not change
                                        ' Enabled.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After the snap, a further placed piece exactly 30 pixels to the left on the same Top
            ' is checked by its d-keyed code. Codes 1 or 4 fill chiffre3d; any other code undoes
            ' the placement and re-enables the piece.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle1_2.Left - 30 = ctrl2.Left And triangle1_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle1_2.Top = triangle1_1.Top
                                            triangle1_2.Left() = triangle1_1.Left()
                                            triangle1_2.Enabled() = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '' B/
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' The top contact is the same as in the first mode: a piece
                                    ' exactly 53 pixels higher at the same Left, paired with
                                    ' chiffre1h.
                                    If triangle1_2.Top - 53 = ctrl3.Top And triangle1_2.Left() = ctrl3.Left() Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle1_2.Top = triangle1_1.Top
                                            triangle1_2.Left() = triangle1_1.Left()
                                            triangle1_2.Enabled() = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '' C/
            For h = 1 To 61
                ' This is the same overlap rule as in the first mode. It is repeated because this
                ' mode can snap the piece to a different position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_2.Top = ctrl4.Top And triangle1_2.Left() = ctrl4.Left() And ctrl4.Name <> "triangle1_2" Then
                                    triangle1_2.Enabled() = 1
                                    triangle1_2.Top = triangle1_1.Top
                                    triangle1_2.Left() = triangle1_1.Left()
                                    triangle1_2.Enabled() = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then
                ' Row pairings in this mode are chiffre2g with chiffre1d, chiffre3d with
                ' chiffre1g, and chiffre4b with chiffre1h. The sign and ordering rules are the
                ' same as in the first mode.
                Dim calculseul2 As calculseul = New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
                ' Row 2 holds the second left-hand neighbour, which touches this piece's other
                ' side.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Row 3, for the piece above, is built exactly as in the first mode.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and their result boxes disabled, following the first
                ' mode.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = 0
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = 0
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = 0
                End If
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
        ' The third mode runs only when neither side window matched. The piece may sit directly
        ' below a placed piece, at the same Left, matched on that piece's b-keyed code 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle1_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The two vertical bounds use different offsets, so the accepted
                                ' gap between the Tops is 43 to 62 pixels. Example: a candidate at
                                ' Top 200, Left 100 and the piece at Top 258, Left 104 give 258 -
                                ' 200 - 52 = 6 and 258 - 200 - 53 = 5. The piece then snaps to Top
                                ' 253, Left 100.
                                If triangle1_2.Top - ctrl.Top - 52 <= 10 And triangle1_2.Top - ctrl.Top - 53 >= -10 And triangle1_2.Left - ctrl.Left <= 10 And triangle1_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle1_2.Top = ctrl.Top + 53
                                        triangle1_2.Left = ctrl.Left
                                        triangle1_2.Enabled() = 0
                                        trg3 = 1
                                    Else
                                        triangle1_2.Top = triangle1_1.Top
                                        triangle1_2.Left() = triangle1_1.Left()
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This checks for a left-hand neighbour on the snapped row. A d-keyed code of 1 or 4
            ' is stored as chiffre3d with trd3; any other code undoes the placement.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle1_2.Left - 30 = ctrl2.Left And triangle1_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle1_2.Top = triangle1_1.Top
                                            triangle1_2.Left() = triangle1_1.Left()
                                            triangle1_2.Enabled() = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This checks for a right-hand neighbour with a g-keyed code of 2 or 4. In this mode
            ' it fills trh3 and chiffre4g, so the form's third row holds a side contact. No check
            ' for a piece above is made here.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The match must be exact: after snapping to Left 100, only a
                                    ' piece at Left 130 on the same Top counts.
                                    If triangle1_2.Left + 30 = ctrl3.Left And triangle1_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle1_2.Top = triangle1_1.Top
                                            triangle1_2.Left() = triangle1_1.Left()
                                            triangle1_2.Enabled() = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated for the position just snapped below a piece.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_2.Top = ctrl4.Top And triangle1_2.Left() = ctrl4.Left() And ctrl4.Name <> "triangle1_2" Then
                                    triangle1_2.Enabled() = 1
                                    triangle1_2.Top = triangle1_1.Top
                                    triangle1_2.Left() = triangle1_1.Left()
                                    triangle1_2.Enabled() = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows here pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g
            ' with chiffre1d, using the same sign and ordering rules.
            If trg3 = 1 Then
                Dim calculseul3 As calculseul = New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                ' Row 2 is shown only when the left-hand neighbour matched.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Row 3 here uses this piece's chiffre1d against the right-hand neighbour's
                ' chiffre4g.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If
                ' Missing rows and the total are blanked and disabled in the same way as in the
                ' other two modes.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = 0
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = 0
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = 0
                End If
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
        '' retour si mauvais calcul
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No mode snapped, either because no placed piece was inside any window or because the
            ' height test failed. The piece returns to triangle1_1's position. Rejections after a
            ' snap have already exited, so they never reach this point.
            triangle1_2.Top = Me.triangle1_1.Top
            triangle1_2.Left() = triangle1_1.Left()
        End If
        ' compteurtriangle counts accepted drops and is shown in compteur. A flag set here means a
        ' snap passed every colour and overlap check.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
