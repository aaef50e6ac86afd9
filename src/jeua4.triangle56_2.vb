' Handles the release of the draggable triangle56_2 piece. A right-button release swaps it for
' triangle56_3. Any other release tries to lock it against a piece already placed in Panel1. Three
' placements are tried in turn: to the right of a placed piece, to its left, then below it. Each
' later attempt runs only if the earlier ones found nothing, and each then checks two more
' neighbours, rejects an overlap and opens a calculseul form filled with number pairs. The handler
' passes data to couleur_triangle and chiffrage through shared members: it sets couleur1 or
' chiffre before each call and reads couleur or chiffred, chiffreg or chiffreb afterwards. A
' rejected drop sends the piece back to triangle56_1's position, and an accepted one adds one to
' compteurtriangle.
Imports System.Security
Imports AxTransPicture
Imports System.Math
Imports System.Security.Cryptography
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every test below compares the piece's Top and Left at the moment of release with the Top and
    ''' Left of other controls in Panel1.
    ''' </summary>
    Private Sub triangle56_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_2.MouseUpEvent
        ' The Exit Sub skips every placement test and the counter, so a right click only changes
        ' which of the two pieces is visible.
        If e.button = 2 Then
            triangle56_2.Visible = False
            triangle56_3.Visible = True
            ' BringToFront puts triangle56_3 at the top of its parent's z-order, so it draws over
            ' any control it overlaps.
            triangle56_3.BringToFront()
            Exit Sub
        End If
        ' A left-button release ends the drag; a right-button release instead hides this piece and
        ' shows triangle56_3 in front. The placement tests below run for this piece only in the
        ' first case.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags are not declared in this handler, so they are cleared on every release
        ' to stop results carrying over from the previous drop. The digit 1, 2 or 3 marks the
        ' branch: right of, left of or below a placed piece. The letters record which neighbour
        ' was found.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' Fixed values for this piece's own three sides. Each one is paired with the value
        ' chiffrage reads from the touching side of a neighbour. For example, chiffre1g = 2 goes
        ' with the left neighbour's d side, and chiffre1h = 3 goes with the b side of the piece
        ' above.
        chiffre1g = 2 : chiffre1d = 4 : chiffre1h = 3


        ' First attempt: place this piece just right of a placed piece. Only suffixes 1, 3 and 5
        ' are scanned, for indices 1 to 61. Each of the 183 built names costs a full pass over
        ' Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Names are built as "triangle", the index, an underscore and the suffix, for
                ' example triangle7_5. A name with no matching control simply matches nothing in
                ' the inner loop.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The second condition only
                        ' lets a piece attach if its Top is more than triangle1_1's height above
                        ' socle1's Top. A drop lower than that never attaches in this loop.
                        If ctrl.Enabled = False And triangle56_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives "12_3" and couleur1 becomes "coul12_3d".
                            ' couleur_triangle runs for every placed piece, but couleur is only
                            ' acted on after the proximity test passes.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The tolerance is 10 pixels each way around the spot 30 pixels right
                            ' of the placed piece. Example: ctrl at Top 195, Left 100 and a drop
                            ' at Top 200, Left 135. Both differences are 5, so the test passes and
                            ' the piece snaps to Top 195, Left 130.
                            If triangle56_2.Top - ctrl.Top <= 10 And triangle56_2.Top - ctrl.Top >= -10 And triangle56_2.Left - (ctrl.Left + 30) <= 10 And triangle56_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 on the neighbour's d side accepts this
                                ' piece. Any other value rejects the whole drop at once, even if
                                ' another placed piece would have matched.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage reads the name in chiffre and leaves its value in
                                    ' chiffred. The value is copied here before the next chiffrage
                                    ' call can overwrite it.
                                    chiffre2d = chiffred
                                    ' Snapping to the exact position lets the later neighbour and
                                    ' overlap tests use plain equality instead of a tolerance.
                                    triangle56_2.Top = ctrl.Top
                                    triangle56_2.Left = ctrl.Left + 30
                                    ' Disabling is the same mark the scans use to recognise placed
                                    ' pieces. The loop keeps running after this, so a second
                                    ' placed piece within tolerance would be tested against the
                                    ' already snapped position.
                                    triangle56_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected drop: the piece returns to triangle56_1's position,
                                    ' and the handler ends before any form opens or the counter
                                    ' changes.
                                    triangle56_2.Top = triangle56_1.Top
                                    triangle56_2.Left = triangle56_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' With the piece locked, look for a placed piece exactly 30 pixels to its right, on the
        ' same row. Its g side must be 3 or 4.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The suffix letter selects which side of the neighbour is read.
                                ' Here it is g, the side that faces this piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle56_2.Left + 30 = ctrl2.Left And triangle56_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with this piece's chiffre1d in row 2
                                        ' of the calculseul form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A wrong value on a touching neighbour undoes the lock.
                                        ' The position returns to triangle56_1, and Enabled is
                                        ' restored so the piece can be dragged again.
                                        triangle56_2.Top = triangle56_1.Top
                                        triangle56_2.Left = triangle56_1.Left
                                        triangle56_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Top neighbour test: a placed piece exactly 53 pixels higher at the same Left, read on
        ' its b side.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle56_2.Top - 53 = ctrl3.Top And triangle56_2.Left = ctrl3.Left Then
                                    ' Any couleur from 1 to 4 is accepted on this side, so the
                                    ' drop is rejected only for a value outside that range.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds row 3 of the form, paired with
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle56_2.Top = triangle56_1.Top
                                        triangle56_2.Left = triangle56_1.Left
                                        triangle56_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard, scanning suffixes 2, 4 and 6. It runs even when the right-of attempt
        ' found nothing, using whatever position the piece has then. It rejects the drop if
        ' another placed piece sits at exactly the same Top and Left.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test matters because triangle56_2 has suffix 2 and is
                            ' disabled once snapped. Without it, the piece would always match its
                            ' own position and reject itself.
                            If triangle56_2.Top = ctrl4.Top And triangle56_2.Left = ctrl4.Left And ctrl4.Name <> "triangle56_2" Then
                                triangle56_2.Enabled = True
                                triangle56_2.Top = triangle56_1.Top
                                triangle56_2.Left = triangle56_1.Left
                                triangle56_2.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' An accepted right-of placement opens a new calculseul form. Row 1 always holds the left
        ' neighbour's pair. Rows 2 and 3 are filled only when their flags are set.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' Any other value leaves row 1's numbers and sign as the new form has them.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number is written first. For example, chiffre2d = 1
                ' and chiffre1g = 2 gives "2 - 1". On a tie the Else branch puts chiffre1g first,
                ' which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. That picks which factor is written first. Randomize reseeds from the
                ' system timer before each draw.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so the first number
                ' shown is never the smaller one.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's chiffre3g with chiffre1d. It follows the same
            ' ordering rule for each operation as row 1.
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
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
            ' Row 3 pairs the top neighbour's chiffre4b with chiffre1h, again with the same
            ' ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If

                    calculseul1.signe3.Text = ":"
                End If

            End If

            ' A missing neighbour fills its row with "/" and disables its result box, so nothing
            ' can be typed there.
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
            ' The total is disabled only when row 1 is the sole calculation. With one extra row
            ' present, it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown number gets a label of nombrechiffre followed
            ' by " x". Rows 2 and 3 get their labels only if their neighbour was found.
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


        ' Second attempt, run only when the right-of attempt found nothing: place this piece just
        ' left of a placed piece, matched on that piece's g side.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle56_2.Top < socle1.Top - triangle1_1.Height Then
                                ' Same name building as before, but the g suffix is used because
                                ' the placed piece's left side is the one touching this piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel tolerance, now around the spot 30 pixels left of
                                ' the placed piece. Example: ctrl at Left 100 and a drop at Left
                                ' 65 gives 65 - 70 = -5, which is accepted, and the piece snaps to
                                ' Left 70.
                                If triangle56_2.Top - ctrl.Top <= 10 And triangle56_2.Top - ctrl.Top >= -10 And triangle56_2.Left - (ctrl.Left - 30) <= 10 And triangle56_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the right neighbour's value and is
                                        ' paired with chiffre1d in row 1 of this branch's form.
                                        chiffre2g = chiffreg
                                        triangle56_2.Top = ctrl.Top
                                        triangle56_2.Left = ctrl.Left - 30
                                        triangle56_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this branch and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle56_2.Top = triangle56_1.Top
                                        triangle56_2.Left = triangle56_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The first neighbour sits to the right, so this search looks exactly 30 pixels to the
            ' left. It reads that piece's d side and accepts couleur 2 or 4.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle56_2.Left - 30 = ctrl2.Left And triangle56_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle56_2.Top = triangle56_1.Top
                                            triangle56_2.Left = triangle56_1.Left
                                            triangle56_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Top neighbour check, identical to the right-of branch. It writes the same chiffre4b
            ' and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle56_2.Top - 53 = ctrl3.Top And triangle56_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle56_2.Top = triangle56_1.Top
                                            triangle56_2.Left = triangle56_1.Left
                                            triangle56_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap guard again, now against the position snapped by the left-of search. It has
            ' the same self-exclusion by name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle56_2.Top = ctrl4.Top And triangle56_2.Left = ctrl4.Left And ctrl4.Name <> "triangle56_2" Then
                                    triangle56_2.Enabled = True
                                    triangle56_2.Top = triangle56_1.Top
                                    triangle56_2.Left = triangle56_1.Left
                                    triangle56_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-of form pairs: row 1 is the right neighbour's chiffre2g with chiffre1d. Row 2
            ' is the left neighbour's chiffre3d with chiffre1g. Row 3 is chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger number first for subtraction. For example, chiffre2g = 5 and
                    ' chiffre1d = 4 gives "5 - 4".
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

                ' Row 2 is filled only when the left neighbour was found. Otherwise the block at
                ' the end blanks it.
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

                ' Blanking and labelling follow the same rules as the right-of form, keyed on trd2
                ' and trh2.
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


        ' Third attempt, only when neither side attachment succeeded: place this piece directly
        ' below a placed piece, matched on that piece's b side, where couleur 1 to 4 all accept.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle56_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The 53-pixel vertical offset is taken off before the ±10
                                ' tolerance is applied. Example: ctrl at Top 100, Left 40 and a
                                ' drop at Top 158, Left 44 gives 158 - 100 - 53 = 5 and 44 - 40 =
                                ' 4. Both pass, so the piece snaps to Top 153, Left 40.
                                If triangle56_2.Top - ctrl.Top - 53 <= 10 And triangle56_2.Top - ctrl.Top - 53 >= -10 And triangle56_2.Left - ctrl.Left <= 10 And triangle56_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b holds the upper piece's value and goes in row
                                        ' 1 against chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle56_2.Top = ctrl.Top + 53
                                        triangle56_2.Left = ctrl.Left
                                        triangle56_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle56_2.Top = triangle56_1.Top
                                        triangle56_2.Left = triangle56_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Below a placed piece, the side neighbours are checked next. First comes a piece
            ' exactly 30 pixels left, read on its d side and accepted for couleur 2 or 4.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle56_2.Left - 30 = ctrl2.Left And triangle56_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle56_2.Top = triangle56_1.Top
                                            triangle56_2.Left = triangle56_1.Left
                                            triangle56_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Then a piece exactly 30 pixels right, read on its g side and accepted for couleur 3
            ' or 4. This branch records that neighbour in trh3 and chiffre4g, so row 3 of its form
            ' shows this pair.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle56_2.Left + 30 = ctrl3.Left And triangle56_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle56_2.Top = triangle56_1.Top
                                            triangle56_2.Left = triangle56_1.Left
                                            triangle56_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap guard for the below position, with the same self-exclusion by name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle56_2.Top = ctrl4.Top And triangle56_2.Left = ctrl4.Left And ctrl4.Name <> "triangle56_2" Then
                                    triangle56_2.Enabled = True
                                    triangle56_2.Top = triangle56_1.Top
                                    triangle56_2.Left = triangle56_1.Left
                                    triangle56_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Below form pairs: row 1 is the upper piece's chiffre2b with chiffre1h. Row 2 is the
            ' left neighbour's chiffre3d with chiffre1g. Row 3 is the right neighbour's chiffre4g
            ' with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction again puts the larger number first. For example, chiffre2b = 2
                    ' and chiffre1h = 3 gives "3 - 2".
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
                ' Row 3 is filled from the right neighbour here, not from a piece above as in the
                ' two side branches.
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

                ' Rows with no neighbour are blanked and their result boxes disabled, as in the
                ' other two forms.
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
                ' Multiplier labels are added only for rows that were actually filled.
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
        ' Reached only by drops that no check rejected with Exit Sub. If no branch attached the
        ' piece, it goes back to triangle56_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle56_2.Top = triangle56_1.Top
            triangle56_2.Left = triangle56_1.Left
        Else
            ' Each accepted placement adds one to compteurtriangle, which is shown in compteur. A
            ' rejected drop exits earlier and leaves the count unchanged.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
