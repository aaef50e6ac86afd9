' Handles the release of the puzzle piece triangle2_6 on Panel1. A right release swaps it for
' triangle2_1; a left release tries to snap it next to a piece that is already placed and builds
' an arithmetic exercise from the numbers on the sides that touch. The piece's own side numbers
' are fixed at 8, 5 and 2. It is tried in three positions in turn: 30 px right of a placed piece,
' 30 px left of one, then 53 px below one. Once it snaps, its two other edges are checked for
' neighbours at exact offsets. Each side check passes a "coul…" key to couleur_triangle and
' chiffrage through the shared fields couleur1 and chiffre, then reads couleur and
' chiffred/chiffreg/chiffreb. A side mismatch, or landing on a placed even-numbered triangle,
' sends the piece back to triangle2_1's position and stops; a successful snap opens a calculseul
' form and raises the placed-piece counter.
Option Explicit On
Imports System.Media
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO.FileSystem
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs every check in a fixed order: snap attempts 1, 2 and 3, each followed by its neighbour
    ''' checks and an overlap check. Any rejection leaves through Exit Sub, so a calculseul form is
    ''' only shown after every check for that attempt has passed.
    ''' </summary>
    Private Sub triangle2_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_6.MouseUpEvent

        ' A right release hides this piece and shows triangle2_1 in front of the other controls,
        ' then returns at once. No flag is reset, nothing is placed and the counter is left
        ' unchanged.
        If e.button = 2 Then
            triangle2_6.Visible = False
            triangle2_1.Visible = True
            triangle2_1.BringToFront()
            Exit Sub
        End If

        ' A left release clears the shared _mouseDown flag and then goes on to placement; a
        ' release with any other button value also reaches placement, just without touching
        ' _mouseDown.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not declared in this handler, so they keep their values between releases
        ' and must be cleared here. trg1..trg3 record which snap attempt succeeded, and trdN/trhN
        ' record the two extra neighbours found after attempt N; the form-building code reads
        ' them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed side numbers of this piece. chiffre1g is paired with a piece sitting 30 px to its
        ' left, chiffre1d with one 30 px to its right, and chiffre1h with one 53 px above it.
        chiffre1g = 8
        chiffre1d = 5
        chiffre1h = 2


        ' Attempt 1 places the piece to the right of a placed piece. Only names with an odd suffix
        ' (triangleN_1, _3, _5) are candidates. Each name is looked up by scanning every control
        ' in Panel1, so a name with no matching control is simply skipped.
        For a = 1 To 61

            For b = 1 To 5 Step 2

                Triangle = "triangle" & a & "_" & b

                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = Triangle Then
                        ' A candidate must be disabled, which is how a placed piece is marked. The
                        ' dropped piece's Top must also be above socle1.Top minus the height of
                        ' triangle1_1; a drop at or below that line never snaps in this attempt.
                        If ctrl.Enabled = False And triangle2_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 skips the eight letters of "triangle", and a
                            ' length of 12 just takes the rest of the name. So triangle3_5 gives
                            ' the key "coul3_5d", the d side of that placed piece. couleur1 is set
                            ' before couleur_triangle runs, and couleur is tested afterwards.
                            couleur1 = "coul" & Mid(Triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop must land within 10 px both ways of the slot at (ctrl.Top,
                            ' ctrl.Left + 30). Example: ctrl at Left 100 and Top 200, piece
                            ' dropped at Left 137 and Top 195; the differences are 7 and -5, so it
                            ' qualifies and snaps to Left 130, Top 200.
                            If triangle2_6.Top - ctrl.Top <= 10 And triangle2_6.Top - ctrl.Top >= -10 And triangle2_6.Left - (ctrl.Left + 30) <= 10 And triangle2_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' For a d side only couleur 3 or 4 is accepted. The value 4 is
                                ' accepted by every side check in this handler, alongside 1 for g,
                                ' 2 for b and 3 for d.
                                If couleur = 3 Or couleur = 4 Then
                                    ' The same key goes to chiffrage through chiffre, and the
                                    ' number it yields in chiffred is kept as chiffre2d for the
                                    ' first row of the exercise.
                                    chiffre = "coul" & Mid(Triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps to the exact slot. The neighbour and overlap
                                    ' checks that follow compare positions with strict equality,
                                    ' so without this snap they would almost never match.
                                    triangle2_6.Top = ctrl.Top
                                    triangle2_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' test used above to find placed pieces. From now on it counts
                                    ' as an anchor for later drops.
                                    triangle2_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The colours do not match, so the piece goes back to
                                    ' triangle2_1's position and the handler stops: no form and no
                                    ' count. The loop keeps running after a snap, so another
                                    ' placed piece near the new slot can still land here.
                                    triangle2_6.Top = triangle2_1.Top
                                    triangle2_6.Left = triangle2_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next b
        Next a

        ' Once snapped to the right of an anchor, look for a placed piece exactly 30 px further
        ' right whose g side touches this piece's d side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is enough because the piece was snapped. Example:
                                ' piece at Left 130 and Top 200 matches a placed piece at Left 160
                                ' and Top 200.
                                If triangle2_6.Left + 30 = ctrl2.Left And triangle2_6.Top = ctrl2.Top Then
                                    ' A g side is accepted with couleur 1 or 4. The neighbour's
                                    ' number becomes chiffre3g, and trd1 enables the second row of
                                    ' the form.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This undoes the snap: the piece goes back to
                                        ' triangle2_1's spot and is enabled again, because it was
                                        ' disabled when it snapped.
                                        triangle2_6.Top = triangle2_1.Top
                                        triangle2_6.Left = triangle2_1.Left
                                        triangle2_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next ctrl2
                Next d
            Next c
        End If

        ' Then look for a placed piece exactly 53 px above with the same Left, whose b side
        ' touches this piece's h side. Example: piece at Top 253 matches a placed piece at Top
        ' 200.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle2_6.Top - 53 = ctrl3.Top And triangle2_6.Left = ctrl3.Left Then
                                    ' A b side is accepted with couleur 2 or 4. The value goes
                                    ' into chiffre4b, which attempt 2 also writes, and trh1
                                    ' enables the third row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' A mismatch above also undoes the snap and re-enables the
                                        ' piece before leaving.
                                        triangle2_6.Top = triangle2_1.Top
                                        triangle2_6.Left = triangle2_1.Left
                                        triangle2_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        ' Overlap check against placed even-suffixed triangles (_2, _4, _6) at exactly this
        ' position. It runs whether or not attempt 1 snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is required because triangle2_6 itself matches the
                            ' pattern (h = 2, i = 6) and is disabled after a snap. Without it, the
                            ' piece would always collide with itself and be sent back.
                            If triangle2_6.Top = ctrl4.Top And triangle2_6.Left = ctrl4.Left And ctrl4.Name <> "triangle2_6" Then
                                triangle2_6.Enabled = True
                                triangle2_6.Top = triangle2_1.Top
                                triangle2_6.Left = triangle2_1.Left
                                triangle2_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' A fresh calculseul form is created and shown for each successful placement, and its
        ' labels are filled after Show. Row 1 pairs the anchor's d number with this piece's g
        ' number.
        If trg1 = 1 Then
            Dim calculseularduite As New calculseul
            calculseularduite.Show()
            ' operation picks the sign. For 2 (minus) and 4 (divide) the larger number goes first;
            ' for example chiffre2d 3 against chiffre1g 8 gives 8 - 3, and equal numbers put the
            ' piece's own number first. Any value outside 1..4 leaves row 1 without numbers or
            ' sign.
            If operation = 1 Then
                calculseularduite.chiffre1.Text = chiffre2d
                calculseularduite.chiffre2.Text = chiffre1g
                calculseularduite.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseularduite.chiffre1.Text = chiffre2d
                    calculseularduite.chiffre2.Text = chiffre1g
                Else
                    calculseularduite.chiffre1.Text = chiffre1g
                    calculseularduite.chiffre2.Text = chiffre2d
                End If
                calculseularduite.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Because Rnd returns a value from 0 up to but
                ' not including 1, Int(2 * Rnd() + 1) is always 1 or 2, which picks at random
                ' which factor of the product is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseularduite.chiffre1.Text = chiffre2d
                    calculseularduite.chiffre2.Text = chiffre1g
                Else
                    calculseularduite.chiffre1.Text = chiffre1g
                    calculseularduite.chiffre2.Text = chiffre2d
                End If
                calculseularduite.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseularduite.chiffre1.Text = chiffre2d
                    calculseularduite.chiffre2.Text = chiffre1g
                Else
                    calculseularduite.chiffre1.Text = chiffre1g
                    calculseularduite.chiffre2.Text = chiffre2d
                End If
                calculseularduite.signe1.Text = ":"
            End If
            ' Row 2 exists only if a right-hand neighbour was found. It pairs that neighbour's g
            ' number, chiffre3g, with this piece's d number, using the same ordering rules per
            ' operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseularduite.chiffre3.Text = chiffre3g
                    calculseularduite.chiffre4.Text = chiffre1d
                    calculseularduite.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseularduite.chiffre3.Text = chiffre3g
                        calculseularduite.chiffre4.Text = chiffre1d
                    Else
                        calculseularduite.chiffre3.Text = chiffre1d
                        calculseularduite.chiffre4.Text = chiffre3g
                    End If
                    calculseularduite.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseularduite.chiffre3.Text = chiffre3g
                        calculseularduite.chiffre4.Text = chiffre1d
                    Else
                        calculseularduite.chiffre3.Text = chiffre1d
                        calculseularduite.chiffre4.Text = chiffre3g
                    End If
                    calculseularduite.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseularduite.chiffre3.Text = chiffre3g
                        calculseularduite.chiffre4.Text = chiffre1d
                    Else
                        calculseularduite.chiffre3.Text = chiffre1d
                        calculseularduite.chiffre4.Text = chiffre3g
                    End If
                    calculseularduite.signe2.Text = ":"
                End If
            End If
            ' Row 3 exists only if a neighbour above was found. It pairs its b number, chiffre4b,
            ' with this piece's h number.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseularduite.chiffre5.Text = chiffre4b
                    calculseularduite.chiffre6.Text = chiffre1h
                    calculseularduite.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseularduite.chiffre5.Text = chiffre4b
                        calculseularduite.chiffre6.Text = chiffre1h
                    Else
                        calculseularduite.chiffre5.Text = chiffre1h
                        calculseularduite.chiffre6.Text = chiffre4b
                    End If
                    calculseularduite.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseularduite.chiffre5.Text = chiffre4b
                        calculseularduite.chiffre6.Text = chiffre1h
                    Else
                        calculseularduite.chiffre5.Text = chiffre1h
                        calculseularduite.chiffre6.Text = chiffre4b
                    End If
                    calculseularduite.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseularduite.chiffre5.Text = chiffre4b
                        calculseularduite.chiffre6.Text = chiffre1h
                    Else
                        calculseularduite.chiffre5.Text = chiffre1h
                        calculseularduite.chiffre6.Text = chiffre4b
                    End If
                    calculseularduite.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both operands and its answer box, and that box
            ' is disabled, so only the existing operations can be answered.
            If trd1 = 0 Then
                calculseularduite.chiffre3.Text = "/"
                calculseularduite.chiffre4.Text = "/"
                calculseularduite.resultat2.Text = "/"
                calculseularduite.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseularduite.chiffre5.Text = "/"
                calculseularduite.chiffre6.Text = "/"
                calculseularduite.resultat3.Text = "/"
                calculseularduite.resultat3.Enabled = False
            End If
            ' When only row 1 exists, the total box is also marked "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseularduite.total.Text = "/"
                calculseularduite.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand label m1..m6 gets nombrechiffre
            ' followed by " x"; for example a nombrechiffre of 3 gives "3 x". Labels for rows
            ' without a neighbour are left unchanged.
            If chiffremultiple = 1 Then
                calculseularduite.m1.Text = nombrechiffre & " " & "x"
                calculseularduite.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calculseularduite.m3.Text = nombrechiffre & " " & "x"
                    calculseularduite.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calculseularduite.m5.Text = nombrechiffre & " " & "x"
                    calculseularduite.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
        End If

        ' Attempt 2 runs only if attempt 1 did not snap. It places the piece to the left of a
        ' placed piece, so this piece's d side meets that piece's g side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    Triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = Triangle Then
                            If ctrl.Enabled = False And triangle2_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The key now ends in g, the side of the placed piece that faces
                                ' left.
                                couleur1 = "coul" & Mid(Triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target slot is (ctrl.Top, ctrl.Left - 30), with 10 px of
                                ' tolerance. Example: ctrl at Left 100 gives a target of 70, so a
                                ' drop at Left 78 (difference 8) snaps to 70.
                                If triangle2_6.Top - ctrl.Top <= 10 And triangle2_6.Top - ctrl.Top >= -10 And triangle2_6.Left - (ctrl.Left - 30) <= 10 And triangle2_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(Triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's g number goes into chiffre2g for row 1, and
                                        ' the piece snaps exactly and is marked placed, as in
                                        ' attempt 1.
                                        chiffre2g = chiffreg
                                        triangle2_6.Top = ctrl.Top
                                        triangle2_6.Left = ctrl.Left - 30
                                        triangle2_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not cleared at
                                        ' the start of the handler, so it keeps 1 after later
                                        ' releases.
                                        gauche = 1
                                    Else
                                        ' A colour mismatch with the anchor returns the piece and
                                        ' stops, with no form and no count.
                                        triangle2_6.Top = triangle2_1.Top
                                        triangle2_6.Left = triangle2_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next a
            ' After snapping, look for a placed piece exactly 30 px to the left whose d side
            ' (couleur 3 or 4) meets this piece's g side. Its number becomes chiffre3d, and trd2
            ' records that it was found.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle2_6.Left - 30 = ctrl2.Left And triangle2_6.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatch on the left neighbour undoes the snap,
                                            ' re-enabling the piece as it goes back to
                                            ' triangle2_1's spot.
                                            triangle2_6.Top = triangle2_1.Top
                                            triangle2_6.Left = triangle2_1.Left
                                            triangle2_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The neighbour-above check is the same as in attempt 1 and writes the same chiffre4b
            ' field, but records the result in trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle2_6.Top - 53 = ctrl3.Top And triangle2_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            ' A mismatch above undoes the snap and stops.
                                            triangle2_6.Top = triangle2_1.Top
                                            triangle2_6.Left = triangle2_1.Left
                                            triangle2_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' Same overlap check with even-suffixed placed triangles, repeated after attempt 2's
            ' snap. The self-name test again keeps the piece from colliding with itself.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_6.Top = ctrl4.Top And triangle2_6.Left = ctrl4.Left And ctrl4.Name <> "triangle2_6" Then
                                    triangle2_6.Enabled = True
                                    triangle2_6.Top = triangle2_1.Top
                                    triangle2_6.Left = triangle2_1.Left
                                    triangle2_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Form for attempt 2. Row 1 pairs the anchor's g number with this piece's d number,
            ' row 2 pairs the left neighbour's d number with this piece's g number, and row 3
            ' pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calculseularduite2 As New calculseul
                calculseularduite2.Show()
                ' Same sign rules: larger number first for minus and divide, random order for
                ' multiply, and nothing filled for an unknown operation.
                If operation = 1 Then
                    calculseularduite2.chiffre1.Text = chiffre2g
                    calculseularduite2.chiffre2.Text = chiffre1d
                    calculseularduite2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseularduite2.chiffre1.Text = chiffre2g
                        calculseularduite2.chiffre2.Text = chiffre1d
                    Else
                        calculseularduite2.chiffre1.Text = chiffre1d
                        calculseularduite2.chiffre2.Text = chiffre2g
                    End If
                    calculseularduite2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseularduite2.chiffre1.Text = chiffre2g
                        calculseularduite2.chiffre2.Text = chiffre1d
                    Else
                        calculseularduite2.chiffre1.Text = chiffre1d
                        calculseularduite2.chiffre2.Text = chiffre2g
                    End If
                    calculseularduite2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseularduite2.chiffre1.Text = chiffre2g
                        calculseularduite2.chiffre2.Text = chiffre1d
                    Else
                        calculseularduite2.chiffre1.Text = chiffre1d
                        calculseularduite2.chiffre2.Text = chiffre2g
                    End If
                    calculseularduite2.signe1.Text = ":"
                End If
                ' Row 2 is filled only when the left neighbour was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseularduite2.chiffre3.Text = chiffre3d
                        calculseularduite2.chiffre4.Text = chiffre1g
                        calculseularduite2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseularduite2.chiffre3.Text = chiffre3d
                            calculseularduite2.chiffre4.Text = chiffre1g
                        Else
                            calculseularduite2.chiffre3.Text = chiffre1g
                            calculseularduite2.chiffre4.Text = chiffre3d
                        End If
                        calculseularduite2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseularduite2.chiffre3.Text = chiffre3d
                            calculseularduite2.chiffre4.Text = chiffre1g
                        Else
                            calculseularduite2.chiffre3.Text = chiffre1g
                            calculseularduite2.chiffre4.Text = chiffre3d
                        End If
                        calculseularduite2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseularduite2.chiffre3.Text = chiffre3d
                            calculseularduite2.chiffre4.Text = chiffre1g
                        Else
                            calculseularduite2.chiffre3.Text = chiffre1g
                            calculseularduite2.chiffre4.Text = chiffre3d
                        End If
                        calculseularduite2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when a neighbour above was found.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseularduite2.chiffre5.Text = chiffre4b
                        calculseularduite2.chiffre6.Text = chiffre1h
                        calculseularduite2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseularduite2.chiffre5.Text = chiffre4b
                            calculseularduite2.chiffre6.Text = chiffre1h
                        Else
                            calculseularduite2.chiffre5.Text = chiffre1h
                            calculseularduite2.chiffre6.Text = chiffre4b
                        End If
                        calculseularduite2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseularduite2.chiffre5.Text = chiffre4b
                            calculseularduite2.chiffre6.Text = chiffre1h
                        Else
                            calculseularduite2.chiffre5.Text = chiffre1h
                            calculseularduite2.chiffre6.Text = chiffre4b
                        End If
                        calculseularduite2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseularduite2.chiffre5.Text = chiffre4b
                            calculseularduite2.chiffre6.Text = chiffre1h
                        Else
                            calculseularduite2.chiffre5.Text = chiffre1h
                            calculseularduite2.chiffre6.Text = chiffre4b
                        End If
                        calculseularduite2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked with "/" and their answer boxes disabled; the total box
                ' is disabled when both rows are missing.
                If trd2 = 0 Then
                    calculseularduite2.chiffre3.Text = "/"
                    calculseularduite2.chiffre4.Text = "/"
                    calculseularduite2.resultat2.Text = "/"
                    calculseularduite2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseularduite2.chiffre5.Text = "/"
                    calculseularduite2.chiffre6.Text = "/"
                    calculseularduite2.resultat3.Text = "/"
                    calculseularduite2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseularduite2.total.Text = "/"
                    calculseularduite2.total.Enabled = False
                End If
                ' Operand prefixes are added as in attempt 1, only for the rows that exist.
                If chiffremultiple = 1 Then
                    calculseularduite2.m1.Text = nombrechiffre & " " & "x"
                    calculseularduite2.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calculseularduite2.m3.Text = nombrechiffre & " " & "x"
                        calculseularduite2.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calculseularduite2.m5.Text = nombrechiffre & " " & "x"
                        calculseularduite2.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        ' Attempt 3 runs only if neither earlier attempt snapped. It places the piece directly
        ' below a placed piece, so this piece's h side meets that piece's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    Triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = Triangle Then
                            If ctrl.Enabled = False And triangle2_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The key ends in b, the side of the placed piece that faces
                                ' downward.
                                couleur1 = "coul" & Mid(Triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Subtracting 53 measures the distance from the slot below the
                                ' anchor. Example: anchor at Top 200 and Left 100; a drop at Top
                                ' 260 and Left 95 gives 7 and -5, both within 10, so the piece
                                ' snaps to Top 253, Left 100.
                                If triangle2_6.Top - ctrl.Top - 53 <= 10 And triangle2_6.Top - ctrl.Top - 53 >= -10 And triangle2_6.Left - ctrl.Left <= 10 And triangle2_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(Triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' The anchor's b number goes into chiffre2b; the piece is
                                        ' snapped and marked placed as in the other attempts.
                                        chiffre2b = chiffreb
                                        triangle2_6.Top = ctrl.Top + 53
                                        triangle2_6.Left = ctrl.Left
                                        triangle2_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A colour mismatch with the anchor above returns the
                                        ' piece and stops.
                                        triangle2_6.Top = triangle2_1.Top
                                        triangle2_6.Left = triangle2_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next a

            ' Left neighbour check, the same as in attempt 2: its d side (couleur 3 or 4) supplies
            ' chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle2_6.Left - 30 = ctrl2.Left And triangle2_6.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' A mismatch undoes the snap and re-enables the piece.
                                            triangle2_6.Top = triangle2_1.Top
                                            triangle2_6.Left = triangle2_1.Left
                                            triangle2_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' Here the second check looks to the right instead of above, because the slot above is
            ' the anchor. A g side (couleur 1 or 4) exactly 30 px right supplies chiffre4g and
            ' sets trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle2_6.Left + 30 = ctrl3.Left And triangle2_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' A mismatch on the right neighbour undoes the snap
                                            ' and stops.
                                            triangle2_6.Top = triangle2_1.Top
                                            triangle2_6.Left = triangle2_1.Left
                                            triangle2_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' Overlap check with placed even-suffixed triangles after attempt 3's snap, excluding
            ' the piece itself by name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_6.Top = ctrl4.Top And triangle2_6.Left = ctrl4.Left And ctrl4.Name <> "triangle2_6" Then
                                    triangle2_6.Enabled = True
                                    triangle2_6.Top = triangle2_1.Top
                                    triangle2_6.Left = triangle2_1.Left
                                    triangle2_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Form for attempt 3. Row 1 pairs the anchor's b number with chiffre1h, row 2 pairs
            ' the left neighbour with chiffre1g, and row 3 pairs the right neighbour's chiffre4g
            ' with chiffre1d.
            If trg3 = 1 Then
                Dim calculseularduite3 As New calculseul
                calculseularduite3.Show()
                ' The same ordering rules per operation apply to all three rows of this form.
                If operation = 1 Then
                    calculseularduite3.chiffre1.Text = chiffre2b
                    calculseularduite3.chiffre2.Text = chiffre1h
                    calculseularduite3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseularduite3.chiffre1.Text = chiffre2b
                        calculseularduite3.chiffre2.Text = chiffre1h
                    Else
                        calculseularduite3.chiffre1.Text = chiffre1h
                        calculseularduite3.chiffre2.Text = chiffre2b
                    End If
                    calculseularduite3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseularduite3.chiffre1.Text = chiffre2b
                        calculseularduite3.chiffre2.Text = chiffre1h
                    Else
                        calculseularduite3.chiffre1.Text = chiffre1h
                        calculseularduite3.chiffre2.Text = chiffre2b
                    End If
                    calculseularduite3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseularduite3.chiffre1.Text = chiffre2b
                        calculseularduite3.chiffre2.Text = chiffre1h
                    Else
                        calculseularduite3.chiffre1.Text = chiffre1h
                        calculseularduite3.chiffre2.Text = chiffre2b
                    End If
                    calculseularduite3.signe1.Text = ":"
                End If
                ' Row 2 is filled only when the left neighbour was found.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseularduite3.chiffre3.Text = chiffre3d
                        calculseularduite3.chiffre4.Text = chiffre1g
                        calculseularduite3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseularduite3.chiffre3.Text = chiffre3d
                            calculseularduite3.chiffre4.Text = chiffre1g
                        Else
                            calculseularduite3.chiffre3.Text = chiffre1g
                            calculseularduite3.chiffre4.Text = chiffre3d
                        End If
                        calculseularduite3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseularduite3.chiffre3.Text = chiffre3d
                            calculseularduite3.chiffre4.Text = chiffre1g
                        Else
                            calculseularduite3.chiffre3.Text = chiffre1g
                            calculseularduite3.chiffre4.Text = chiffre3d
                        End If
                        calculseularduite3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseularduite3.chiffre3.Text = chiffre3d
                            calculseularduite3.chiffre4.Text = chiffre1g
                        Else
                            calculseularduite3.chiffre3.Text = chiffre1g
                            calculseularduite3.chiffre4.Text = chiffre3d
                        End If
                        calculseularduite3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses chiffre4g and chiffre1d, unlike the other attempts, because its extra
                ' neighbour is on the right.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseularduite3.chiffre5.Text = chiffre4g
                        calculseularduite3.chiffre6.Text = chiffre1d
                        calculseularduite3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseularduite3.chiffre5.Text = chiffre4g
                            calculseularduite3.chiffre6.Text = chiffre1d
                        Else
                            calculseularduite3.chiffre5.Text = chiffre1d
                            calculseularduite3.chiffre6.Text = chiffre4g
                        End If
                        calculseularduite3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseularduite3.chiffre5.Text = chiffre4g
                            calculseularduite3.chiffre6.Text = chiffre1d
                        Else
                            calculseularduite3.chiffre5.Text = chiffre1d
                            calculseularduite3.chiffre6.Text = chiffre4g
                        End If
                        calculseularduite3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseularduite3.chiffre5.Text = chiffre4g
                            calculseularduite3.chiffre6.Text = chiffre1d
                        Else
                            calculseularduite3.chiffre5.Text = chiffre1d
                            calculseularduite3.chiffre6.Text = chiffre4g
                        End If
                        calculseularduite3.signe3.Text = ":"
                    End If
                End If
                ' Missing rows and, if both are missing, the total are blanked with "/" and
                ' disabled.
                If trd3 = 0 Then
                    calculseularduite3.chiffre3.Text = "/"
                    calculseularduite3.chiffre4.Text = "/"
                    calculseularduite3.resultat2.Text = "/"
                    calculseularduite3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseularduite3.chiffre5.Text = "/"
                    calculseularduite3.chiffre6.Text = "/"
                    calculseularduite3.resultat3.Text = "/"
                    calculseularduite3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseularduite3.total.Text = "/"
                    calculseularduite3.total.Enabled = False
                End If
                ' Operand prefixes are applied only to the rows that exist.
                If chiffremultiple = 1 Then
                    calculseularduite3.m1.Text = nombrechiffre & " " & "x"
                    calculseularduite3.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calculseularduite3.m3.Text = nombrechiffre & " " & "x"
                        calculseularduite3.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calculseularduite3.m5.Text = nombrechiffre & " " & "x"
                        calculseularduite3.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped, so the piece returns to triangle2_1's position and stays enabled,
        ' ready to be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle2_6.Top = triangle2_1.Top
            triangle2_6.Left = triangle2_1.Left
        End If

        ' Any successful snap adds one to the shared compteurtriangle and shows the new total in
        ' the compteur label; rejected drops have already left the handler before reaching this
        ' line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
