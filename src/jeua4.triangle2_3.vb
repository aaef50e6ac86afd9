' Handles the release of the mouse on the picture control triangle2_3, which the user drags around
' Panel1 as a puzzle piece. A right click hides it and shows triangle2_4 in its place. A left
' release tries to attach it to an already placed even-numbered triangle, trying three sides in
' turn: that piece to its left, then to its right, then below. Each side's colour is checked
' through couleur_triangle and its number read through chiffrage, by way of the shared fields
' couleur1, couleur, chiffre and chiffred/chiffreg/chiffreh. Once the piece snaps into place,
' further neighbours are collected, overlap with odd-numbered pieces is rejected, and a calculseul
' window opens with one operation row per matched edge. A wrong colour or an overlap sends the
' piece back to the position of triangle2_2.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every release takes one of three outcomes: a swap on right click, a snap that opens a
    ''' calculseul window and counts the piece, or a return to triangle2_2's position. The
    ''' operation, chiffremultiple and nombrechiffre fields must already hold the game settings,
    ''' because they are read without being checked.
    ''' </summary>
    Private Sub triangle2_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_3.MouseUpEvent

        ' The right button swaps this piece for triangle2_4 and leaves at once, so no snapping,
        ' colour check or counting happens on that click.
        If e.button = 2 Then   ' si clic droit => effacer

            triangle2_3.Visible = False
            triangle2_4.Visible = True
            ' Bringing triangle2_4 to the front keeps it above the other pictures in the panel, so
            ' it is visible where triangle2_3 was.
            triangle2_4.BringToFront()
            Exit Sub

        End If

        ' Only a left release ends the drag state; any other button except the right falls through
        ' to the snapping logic with _mouseDown left as it was.
        If e.button = 1 Then _mouseDown = False

        ' The nine flags record, for each of the three attachment modes, whether the first contact
        ' (trg), the second side (trd) and the bottom side (trh) matched. They must start at zero
        ' on each release because the later branches and the calculation window read them.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' Recherche dans le panel

        chiffre1g = 5
        ' chiffre1g, chiffre1d and chiffre1b are the fixed numbers this piece puts on its g, d and
        ' b sides. Each is paired with the facing number of a neighbour to build one calculation
        ' row.
        chiffre1d = 8
        chiffre1b = 2

        ' The scan builds every name from triangle1_2 to triangle61_6 with an even suffix (2, 4,
        ' 6), which is 183 names, and searches all of Panel1's controls for each. triangle2_3 has
        ' an odd suffix, so it can never match itself here.
        For a = 1 To 61

            For b = 2 To 6 Step 2
                ' For a = 14 and b = 4 the name is "triangle14_4".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count, because a piece is disabled once it has been
                        ' placed. Only pieces whose Top is above socle1.Top minus one triangle
                        ' height are candidates for the first contact.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' "triangle" is 8 characters, so Mid from position 9 keeps the index
                            ' part. "triangle14_4" gives "14_4" and couleur1 becomes "coul14_4d",
                            ' naming that piece's d side. A length of 12 just takes whatever
                            ' characters remain.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called right after couleur1 is set, and its
                            ' answer is read from couleur, so couleur1 must be assigned before
                            ' every call.
                            couleur_triangle()
                            ' The test accepts the drop when triangle2_3 is within 10 pixels, both
                            ' vertically and horizontally, of the slot 30 pixels to the right of
                            ' the placed piece. Example: with the piece at Top 200 and Left 100,
                            ' the slot is Left 130; a drop at Top 195 and Left 136 gives
                            ' differences of 5 and 6, so it snaps.
                            If triangle2_3.Top - ctrl.Top <= 10 And triangle2_3.Top - ctrl.Top >= -10 And triangle2_3.Left - (ctrl.Left + 30) <= 10 And triangle2_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side only colour codes 1 and 4 are accepted; any other
                                ' colour is a mismatch that rejects the drop.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the side named in chiffre and leaves that
                                    ' number in chiffred. The number is copied to chiffre2d right
                                    ' away, because later calls overwrite the shared result
                                    ' fields.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps to the exact grid offset, so the later
                                    ' neighbour searches can use exact equality instead of a
                                    ' tolerance.
                                    triangle2_3.Top = ctrl.Top
                                    triangle2_3.Left = ctrl.Left + 30
                                    ' Disabling marks triangle2_3 as placed, the same way the
                                    ' scans recognise other placed pieces.
                                    triangle2_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch puts the piece back at triangle2_2's
                                    ' position and ends the handler, so no window opens and the
                                    ' counter is unchanged.
                                    triangle2_3.Top = triangle2_2.Top
                                    triangle2_3.Left = triangle2_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' The second side is searched only after a first contact. The piece must sit exactly 30
        ' pixels to the right of triangle2_3 at the same Top, which the snap above made possible.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The suffix "g" picks that neighbour's g side, the side facing
                                ' triangle2_3's d side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle2_3.Left + 30 = ctrl2.Left And triangle2_3.Top = ctrl2.Top Then
                                    ' On this side colours 3 and 4 match. The number goes to
                                    ' chiffre3g and is paired with chiffre1d in the second row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' triangle2_3 was already disabled by the snap, so
                                        ' rejecting it here must also re-enable it, or it would
                                        ' stay marked as placed at its old position.
                                        triangle2_3.Top = triangle2_2.Top
                                        triangle2_3.Left = triangle2_2.Left
                                        triangle2_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The bottom neighbour must sit exactly 53 pixels lower at the same Left. Its "h" side is
        ' checked against colours 2 and 4, and its number goes to chiffre4h, which is paired with
        ' chiffre1b.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle2_3.Top + 53 = ctrl3.Top And triangle2_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle2_3.Top = triangle2_2.Top
                                        triangle2_3.Left = triangle2_2.Left
                                        triangle2_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The overlap check runs whether or not a contact was found. It looks at odd-suffix pieces
        ' (1, 3, 5), which include triangle2_3 itself, hence the name test below.
        For h = 1 To 61

            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Another placed odd piece at exactly the same Top and Left means the
                            ' snap put two pieces in one slot, so the drop is undone and the
                            ' handler ends before any window or count.
                            If triangle2_3.Top = ctrl4.Top And triangle2_3.Left = ctrl4.Left And ctrl4.Name <> "triangle2_3" Then
                                triangle2_3.Enabled = True
                                triangle2_3.Top = triangle2_2.Top
                                triangle2_3.Left = triangle2_2.Left
                                triangle2_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' One calculseul window is built per successful first contact. It is shown first and its
        ' text fields are filled afterwards.
        If trg1 = 1 Then
            Dim fenetrecalcul As calculseul
            fenetrecalcul = New calculseul
            fenetrecalcul.Show()

            ' Each row shows two numbers and a sign chosen by operation: 1 gives "+", 2 gives "-",
            ' 3 gives "x" and 4 gives ":". Any other value leaves the row's fields untouched.
            If operation = 1 Then
                fenetrecalcul.chiffre1.Text = chiffre2d
                fenetrecalcul.chiffre2.Text = chiffre1g
                fenetrecalcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger number is put first. For example, chiffre2d = 3 and
                ' chiffre1g = 5 show "5 - 3".
                If chiffre2d > chiffre1g Then
                    fenetrecalcul.chiffre1.Text = (chiffre2d)
                    fenetrecalcul.chiffre2.Text = (chiffre1g)
                Else
                    fenetrecalcul.chiffre1.Text = (chiffre1g)
                    fenetrecalcul.chiffre2.Text = (chiffre2d)
                End If
                fenetrecalcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) always yields 1 or 2, because Rnd lies in [0, 1). For
                ' example, Rnd = 0.73 gives 2.46, hence 2, so the operands are swapped. This makes
                ' the order of the factors random.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fenetrecalcul.chiffre1.Text = (chiffre2d)
                    fenetrecalcul.chiffre2.Text = (chiffre1g)
                Else
                    fenetrecalcul.chiffre1.Text = (chiffre1g)
                    fenetrecalcul.chiffre2.Text = (chiffre2d)
                End If
                fenetrecalcul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction. For example, 8 and 2
                ' show "8 : 2".
                If chiffre2d > chiffre1g Then
                    fenetrecalcul.chiffre1.Text = (chiffre2d)
                    fenetrecalcul.chiffre2.Text = (chiffre1g)
                Else
                    fenetrecalcul.chiffre1.Text = (chiffre1g)
                    fenetrecalcul.chiffre2.Text = (chiffre2d)
                End If
                fenetrecalcul.signe1.Text = ":"
            End If

            ' The second row is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's g number with this piece's d number.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetrecalcul.chiffre3.Text = chiffre3g
                    fenetrecalcul.chiffre4.Text = chiffre1d
                    fenetrecalcul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetrecalcul.chiffre3.Text = (chiffre3g)
                        fenetrecalcul.chiffre4.Text = (chiffre1d)
                    Else
                        fenetrecalcul.chiffre3.Text = (chiffre1d)
                        fenetrecalcul.chiffre4.Text = (chiffre3g)
                    End If
                    fenetrecalcul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetrecalcul.chiffre3.Text = (chiffre3g)
                        fenetrecalcul.chiffre4.Text = (chiffre1d)
                    Else
                        fenetrecalcul.chiffre3.Text = (chiffre1d)
                        fenetrecalcul.chiffre4.Text = (chiffre3g)
                    End If
                    fenetrecalcul.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetrecalcul.chiffre3.Text = (chiffre3g)
                        fenetrecalcul.chiffre4.Text = (chiffre1d)
                    Else
                        fenetrecalcul.chiffre3.Text = (chiffre1d)
                        fenetrecalcul.chiffre4.Text = (chiffre3g)
                    End If
                    fenetrecalcul.signe2.Text = ":"
                End If
            End If

            ' The third row is filled only when the neighbour below matched. It pairs chiffre4h
            ' with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetrecalcul.chiffre5.Text = (chiffre4h)
                    fenetrecalcul.chiffre6.Text = (chiffre1b)
                    fenetrecalcul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        fenetrecalcul.chiffre5.Text = chiffre4h
                        fenetrecalcul.chiffre6.Text = chiffre1b
                    Else
                        fenetrecalcul.chiffre5.Text = chiffre1b
                        fenetrecalcul.chiffre6.Text = chiffre4h
                    End If
                    fenetrecalcul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetrecalcul.chiffre5.Text = chiffre4h
                        fenetrecalcul.chiffre6.Text = chiffre1b
                    Else
                        fenetrecalcul.chiffre5.Text = chiffre1b
                        fenetrecalcul.chiffre6.Text = chiffre4h
                    End If
                    fenetrecalcul.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        fenetrecalcul.chiffre5.Text = chiffre4h
                        fenetrecalcul.chiffre6.Text = chiffre1b
                    Else
                        fenetrecalcul.chiffre5.Text = chiffre1b
                        fenetrecalcul.chiffre6.Text = chiffre4h
                    End If
                    fenetrecalcul.signe3.Text = ":"
                End If
            End If

            ' A side without a neighbour shows "/" in both operands and in the result. Its result
            ' field is disabled so that nothing can be typed there.
            If trd1 = 0 Then
                fenetrecalcul.chiffre3.Text = ("/")
                fenetrecalcul.chiffre4.Text = ("/")
                fenetrecalcul.resultat2.Text = ("/")
                fenetrecalcul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                fenetrecalcul.chiffre5.Text = ("/")
                fenetrecalcul.chiffre6.Text = ("/")
                fenetrecalcul.resultat3.Text = ("/")
                fenetrecalcul.resultat3.Enabled = False
            End If

            ' When only the first row exists, the total is also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                fenetrecalcul.total.Text = ("/")
                fenetrecalcul.total.Enabled = False
            End If

            ' With chiffremultiple = 1, each operand of a used row gets a prefix label made of
            ' nombrechiffre followed by " x". Rows marked "/" get no prefix.
            If chiffremultiple = 1 Then
                fenetrecalcul.m1.Text = (nombrechiffre) & " x"
                fenetrecalcul.m2.Text = (nombrechiffre) & " x"

                If trd1 = 1 Then
                    fenetrecalcul.m3.Text = (nombrechiffre) & " x"
                    fenetrecalcul.m4.Text = (nombrechiffre) & " x"
                End If

                If trh1 = 1 Then
                    fenetrecalcul.m5.Text = (nombrechiffre) & " x"
                    fenetrecalcul.m6.Text = (nombrechiffre) & " x"
                End If

            End If

        End If

        ' The second mode runs only if no piece was found on the left. It looks for a placed even
        ' piece to the right of triangle2_3.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same filters apply as in the first scan: only disabled pieces
                            ' above socle1.Top minus one triangle height.
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' Now the placed piece's g side faces this piece, so the side
                                ' suffix is "g" and colours 3 and 4 are accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This accepts a drop within 10 pixels of the slot 30 pixels to
                                ' the left of the placed piece. Example: a piece at Left 160 gives
                                ' a slot at Left 130; a drop at Left 124 differs by -6 and snaps.
                                If triangle2_3.Top - ctrl.Top <= 10 And triangle2_3.Top - ctrl.Top >= -10 And triangle2_3.Left - (ctrl.Left - 30) <= 10 And triangle2_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle2_3.Top = ctrl.Top
                                        triangle2_3.Left = ctrl.Left - 30
                                        triangle2_3.Enabled = False
                                        ' gauche is set to 1 only on this path; this handler never
                                        ' reads it.
                                        trg2 = 1 : gauche = 1
                                    Else
                                        triangle2_3.Top = triangle2_2.Top
                                        triangle2_3.Left = triangle2_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            If trg2 = 1 Then   ' triangle droit

                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' A piece exactly 30 pixels to the left at the same Top is the
                                    ' second neighbour. Its d side must be colour 1 or 4, and its
                                    ' number goes to chiffre3d to pair with chiffre1g.
                                    If triangle2_3.Left - 30 = ctrl2.Left And triangle2_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The rejection re-enables triangle2_3 because the
                                            ' snap above had disabled it.
                                            triangle2_3.Top = triangle2_2.Top
                                            triangle2_3.Left = triangle2_2.Left
                                            triangle2_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The bottom side works as in the first mode: exactly 53 pixels lower at the same
            ' Left, h side colour 2 or 4, number into chiffre4h.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle2_3.Top + 53 = ctrl3.Top And triangle2_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle2_3.Top = triangle2_2.Top
                                            triangle2_3.Left = triangle2_2.Left
                                            triangle2_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check repeats here because this mode snaps to a different position than
            ' the first.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_3.Top = ctrl4.Top And triangle2_3.Left = ctrl4.Left And ctrl4.Name <> "triangle2_3" Then
                                    triangle2_3.Enabled = True
                                    triangle2_3.Top = triangle2_2.Top
                                    triangle2_3.Left = triangle2_2.Left
                                    triangle2_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The window is filled as in the first mode. Row 1 pairs chiffre2g with chiffre1d, row
            ' 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then

                Dim fenetrecalcul2 As calculseul
                fenetrecalcul2 = New calculseul
                fenetrecalcul2.Show()

                If operation = 1 Then
                    fenetrecalcul2.chiffre1.Text = chiffre2g
                    fenetrecalcul2.chiffre2.Text = chiffre1d
                    fenetrecalcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger operand first. For example, chiffre2g = 6 and chiffre1d = 8 show "8 -
                    ' 6".
                    If chiffre2g > chiffre1d Then
                        fenetrecalcul2.chiffre1.Text = (chiffre2g)
                        fenetrecalcul2.chiffre2.Text = (chiffre1d)
                    Else
                        fenetrecalcul2.chiffre1.Text = (chiffre1d)
                        fenetrecalcul2.chiffre2.Text = (chiffre2g)
                    End If
                    fenetrecalcul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' As before, this yields 1 or 2 to pick the order of the two factors at
                    ' random.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetrecalcul2.chiffre1.Text = (chiffre2g)
                        fenetrecalcul2.chiffre2.Text = (chiffre1d)
                    Else
                        fenetrecalcul2.chiffre1.Text = (chiffre1d)
                        fenetrecalcul2.chiffre2.Text = (chiffre2g)
                    End If
                    fenetrecalcul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenetrecalcul2.chiffre1.Text = (chiffre2g)
                        fenetrecalcul2.chiffre2.Text = (chiffre1d)
                    Else
                        fenetrecalcul2.chiffre1.Text = (chiffre1d)
                        fenetrecalcul2.chiffre2.Text = (chiffre2g)
                    End If
                    fenetrecalcul2.signe1.Text = ":"
                End If

                ' Row 2 exists only when the neighbour on the left matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        fenetrecalcul2.chiffre3.Text = (chiffre3d)
                        fenetrecalcul2.chiffre4.Text = (chiffre1g)
                        fenetrecalcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetrecalcul2.chiffre3.Text = (chiffre3d)
                            fenetrecalcul2.chiffre4.Text = (chiffre1g)
                        Else
                            fenetrecalcul2.chiffre3.Text = (chiffre1g)
                            fenetrecalcul2.chiffre4.Text = (chiffre3d)
                        End If
                        fenetrecalcul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetrecalcul2.chiffre3.Text = (chiffre3d)
                            fenetrecalcul2.chiffre4.Text = (chiffre1g)
                        Else
                            fenetrecalcul2.chiffre3.Text = (chiffre1g)
                            fenetrecalcul2.chiffre4.Text = (chiffre3d)
                        End If
                        fenetrecalcul2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetrecalcul2.chiffre3.Text = (chiffre3d)
                            fenetrecalcul2.chiffre4.Text = (chiffre1g)
                        Else
                            fenetrecalcul2.chiffre3.Text = (chiffre1g)
                            fenetrecalcul2.chiffre4.Text = (chiffre3d)
                        End If
                        fenetrecalcul2.signe2.Text = ":"
                    End If
                End If

                ' Row 3 exists only when the neighbour below matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        fenetrecalcul2.chiffre5.Text = (chiffre4h)
                        fenetrecalcul2.chiffre6.Text = (chiffre1b)
                        fenetrecalcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetrecalcul2.chiffre5.Text = chiffre4h
                            fenetrecalcul2.chiffre6.Text = chiffre1b
                        Else
                            fenetrecalcul2.chiffre5.Text = chiffre1b
                            fenetrecalcul2.chiffre6.Text = chiffre4h
                        End If
                        fenetrecalcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetrecalcul2.chiffre5.Text = chiffre4h
                            fenetrecalcul2.chiffre6.Text = chiffre1b
                        Else
                            fenetrecalcul2.chiffre5.Text = chiffre1b
                            fenetrecalcul2.chiffre6.Text = chiffre4h
                        End If
                        fenetrecalcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            fenetrecalcul2.chiffre5.Text = chiffre4h
                            fenetrecalcul2.chiffre6.Text = chiffre1b
                        Else
                            fenetrecalcul2.chiffre5.Text = chiffre1b
                            fenetrecalcul2.chiffre6.Text = chiffre4h
                        End If
                        fenetrecalcul2.signe3.Text = ":"
                    End If
                End If

                ' Missing rows get "/" and a disabled result field, just as in the first mode.
                If trd2 = 0 Then
                    fenetrecalcul2.chiffre3.Text = ("/")
                    fenetrecalcul2.chiffre4.Text = ("/")
                    fenetrecalcul2.resultat2.Text = ("/")
                    fenetrecalcul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    fenetrecalcul2.chiffre5.Text = ("/")
                    fenetrecalcul2.chiffre6.Text = ("/")
                    fenetrecalcul2.resultat3.Text = ("/")
                    fenetrecalcul2.resultat3.Enabled = False
                End If

                ' With only row 1 present, the total is blanked and disabled.
                If trd2 = 0 And trh2 = 0 Then
                    fenetrecalcul2.total.Text = ("/")
                    fenetrecalcul2.total.Enabled = False
                End If

                ' The nombrechiffre prefixes go on row 1 always and on rows 2 and 3 only when
                ' those rows are filled.
                If chiffremultiple = 1 Then
                    fenetrecalcul2.m1.Text = (nombrechiffre) & " x"
                    fenetrecalcul2.m2.Text = (nombrechiffre) & " x"

                    If trd2 = 1 Then
                        fenetrecalcul2.m3.Text = (nombrechiffre) & " x"
                        fenetrecalcul2.m4.Text = (nombrechiffre) & " x"
                    End If

                    If trh2 = 1 Then
                        fenetrecalcul2.m5.Text = (nombrechiffre) & " x"
                        fenetrecalcul2.m6.Text = (nombrechiffre) & " x"
                    End If
                End If
            End If
        End If

        ' The third mode runs only when neither horizontal contact was found. It looks for a
        ' placed even piece directly below triangle2_3.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The placed piece's h side faces this piece's b side, so colours
                                ' 2 and 4 are accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 to the vertical difference tests whether triangle2_3
                                ' is within 10 pixels of the slot 53 pixels above the placed
                                ' piece. Example: a piece at Top 300 and a drop at Top 250 give
                                ' -50 + 53 = 3, so it snaps to Top 247.
                                If (triangle2_3.Top - ctrl.Top) + 53 <= 10 And (triangle2_3.Top - ctrl.Top) + 53 >= -10 And triangle2_3.Left - ctrl.Left <= 10 And triangle2_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap puts the piece exactly 53 pixels above and at
                                        ' the same Left, which lets the side searches use exact
                                        ' equality.
                                        triangle2_3.Top = ctrl.Top - 53
                                        triangle2_3.Left = ctrl.Left
                                        triangle2_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle2_3.Top = triangle2_2.Top
                                        triangle2_3.Left = triangle2_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then   ' triangle droit

                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' This searches for a neighbour exactly 30 pixels to the left.
                                    ' Its d side must be colour 1 or 4, and its number goes to
                                    ' chiffre3d.
                                    If triangle2_3.Left - 30 = ctrl2.Left And triangle2_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle2_3.Top = triangle2_2.Top
                                            triangle2_3.Left = triangle2_2.Left
                                            triangle2_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This searches for a neighbour exactly 30 pixels to the right. Its g side must be
            ' colour 3 or 4, and its number goes to chiffre3g.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle2_3.Left + 30 = ctrl3.Left And triangle2_3.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle2_3.Top = triangle2_2.Top
                                            triangle2_3.Left = triangle2_2.Left
                                            ' triangle2_3 is re-enabled because the snap to the
                                            ' piece below had disabled it.
                                            triangle2_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap test with odd-suffix pieces repeats for the position this mode snapped
            ' to.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_3.Top = ctrl4.Top And triangle2_3.Left = ctrl4.Left And ctrl4.Name <> "triangle2_3" Then
                                    triangle2_3.Enabled = True
                                    triangle2_3.Top = triangle2_2.Top
                                    triangle2_3.Left = triangle2_2.Left
                                    triangle2_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 of this window pairs chiffre2h, the number of the piece below, with this
            ' piece's chiffre1b.
            If trg3 = 1 Then

                Dim fenetrecalcul3 As calculseul
                fenetrecalcul3 = New calculseul
                fenetrecalcul3.Show()

                If operation = 1 Then
                    fenetrecalcul3.chiffre1.Text = chiffre2h
                    fenetrecalcul3.chiffre2.Text = chiffre1b
                    fenetrecalcul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger operand first. For example, chiffre2h = 4 and chiffre1b = 2 show "4 -
                    ' 2".
                    If chiffre2h > chiffre1b Then
                        fenetrecalcul3.chiffre1.Text = (chiffre2h)
                        fenetrecalcul3.chiffre2.Text = (chiffre1b)
                    Else
                        fenetrecalcul3.chiffre1.Text = (chiffre1b)
                        fenetrecalcul3.chiffre2.Text = (chiffre2h)
                    End If
                    fenetrecalcul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' Yields 1 or 2 and picks the order of the factors at random.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetrecalcul3.chiffre1.Text = (chiffre2h)
                        fenetrecalcul3.chiffre2.Text = (chiffre1b)
                    Else
                        fenetrecalcul3.chiffre1.Text = (chiffre1b)
                        fenetrecalcul3.chiffre2.Text = (chiffre2h)
                    End If
                    fenetrecalcul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        fenetrecalcul3.chiffre1.Text = (chiffre2h)
                        fenetrecalcul3.chiffre2.Text = (chiffre1b)
                    Else
                        fenetrecalcul3.chiffre1.Text = (chiffre1b)
                        fenetrecalcul3.chiffre2.Text = (chiffre2h)
                    End If
                    fenetrecalcul3.signe1.Text = ":"
                End If

                ' Row 2 is filled when trd3 is 1, using chiffre3d and chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        fenetrecalcul3.chiffre3.Text = (chiffre3d)
                        fenetrecalcul3.chiffre4.Text = (chiffre1g)
                        fenetrecalcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetrecalcul3.chiffre3.Text = (chiffre3d)
                            fenetrecalcul3.chiffre4.Text = (chiffre1g)
                        Else
                            fenetrecalcul3.chiffre3.Text = (chiffre1g)
                            fenetrecalcul3.chiffre4.Text = (chiffre3d)
                        End If
                        fenetrecalcul3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetrecalcul3.chiffre3.Text = (chiffre3d)
                            fenetrecalcul3.chiffre4.Text = (chiffre1g)
                        Else
                            fenetrecalcul3.chiffre3.Text = (chiffre1g)
                            fenetrecalcul3.chiffre4.Text = (chiffre3d)
                        End If
                        fenetrecalcul3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetrecalcul3.chiffre3.Text = (chiffre3d)
                            fenetrecalcul3.chiffre4.Text = (chiffre1g)
                        Else
                            fenetrecalcul3.chiffre3.Text = (chiffre1g)
                            fenetrecalcul3.chiffre4.Text = (chiffre3d)
                        End If
                        fenetrecalcul3.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is filled only when trh3 is 1; in this mode no search sets it.
                If trh3 = 1 Then
                    If operation = 1 Then
                        fenetrecalcul3.chiffre5.Text = (chiffre4h)
                        fenetrecalcul3.chiffre6.Text = (chiffre1b)
                        fenetrecalcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetrecalcul3.chiffre5.Text = chiffre4h
                            fenetrecalcul3.chiffre6.Text = chiffre1b
                        Else
                            fenetrecalcul3.chiffre5.Text = chiffre1b
                            fenetrecalcul3.chiffre6.Text = chiffre4h
                        End If
                        fenetrecalcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetrecalcul3.chiffre5.Text = chiffre4h
                            fenetrecalcul3.chiffre6.Text = chiffre1b
                        Else
                            fenetrecalcul3.chiffre5.Text = chiffre1b
                            fenetrecalcul3.chiffre6.Text = chiffre4h
                        End If
                        fenetrecalcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            fenetrecalcul3.chiffre5.Text = chiffre4h
                            fenetrecalcul3.chiffre6.Text = chiffre1b
                        Else
                            fenetrecalcul3.chiffre5.Text = chiffre1b
                            fenetrecalcul3.chiffre6.Text = chiffre4h
                        End If
                        fenetrecalcul3.signe3.Text = ":"
                    End If
                End If

                ' Rows without a matched side show "/" and have their result field disabled.
                If trd3 = 0 Then
                    fenetrecalcul3.chiffre3.Text = ("/")
                    fenetrecalcul3.chiffre4.Text = ("/")
                    fenetrecalcul3.resultat2.Text = ("/")
                    fenetrecalcul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    fenetrecalcul3.chiffre5.Text = ("/")
                    fenetrecalcul3.chiffre6.Text = ("/")
                    fenetrecalcul3.resultat3.Text = ("/")
                    fenetrecalcul3.resultat3.Enabled = False
                End If

                ' The total is blanked only when rows 2 and 3 are both missing.
                If trd3 = 0 And trh3 = 0 Then
                    fenetrecalcul3.total.Text = ("/")
                    fenetrecalcul3.total.Enabled = False
                End If

                ' The nombrechiffre prefixes follow the same rule as in the other two modes.
                If chiffremultiple = 1 Then
                    fenetrecalcul3.m1.Text = (nombrechiffre) & " x"
                    fenetrecalcul3.m2.Text = (nombrechiffre) & " x"

                    If trd3 = 1 Then
                        fenetrecalcul3.m3.Text = (nombrechiffre) & " x"
                        fenetrecalcul3.m4.Text = (nombrechiffre) & " x"
                    End If

                    If trh3 = 1 Then
                        fenetrecalcul3.m5.Text = (nombrechiffre) & " x"
                        fenetrecalcul3.m6.Text = (nombrechiffre) & " x"
                    End If
                End If
            End If
        End If

        ' No contact in any mode means the drop landed nowhere usable. The piece goes back to
        ' triangle2_2's position and stays enabled, since it was never disabled on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle2_3.Top = triangle2_2.Top
            triangle2_3.Left = triangle2_2.Left
        End If

        ' Only a successful snap reaches this point. Colour mismatches and overlaps leave earlier
        ' through Exit Sub, so they never increase the count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' The number of placed pieces is shown in the compteur control.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub

End Class
