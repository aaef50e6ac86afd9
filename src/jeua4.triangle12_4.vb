' Handles the release of the triangle12_4 piece on a board of triangle controls held in Panel1,
' snapping it against an already placed odd-numbered triangle and turning each matched contact
' into an arithmetic row. Three first contacts are tried in turn: the piece just right of a placed
' triangle, then just left of one, then just below one. Each is accepted only if the couleur value
' of the touching side allows it. After a snap, the piece's other sides are checked against
' further neighbours, and a wrong couleur or an exact overlap with a placed even-numbered triangle
' sends it back to triangle12_1's position. A successful drop opens a new calculseul form filled
' from the numbers chiffrage gives for the neighbours' sides, paired with this piece's own
' numbers, and then increments the shared placement counter. All flags and numbers are fields of
' the partial class, so every search step must finish before the form is filled.
Imports System.Runtime.InteropServices
Imports System.Media
Imports System.Math
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The drop logic runs in three mutually exclusive branches. trg1 is the right-of-a-triangle
    ''' snap; trg2 is the left-of snap and is tried only if trg1 stayed 0; trg3 is the below snap
    ''' and is tried only if both stayed 0. Every rejecting path ends with Exit Sub before the
    ''' counter update at the end, so only accepted drops are ever counted.
    ''' </summary>
    Private Sub triangle12_4_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_4.MouseUpEvent
        ' A right click hides this control and shows triangle12_5 in its place, in front of the
        ' others. The placement logic below does not run for this event.
        If e.button = 2 Then
            triangle12_4.Visible = False
            triangle12_5.Visible = True
            triangle12_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button ends the drag. Every other step of the handler runs for any button
        ' but the right one.
        If e.button = 1 Then _mouseDown = False
        ' The trg, trd and trh flags are class fields and keep their values from the previous
        ' drop. Clearing them here stops a stale 1 from opening a form or bumping the counter for
        ' a drop that matched nothing. Suffix 1, 2 and 3 belong to the right-of, left-of and below
        ' branch respectively.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed numbers for this piece, one per side suffix. Each is paired with the
        ' number read from the neighbour side it touches: chiffre1g goes with a left neighbour's d
        ' value, chiffre1d with a right neighbour's g value, and chiffre1h with the b value of the
        ' triangle above.
        chiffre1g = 3
        chiffre1d = 1
        chiffre1h = 9
        ' Candidate names run from triangle1_1 to triangle61_5 with only odd second numbers (1, 3,
        ' 5), which makes 183 names. Each name is found by scanning every control in Panel1, and a
        ' name with no matching control is simply skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled triangles count as already placed. The height test lets a
                        ' snap happen only while the piece's Top is more than triangle1_1's height
                        ' above socle1's Top, so a release lower than that matches nothing here.
                        If ctrl.Enabled = False And triangle12_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, with 12 as a generous length. For triangle61_5 this gives
                            ' "61_5", so couleur1 becomes "coul61_5d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so the decision relies on
                            ' couleur_triangle leaving in couleur the value for the name just put
                            ' in couleur1. The call runs for every placed candidate, not only for
                            ' the one in range.
                            couleur_triangle()
                            ' The tolerance is 10 pixels each way around the spot 30 pixels right
                            ' of the candidate and level with it. Example: a candidate at Left
                            ' 100, Top 200 and a release at Left 135, Top 195 give differences of
                            ' 5 and -5, both inside the band, so the piece snaps to this
                            ' candidate.
                            If triangle12_4.Top - ctrl.Top <= 10 And triangle12_4.Top - ctrl.Top >= -10 And triangle12_4.Left - (ctrl.Left + 30) <= 10 And triangle12_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d side accepts couleur 3 or 4, a g side accepts 1 or 4, and a
                                ' b side accepts 2 or 4, so 4 fits on any side.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the name placed in chiffre. Its answer
                                    ' is read back from chiffred, the variable whose suffix
                                    ' matches the name's last letter, and is kept in chiffre2d for
                                    ' the form's first row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters, because the neighbour
                                    ' tests that follow compare positions with = and no tolerance.
                                    ' Disabling the piece marks it as placed, the same way the
                                    ' other triangles are tested.
                                    triangle12_4.Top = ctrl.Top
                                    triangle12_4.Left = ctrl.Left + 30
                                    triangle12_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong couleur on the touched side sends the piece back to
                                    ' triangle12_1's position and stops at once, so no form opens
                                    ' and the counter is left unchanged.
                                    triangle12_4.Top = triangle12_1.Top
                                    triangle12_4.Left = triangle12_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Once the piece is snapped, its right side is checked: any placed odd triangle lying
        ' exactly 30 pixels further right on the same row must present a g side that fits.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works only because the snap set the piece to a
                                ' position derived from a placed triangle's coordinates. A
                                ' triangle off by even one pixel is treated as no neighbour at
                                ' all.
                                If triangle12_4.Left + 30 = ctrl2.Left And triangle12_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' This value becomes the left operand of the form's second
                                        ' row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was already disabled by the snap, so Enabled
                                        ' must be set back to True as it is returned. Otherwise it
                                        ' would sit at its start position still counted as placed.
                                        triangle12_4.Top = triangle12_1.Top
                                        triangle12_4.Left = triangle12_1.Left
                                        triangle12_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This looks for the neighbour above: a placed odd triangle whose Top is exactly 53 pixels
        ' less and whose Left is the same. Its b side must fit, and the result goes into chiffre4b
        ' and trh1 for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle12_4.Top - 53 = ctrl3.Top And triangle12_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle12_4.Top = triangle12_1.Top
                                        triangle12_4.Left = triangle12_1.Left
                                        triangle12_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: if a placed even-numbered triangle (second number 2, 4 or 6) occupies
        ' exactly the piece's current position, the drop is undone. It runs even when no snap
        ' happened, in which case the piece is tested at its release position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle12_4 is itself even-numbered
                            ' and was just disabled by the snap. Without it, the piece would
                            ' always collide with itself.
                            If triangle12_4.Top = ctrl4.Top And triangle12_4.Left = ctrl4.Left And ctrl4.Name <> "triangle12_4" Then
                                triangle12_4.Enabled = True
                                triangle12_4.Top = triangle12_1.Top
                                triangle12_4.Left = triangle12_1.Left
                                triangle12_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' All checks have passed by this point, so the form is filled from the shared fields. A
        ' new calculseul instance is created and shown for each accepted drop, and its fields are
        ' set after Show.
        If trg1 = 1 Then
            Dim Dcalculseul42 As New calculseul
            Dcalculseul42.Show()

            ' operation selects the sign: 1 is +, 2 is -, 3 is x and 4 is :. Any other value
            ' leaves signe1 and the first-row operands unset.
            If operation = 1 Then
                Dcalculseul42.chiffre1.Text = chiffre2d
                Dcalculseul42.chiffre2.Text = chiffre1g
                Dcalculseul42.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - and : the larger value is always written first. Example: chiffre2d 7 with
                ' chiffre1g 3 gives 7 - 3, while chiffre2d 2 gives 3 - 2. On a tie the Else branch
                ' runs, which writes the same pair either way.
                If chiffre2d > chiffre1g Then
                    Dcalculseul42.chiffre1.Text = chiffre2d
                    Dcalculseul42.chiffre2.Text = chiffre1g
                Else : Dcalculseul42.chiffre1.Text = chiffre1g
                    Dcalculseul42.chiffre2.Text = chiffre2d
                End If

                Dcalculseul42.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds the generator. Because Rnd returns a value in [0, 1), Int(2 *
                ' Rnd() + 1) yields 1 or 2, and mul only decides which operand is written first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    Dcalculseul42.chiffre1.Text = chiffre2d
                    Dcalculseul42.chiffre2.Text = chiffre1g
                Else : Dcalculseul42.chiffre1.Text = chiffre1g
                    Dcalculseul42.chiffre2.Text = chiffre2d
                End If

                Dcalculseul42.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    Dcalculseul42.chiffre1.Text = chiffre2d
                    Dcalculseul42.chiffre2.Text = chiffre1g
                Else : Dcalculseul42.chiffre1.Text = chiffre1g
                    Dcalculseul42.chiffre2.Text = chiffre2d
                End If

                Dcalculseul42.signe1.Text = ":"
            End If

            ' The second row is filled only when the neighbour on the piece's right matched. It
            ' pairs that neighbour's g value with this piece's d value and uses the same
            ' per-operation ordering as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    Dcalculseul42.chiffre3.Text = chiffre3g
                    Dcalculseul42.chiffre4.Text = chiffre1d
                    Dcalculseul42.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        Dcalculseul42.chiffre3.Text = chiffre3g
                        Dcalculseul42.chiffre4.Text = chiffre1d
                    Else : Dcalculseul42.chiffre3.Text = chiffre1d
                        Dcalculseul42.chiffre4.Text = chiffre3g
                    End If
                    Dcalculseul42.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        Dcalculseul42.chiffre3.Text = chiffre3g
                        Dcalculseul42.chiffre4.Text = chiffre1d
                    Else : Dcalculseul42.chiffre3.Text = chiffre1d
                        Dcalculseul42.chiffre4.Text = chiffre3g
                    End If
                    Dcalculseul42.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        Dcalculseul42.chiffre3.Text = chiffre3g
                        Dcalculseul42.chiffre4.Text = chiffre1d
                    Else : Dcalculseul42.chiffre3.Text = chiffre1d
                        Dcalculseul42.chiffre4.Text = chiffre3g
                    End If
                    Dcalculseul42.signe2.Text = ":"
                End If
            End If

            ' The third row is filled only when the triangle above matched, pairing its b value
            ' with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then

                    Dcalculseul42.chiffre5.Text = chiffre4b
                    Dcalculseul42.chiffre6.Text = chiffre1h
                    Dcalculseul42.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        Dcalculseul42.chiffre5.Text = chiffre4b
                        Dcalculseul42.chiffre6.Text = chiffre1h
                    Else : Dcalculseul42.chiffre5.Text = chiffre1h
                        Dcalculseul42.chiffre6.Text = chiffre4b
                    End If
                    Dcalculseul42.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        Dcalculseul42.chiffre5.Text = chiffre4b
                        Dcalculseul42.chiffre6.Text = chiffre1h
                    Else : Dcalculseul42.chiffre5.Text = chiffre1h
                        Dcalculseul42.chiffre6.Text = chiffre4b
                    End If
                    Dcalculseul42.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        Dcalculseul42.chiffre5.Text = chiffre4b
                        Dcalculseul42.chiffre6.Text = chiffre1h
                    Else : Dcalculseul42.chiffre5.Text = chiffre1h
                        Dcalculseul42.chiffre6.Text = chiffre4b
                    End If
                    Dcalculseul42.signe3.Text = ":"
                End If
            End If

            ' Rows with no matched neighbour are shown as "/", and their result fields are
            ' disabled so they cannot be answered.
            If trd1 = 0 Then
                Dcalculseul42.chiffre3.Text = "/"
                Dcalculseul42.chiffre4.Text = "/"
                Dcalculseul42.resultat2.Text = "/"
                Dcalculseul42.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                Dcalculseul42.chiffre5.Text = "/"
                Dcalculseul42.chiffre6.Text = "/"
                Dcalculseul42.resultat3.Text = "/"
                Dcalculseul42.resultat3.Enabled = False
            End If

            ' When only the first row is in use, the total field is disabled as well. It stays
            ' enabled whenever a second or third row exists.
            If trd1 = 0 And trh1 = 0 Then
                Dcalculseul42.total.Text = "/"
                Dcalculseul42.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand in use gets a label made of nombrechiffre
            ' followed by " x". Rows shown as "/" get no label.
            If chiffremultiple = 1 Then
                Dcalculseul42.m1.Text = nombrechiffre & " x"
                Dcalculseul42.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    Dcalculseul42.m3.Text = nombrechiffre & " x"
                    Dcalculseul42.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    Dcalculseul42.m5.Text = nombrechiffre & " x"
                    Dcalculseul42.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' This second branch is tried only when no right-of snap happened. Here the piece snaps on
        ' the left of a placed triangle, and its side pairings mirror the first branch.
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle12_4.Top < socle1.Top - triangle1_1.Height Then
                                ' In this branch the candidate's g side is the one touching the
                                ' piece, so it needs couleur 1 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 pixels left of the candidate. Example: a
                                ' candidate at Left 100, Top 200 and a release at Left 62, Top 204
                                ' give 62 - 70 = -8 and 4, both within ±10, so the piece snaps to
                                ' Left 70, Top 200.
                                If triangle12_4.Top - ctrl.Top <= 10 And triangle12_4.Top - ctrl.Top >= -10 And triangle12_4.Left - (ctrl.Left - 30) <= 10 And triangle12_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle12_4.Top = ctrl.Top
                                        triangle12_4.Left = ctrl.Left - 30
                                        triangle12_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only here, and this handler never
                                        ' clears it.
                                        gauche = 1
                                    Else
                                        triangle12_4.Top = triangle12_1.Top
                                        triangle12_4.Left = triangle12_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This checks the neighbour exactly 30 pixels to the piece's left on the same row. Its
            ' d side needs couleur 3 or 4, and its number becomes chiffre3d for the second row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle12_4.Left - 30 = ctrl2.Left And triangle12_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle12_4.Top = triangle12_1.Top
                                            triangle12_4.Left = triangle12_1.Left
                                            triangle12_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same check for the triangle above as in the first branch, reusing
            ' chiffre4b but reporting through trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle12_4.Top - 53 = ctrl3.Top And triangle12_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle12_4.Top = triangle12_1.Top
                                            triangle12_4.Left = triangle12_1.Left
                                            triangle12_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap guard runs here, after this branch's neighbour checks and before
            ' its form is built.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_4.Top = ctrl4.Top And triangle12_4.Left = ctrl4.Left And ctrl4.Name <> "triangle12_4" Then
                                    triangle12_4.Enabled = True
                                    triangle12_4.Top = triangle12_1.Top
                                    triangle12_4.Left = triangle12_1.Left
                                    triangle12_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for the left-of snap: the first pairs chiffre2g with the piece's d number, the
            ' second pairs chiffre3d with its g number, and the third pairs chiffre4b with its h
            ' number.
            If trg2 = 1 Then
                Dim Dcalculseulb4 As New calculseul
                Dcalculseulb4.Show()

                If operation = 1 Then
                    Dcalculseulb4.chiffre1.Text = chiffre2g
                    Dcalculseulb4.chiffre2.Text = chiffre1d
                    Dcalculseulb4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        Dcalculseulb4.chiffre1.Text = chiffre2g
                        Dcalculseulb4.chiffre2.Text = chiffre1d
                    Else : Dcalculseulb4.chiffre1.Text = chiffre1d
                        Dcalculseulb4.chiffre2.Text = chiffre2g
                    End If

                    Dcalculseulb4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        Dcalculseulb4.chiffre1.Text = chiffre2g
                        Dcalculseulb4.chiffre2.Text = chiffre1d
                    Else : Dcalculseulb4.chiffre1.Text = chiffre1d
                        Dcalculseulb4.chiffre2.Text = chiffre2g
                    End If
                    Dcalculseulb4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        Dcalculseulb4.chiffre1.Text = chiffre2g
                        Dcalculseulb4.chiffre2.Text = chiffre1d
                    Else : Dcalculseulb4.chiffre1.Text = chiffre1d
                        Dcalculseulb4.chiffre2.Text = chiffre2g
                    End If

                    Dcalculseulb4.signe1.Text = ":"
                End If

                ' trd2 is set only when the left neighbour's d side fitted. Otherwise the second
                ' row falls to the "/" case below.
                If trd2 = 1 Then
                    If operation = 1 Then
                        Dcalculseulb4.chiffre3.Text = chiffre3d
                        Dcalculseulb4.chiffre4.Text = chiffre1g
                        Dcalculseulb4.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            Dcalculseulb4.chiffre3.Text = chiffre3d
                            Dcalculseulb4.chiffre4.Text = chiffre1g
                        Else : Dcalculseulb4.chiffre3.Text = chiffre1g
                            Dcalculseulb4.chiffre4.Text = chiffre3d
                        End If
                        Dcalculseulb4.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            Dcalculseulb4.chiffre3.Text = chiffre3d
                            Dcalculseulb4.chiffre4.Text = chiffre1g
                        Else : Dcalculseulb4.chiffre3.Text = chiffre1g
                            Dcalculseulb4.chiffre4.Text = chiffre3d
                        End If
                        Dcalculseulb4.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            Dcalculseulb4.chiffre3.Text = chiffre3d
                            Dcalculseulb4.chiffre4.Text = chiffre1g
                        Else : Dcalculseulb4.chiffre3.Text = chiffre1g
                            Dcalculseulb4.chiffre4.Text = chiffre3d
                        End If
                        Dcalculseulb4.signe2.Text = ":"
                    End If
                End If

                ' The third row reuses chiffre4b from this branch's search for the triangle above.
                ' That field was overwritten in this same drop before the row is read.
                If trh2 = 1 Then
                    If operation = 1 Then

                        Dcalculseulb4.chiffre5.Text = chiffre4b
                        Dcalculseulb4.chiffre6.Text = chiffre1h
                        Dcalculseulb4.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            Dcalculseulb4.chiffre5.Text = chiffre4b
                            Dcalculseulb4.chiffre6.Text = chiffre1h
                        Else : Dcalculseulb4.chiffre5.Text = chiffre1h
                            Dcalculseulb4.chiffre6.Text = chiffre4b
                        End If
                        Dcalculseulb4.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            Dcalculseulb4.chiffre5.Text = chiffre4b
                            Dcalculseulb4.chiffre6.Text = chiffre1h
                        Else : Dcalculseulb4.chiffre5.Text = chiffre1h
                            Dcalculseulb4.chiffre6.Text = chiffre4b
                        End If
                        Dcalculseulb4.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            Dcalculseulb4.chiffre5.Text = chiffre4b
                            Dcalculseulb4.chiffre6.Text = chiffre1h
                        Else : Dcalculseulb4.chiffre5.Text = chiffre1h
                            Dcalculseulb4.chiffre6.Text = chiffre4b
                        End If
                        Dcalculseulb4.signe3.Text = ":"
                    End If
                End If

                ' The placeholder and disabling rules are the same as in the first branch, keyed
                ' on this branch's flags.
                If trd2 = 0 Then
                    Dcalculseulb4.chiffre3.Text = "/"
                    Dcalculseulb4.chiffre4.Text = "/"
                    Dcalculseulb4.resultat2.Text = "/"
                    Dcalculseulb4.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    Dcalculseulb4.chiffre5.Text = "/"
                    Dcalculseulb4.chiffre6.Text = "/"
                    Dcalculseulb4.resultat3.Text = "/"
                    Dcalculseulb4.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    Dcalculseulb4.total.Text = "/"
                    Dcalculseulb4.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    Dcalculseulb4.m1.Text = nombrechiffre & " x"
                    Dcalculseulb4.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        Dcalculseulb4.m3.Text = nombrechiffre & " x"
                        Dcalculseulb4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        Dcalculseulb4.m5.Text = nombrechiffre & " x"
                        Dcalculseulb4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
            ' This third branch runs only when neither side snap happened. The piece is tried
            ' directly under a placed triangle, 53 pixels lower and in the same column.
            If trg1 = 0 And trg2 = 0 Then
                For a = 1 To 61
                    For b = 1 To 5 Step 2
                        triangle = "triangle" & a & "_" & b
                        For Each ctrl In Panel1.Controls
                            If ctrl.Name = triangle Then
                                If ctrl.Enabled = False And triangle12_4.Top < socle1.Top - triangle1_1.Height Then
                                    couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                    couleur_triangle()
                                    ' Subtracting 53 measures the release from the spot right
                                    ' under the candidate. Example: a candidate at Left 100, Top
                                    ' 200 and a release at Left 106, Top 258 give 258 - 200 - 53 =
                                    ' 5 and 6, both within ±10, so the piece snaps to Left 100,
                                    ' Top 253.
                                    If triangle12_4.Top - ctrl.Top - 53 <= 10 And triangle12_4.Top - ctrl.Top - 53 >= -10 And triangle12_4.Left - ctrl.Left <= 10 And triangle12_4.Left - ctrl.Left >= -10 Then
                                        ' The candidate's b side is the touching one here, so it
                                        ' needs couleur 2 or 4.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                            chiffrage()
                                            chiffre2b = chiffreb
                                            triangle12_4.Top = ctrl.Top + 53
                                            triangle12_4.Left = ctrl.Left
                                            triangle12_4.Enabled = False
                                            trg3 = 1
                                        Else
                                            triangle12_4.Top = triangle12_1.Top
                                            triangle12_4.Left = triangle12_1.Left
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                ' With the piece now under a triangle, its two side neighbours are checked instead
                ' of one above. The first is the triangle 30 pixels to the left, whose d side must
                ' fit.
                If trg3 = 1 Then
                    For c = 1 To 61
                        For d = 1 To 5 Step 2
                            triangle2 = "triangle" & c & "_" & d
                            For Each ctrl2 In Panel1.Controls
                                If ctrl2.Name = triangle2 Then
                                    If ctrl2.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                        couleur_triangle()
                                        If triangle12_4.Left - 30 = ctrl2.Left And triangle12_4.Top = ctrl2.Top Then
                                            If couleur = 3 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                                chiffrage()
                                                chiffre3d = chiffred
                                                trd3 = 1
                                            Else
                                                triangle12_4.Top = triangle12_1.Top
                                                triangle12_4.Left = triangle12_1.Left
                                                triangle12_4.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If
                ' Next comes the triangle 30 pixels to the right, whose g side must fit. Its
                ' number is kept in chiffre4g and reported through trh3, so the third row in this
                ' branch is a right-hand pairing rather than a triangle above.
                If trg3 = 1 Then
                    For f = 1 To 61
                        For g = 1 To 5 Step 2
                            triangle3 = "triangle" & f & "_" & g
                            For Each ctrl3 In Panel1.Controls
                                If ctrl3.Name = triangle3 Then
                                    If ctrl3.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                        couleur_triangle()
                                        If triangle12_4.Left + 30 = ctrl3.Left And triangle12_4.Top = ctrl3.Top Then
                                            If couleur = 1 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                                chiffrage()
                                                chiffre4g = chiffreg
                                                trh3 = 1
                                            Else
                                                triangle12_4.Top = triangle12_1.Top
                                                triangle12_4.Left = triangle12_1.Left
                                                triangle12_4.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If
                ' This overlap guard belongs to the third branch and runs even when trg3 stayed 0,
                ' testing the piece at its release position.
                For h = 1 To 61
                    For i = 2 To 6 Step 2
                        triangle4 = "triangle" & h & "_" & i
                        For Each ctrl4 In Panel1.Controls
                            If ctrl4.Name = triangle4 Then
                                If ctrl4.Enabled = False Then
                                    If triangle12_4.Top = ctrl4.Top And triangle12_4.Left = ctrl4.Left And ctrl4.Name <> "triangle12_4" Then
                                        triangle12_4.Enabled = True
                                        triangle12_4.Top = triangle12_1.Top
                                        triangle12_4.Left = triangle12_1.Left
                                        triangle12_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                ' Form rows for a snap under a triangle: chiffre2b with chiffre1h, then chiffre3d
                ' with chiffre1g, then chiffre4g with chiffre1d.
                If trg3 = 1 Then
                    Dim Dcalculseuls As New calculseul
                    Dcalculseuls.Show()

                    If operation = 1 Then
                        Dcalculseuls.chiffre1.Text = chiffre2b
                        Dcalculseuls.chiffre2.Text = chiffre1h
                        Dcalculseuls.signe1.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            Dcalculseuls.chiffre1.Text = chiffre2b
                            Dcalculseuls.chiffre2.Text = chiffre1h
                        Else : Dcalculseuls.chiffre1.Text = chiffre1h
                            Dcalculseuls.chiffre2.Text = chiffre2b
                        End If
                        Dcalculseuls.signe1.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            Dcalculseuls.chiffre1.Text = chiffre2b
                            Dcalculseuls.chiffre2.Text = chiffre1h
                        Else : Dcalculseuls.chiffre1.Text = chiffre1h
                            Dcalculseuls.chiffre2.Text = chiffre2b
                        End If
                        Dcalculseuls.signe1.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre2b > chiffre1h Then
                            Dcalculseuls.chiffre1.Text = chiffre2b
                            Dcalculseuls.chiffre2.Text = chiffre1h
                        Else : Dcalculseuls.chiffre1.Text = chiffre1h
                            Dcalculseuls.chiffre2.Text = chiffre2b
                        End If

                        Dcalculseuls.signe1.Text = ":"
                    End If

                    If trd3 = 1 Then
                        If operation = 1 Then
                            Dcalculseuls.chiffre3.Text = chiffre3d
                            Dcalculseuls.chiffre4.Text = chiffre1g
                            Dcalculseuls.signe2.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                Dcalculseuls.chiffre3.Text = chiffre3d
                                Dcalculseuls.chiffre4.Text = chiffre1g
                            Else : Dcalculseuls.chiffre3.Text = chiffre1g
                                Dcalculseuls.chiffre4.Text = chiffre3d
                            End If
                            Dcalculseuls.signe2.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)

                            If mul = 1 Then
                                Dcalculseuls.chiffre3.Text = chiffre3d
                                Dcalculseuls.chiffre4.Text = chiffre1g
                            Else : Dcalculseuls.chiffre3.Text = chiffre1g
                                Dcalculseuls.chiffre4.Text = chiffre3d
                            End If
                            Dcalculseuls.signe2.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre3d > chiffre1g Then
                                Dcalculseuls.chiffre3.Text = chiffre3d
                                Dcalculseuls.chiffre4.Text = chiffre1g
                            Else : Dcalculseuls.chiffre3.Text = chiffre1g
                                Dcalculseuls.chiffre4.Text = chiffre3d
                            End If
                            Dcalculseuls.signe2.Text = ":"
                        End If
                    End If

                    ' In this branch the third row comes from the right-hand neighbour, so its
                    ' operands are chiffre4g and chiffre1d rather than values from a triangle
                    ' above.
                    If trh3 = 1 Then
                        If operation = 1 Then
                            Dcalculseuls.chiffre5.Text = chiffre4g
                            Dcalculseuls.chiffre6.Text = chiffre1d
                            Dcalculseuls.signe3.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                Dcalculseuls.chiffre5.Text = chiffre4g
                                Dcalculseuls.chiffre6.Text = chiffre1d
                            Else : Dcalculseuls.chiffre5.Text = chiffre1d
                                Dcalculseuls.chiffre6.Text = chiffre4g
                            End If
                            Dcalculseuls.signe3.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)

                            If mul = 1 Then
                                Dcalculseuls.chiffre5.Text = chiffre4g
                                Dcalculseuls.chiffre6.Text = chiffre1d
                            Else : Dcalculseuls.chiffre5.Text = chiffre1d
                                Dcalculseuls.chiffre6.Text = chiffre4g
                            End If
                            Dcalculseuls.signe3.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre4g > chiffre1d Then
                                Dcalculseuls.chiffre5.Text = chiffre4g
                                Dcalculseuls.chiffre6.Text = chiffre1d
                            Else : Dcalculseuls.chiffre5.Text = chiffre1d
                                Dcalculseuls.chiffre6.Text = chiffre4g
                            End If
                            Dcalculseuls.signe3.Text = ":"
                        End If
                    End If

                    If trd3 = 0 Then
                        Dcalculseuls.chiffre3.Text = "/"
                        Dcalculseuls.chiffre4.Text = "/"
                        Dcalculseuls.resultat2.Text = "/"
                        Dcalculseuls.resultat2.Enabled = False
                    End If

                    If trh3 = 0 Then
                        Dcalculseuls.chiffre5.Text = "/"
                        Dcalculseuls.chiffre6.Text = "/"
                        Dcalculseuls.resultat3.Text = "/"
                        Dcalculseuls.resultat3.Enabled = False
                    End If

                    If trd3 = 0 And trh3 = 0 Then
                        Dcalculseuls.total.Text = "/"
                        Dcalculseuls.total.Enabled = False
                    End If

                    ' The multiplier labels follow the same rule as in the other two branches,
                    ' keyed on trd3 and trh3.
                    If chiffremultiple = 1 Then
                        Dcalculseuls.m1.Text = nombrechiffre & " x"
                        Dcalculseuls.m2.Text = nombrechiffre & " x"
                        If trd3 = 1 Then
                            Dcalculseuls.m3.Text = nombrechiffre & " x"
                            Dcalculseuls.m4.Text = nombrechiffre & " x"
                        End If
                        If trh3 = 1 Then
                            Dcalculseuls.m5.Text = nombrechiffre & " x"
                            Dcalculseuls.m6.Text = nombrechiffre & " x"
                        End If
                    End If
                End If
            End If
            ' When no branch found a contact, the piece goes back to triangle12_1's position. It
            ' was never disabled on this path, so Enabled needs no reset.
            If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
                triangle12_4.Top = triangle12_1.Top
                triangle12_4.Left = triangle12_1.Left
            End If
        End If
        ' Any path that reaches here with a trg flag set has passed all of its neighbour and
        ' overlap checks, so compteurtriangle counts accepted drops only. compteur displays that
        ' count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
