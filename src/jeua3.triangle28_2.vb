' Handles the release of the draggable triangle28_2 piece on Panel1. It tries to snap the piece
' beside or below an already placed odd-numbered triangle, tests the colour codes of the touching
' pieces, and opens a calculseul form with one to three exercises built from the edge numbers.
' Three ways of attaching are tried in order, each only when the earlier ones found no anchor: to
' the right of a placed piece, to its left, then below it. All state lives in form-level fields:
' couleur1 is set before each couleur_triangle call and couleur is tested after it, and chiffre is
' set before each chiffrage call and chiffred, chiffreg or chiffreb is read after it. A rejected
' drop sends the piece back to triangle28_1's position, and an accepted one raises the placement
' counter.
Imports System.Runtime.InteropServices


Partial Public Class jeua3
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Runs on every mouse release over triangle28_2, so each drop is judged again from scratch.
    ''' Only button 2 is diverted, so a release with button 1 or with any other button value goes
    ''' through the whole placement logic below.
    ''' </summary>
    Private Sub triangle28_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_2.MouseUpEvent

        ' Button values follow the VB6 convention: 1 is left and 2 is right. The right button swaps
        ' this piece for triangle28_3, and the rest of the handler does not run for triangle28_2.
        If e.button = 2 Then
            triangle28_2.Visible = False
            triangle28_3.Visible = True
            triangle28_3.BringToFront()
            Exit Sub
        End If
        ' Clearing the shared _mouseDown flag happens only for button 1. Other buttons leave it as
        ' it was but still reach the placement code.
        If e.button = 1 Then _mouseDown = False


        ' These nine flags are form fields shared with other handlers, so values left by an
        ' earlier drop must be cleared first. Digits 1, 2 and 3 belong to the three attachment
        ' searches, and trg, trd and trh mark the first, second and third exercise row of each
        ' search.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge numbers of this piece. Each attachment pairs one of them with the matching
        ' edge number of a neighbour to form one exercise row.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1h = 7
        ' Attachment search 1 looks for a placed triangle{a}_{b} with a from 1 to 61 and odd b.
        ' Each generated name is compared against every control in Panel1, so one name may match
        ' zero or one controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' For example, a = 5 and b = 3 give "triangle5_3".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The Top test keeps snapping
                        ' off while the piece sits at or below socle1.Top minus one triangle
                        ' height; such a drop finds no anchor here and ends at the home position.
                        If ctrl.Enabled = False And triangle28_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the eight-character prefix "triangle" and
                            ' keeps what follows, so "triangle12_5" gives "12_5" and couleur1
                            ' becomes "coul12_5d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()
                            ' The piece must lie within 10 pixels, both ways, of the spot 30
                            ' pixels right of the candidate. Example: candidate at Left 100 and
                            ' Top 200, piece dropped at Left 135 and Top 195; 135 − 130 = 5 and
                            ' 195 − 200 = −5, so it snaps to Left 130 and Top 200.
                            If (triangle28_2.Top) - (ctrl.Top) <= 10 And (triangle28_2.Top) - (ctrl.Top) >= -10 And (triangle28_2.Left) - (ctrl.Left + 30) <= 10 And (triangle28_2.Left) - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur values 1 and 4 accept this join. The first in-range
                                ' candidate that fails the test ends the handler, with no form and
                                ' no count.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the chiffre just set, and its chiffred
                                    ' result is kept in chiffre2d before the next call can
                                    ' overwrite it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle28_2.Top = ctrl.Top
                                    triangle28_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. The search keeps
                                    ' going, so any later candidate is measured against the
                                    ' snapped position.
                                    triangle28_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch puts the piece back on triangle28_1's
                                    ' spot. Enabled is not touched here because a first match has
                                    ' not disabled the piece yet.
                                    triangle28_2.Top = triangle28_1.Top
                                    triangle28_2.Left = triangle28_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' Once snapped, positions are exact, so this second check uses strict equality. It looks
        ' for a placed piece exactly 30 pixels to the right, whose "g" code must be 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                ' Example: piece snapped at Left 130 and Top 200; a neighbour at
                                ' Left 160 and Top 200 qualifies.
                                If (triangle28_2.Left) + 30 = ctrl2.Left And (triangle28_2.Top) = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled when it snapped, so the rejection
                                        ' re-enables it as well as sending it home. That lets it
                                        ' be dragged again.
                                        triangle28_2.Top = triangle28_1.Top
                                        triangle28_2.Left = triangle28_1.Left
                                        triangle28_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next

                Next
            Next
        End If
        ' Third check: a placed piece exactly 53 pixels above, at the same Left, whose "b" code
        ' must be 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()
                                ' Example: piece at Top 200 needs a neighbour at Top 147 with the
                                ' same Left.
                                If (triangle28_2.Top) - 53 = ctrl3.Top And (triangle28_2.Left) = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle28_2.Top = triangle28_1.Top
                                        triangle28_2.Left = triangle28_1.Left
                                        triangle28_2.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next

                Next
            Next
        End If
        ' Overlap check over the even-numbered pieces (2, 4 and 6). It runs whether or not search
        ' 1 matched, and it comes before the form is built, so dropping exactly onto a placed even
        ' piece cancels the drop without a form or a count.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle28_2 is itself an even-numbered, disabled piece at its own
                            ' position, so without the name exclusion it would always match
                            ' itself.
                            If (triangle28_2.Top) = ctrl4.Top And (triangle28_2.Left) = ctrl4.Left And ctrl4.Name <> "triangle28_2" Then
                                triangle28_2.Enabled = True
                                triangle28_2.Top = triangle28_1.Top
                                triangle28_2.Left = triangle28_1.Left
                                triangle28_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' Search 1 succeeded, so the exercise form opens. Row 1 always pairs the anchor's
        ' chiffre2d with this piece's chiffre1g; rows 2 and 3 appear only if their flags were set.
        If trg1 = 1 Then
            Dim calcul2 As New calculseul()
            calcul2.Show()

            ' The operation value selects the sign: 1 "+", 2 "-", 3 "x", 4 ":". Any other value
            ' leaves row 1 without numbers or sign.
            If operation = 1 Then
                calcul2.chiffre1.Text = chiffre2d
                calcul2.chiffre2.Text = chiffre1g
                calcul2.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction the larger number goes first, so the result is never negative.
                ' Example: chiffre2d 3 and chiffre1g 8 give "8 - 3".
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d

                End If
                calcul2.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. Each order of
                ' the two factors is about equally likely, and Randomize reseeds before every
                ' draw.
                Randomize()
                mul = CInt(Int(2 * Rnd() + 1))


                If mul = 1 Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d

                End If
                calcul2.signe1.Text = "x"
            ElseIf operation = 4 Then


                ' Division also puts the larger number first, like subtraction. Example: 2 and 8
                ' show as "8 : 2".
                If chiffre2d > chiffre1g Then
                        calcul2.chiffre1.Text = chiffre2d
                        calcul2.chiffre2.Text = chiffre1g
                    Else
                        calcul2.chiffre1.Text = chiffre1g
                        calcul2.chiffre2.Text = chiffre2d

                    End If
                    calcul2.signe1.Text = ":"

            End If
            ' Row 2 pairs the right-hand neighbour's chiffre3g with this piece's chiffre1d, using
            ' the same sign and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul2.chiffre3.Text = chiffre3g
                    calcul2.chiffre4.Text = chiffre1d
                    calcul2.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g

                    End If
                    calcul2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))


                    If mul = 1 Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g

                    End If
                    calcul2.signe2.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre3g > chiffre1d Then
                            calcul2.chiffre3.Text = chiffre3g
                            calcul2.chiffre4.Text = chiffre1d
                        Else
                            calcul2.chiffre3.Text = chiffre1d
                            calcul2.chiffre4.Text = chiffre3g

                        End If
                        calcul2.signe2.Text = ":"

                End If
            End If
            ' Row 3 pairs the upper neighbour's chiffre4b with this piece's chiffre1h, using the
            ' same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul2.chiffre5.Text = chiffre4b
                    calcul2.chiffre6.Text = chiffre1h
                    calcul2.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                    Else
                        calcul2.chiffre5.Text = chiffre1h
                        calcul2.chiffre6.Text = chiffre4b

                    End If
                    calcul2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))


                    If mul = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                    Else
                        calcul2.chiffre5.Text = chiffre1h
                        calcul2.chiffre6.Text = chiffre4b

                    End If
                    calcul2.signe3.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b

                        End If
                        calcul2.signe3.Text = ":"

                End If
            End If
            ' A missing row is filled with "/" and its result box is disabled, so only real
            ' exercises can be answered.
            If trd1 = 0 Then
                calcul2.chiffre3.Text = "/"
                calcul2.chiffre4.Text = "/"
                calcul2.resultat2.Text = "/"
                calcul2.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul2.chiffre5.Text = "/"
                calcul2.chiffre6.Text = "/"
                calcul2.resultat3.Text = "/"
                calcul2.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing. With one or two
            ' real extra rows it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calcul2.total.Text = "/"
                calcul2.total.Enabled = False
            End If


            ' When chiffremultiple is 1, every shown row gets a nombrechiffre multiplier label on
            ' both of its numbers. Row 1 always gets it, and rows 2 and 3 only when present.
            If chiffremultiple = 1 Then
                calcul2.m1.Text = nombrechiffre & " x"
                calcul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul2.m3.Text = nombrechiffre & " x"
                    calcul2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul2.m5.Text = nombrechiffre & " x"
                    calcul2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Attachment search 2 runs only if search 1 found no anchor. Here the piece must land 30
        ' pixels to the left of a placed piece, and that piece's "g" code must be 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle28_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()
                                ' Example: candidate at Left 100 and Top 200 gives the target Left
                                ' 70. A drop at Left 64 gives 64 − 70 = −6, within ±10, so the
                                ' piece snaps to Left 70 and Top 200.
                                If (triangle28_2.Top) - (ctrl.Top) <= 10 And (triangle28_2.Top) - (ctrl.Top) >= -10 And (triangle28_2.Left) - (ctrl.Left - 30) <= 10 And (triangle28_2.Left) - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle28_2.Top = ctrl.Top
                                        triangle28_2.Left = ctrl.Left - 30
                                        triangle28_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this search. Neither other
                                        ' search changes it in this handler.
                                        gauche = 1
                                    Else
                                        triangle28_2.Top = triangle28_1.Top
                                        triangle28_2.Left = triangle28_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' With the anchor on the right, the second check looks for a placed piece exactly 30
            ' pixels to the left, whose "d" code must be 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"


                                    couleur_triangle()
                                    ' Example: piece at Left 70 and Top 200 needs a neighbour at
                                    ' Left 40 and Top 200.
                                    If (triangle28_2.Left) - 30 = ctrl2.Left And (triangle28_2.Top) = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle28_2.Top = triangle28_1.Top
                                            triangle28_2.Left = triangle28_1.Left
                                            triangle28_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next

                    Next
                Next
            End If
            ' The upper-neighbour test is the same as in search 1: 53 pixels up, same Left, and a
            ' "b" code of 2 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' chiffre4b is shared with search 1, but only one search can
                                    ' reach its form, so the values never mix.
                                    If (triangle28_2.Top) - 53 = ctrl3.Top And (triangle28_2.Left) = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle28_2.Top = triangle28_1.Top
                                            triangle28_2.Left = triangle28_1.Left
                                            triangle28_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' The same overlap check, repeated for search 2 and again before the form, so a drop
            ' onto a placed even piece is cancelled.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle28_2.Top) = ctrl4.Top And (triangle28_2.Left) = ctrl4.Left And ctrl4.Name <> "triangle28_2" Then
                                    triangle28_2.Enabled = True
                                    triangle28_2.Top = triangle28_1.Top
                                    triangle28_2.Left = triangle28_1.Left
                                    triangle28_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Row 1 pairs the anchor's chiffre2g with chiffre1d, and row 2 pairs the left
            ' neighbour's chiffre3d with chiffre1g. Each edge of this piece meets the opposite
            ' edge of its neighbour.
            If trg2 = 1 Then
                Dim calcul3 As New calculseul()
                calcul3.Show()

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2g
                    calcul3.chiffre2.Text = chiffre1d
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        calcul3.chiffre1.Text = chiffre2g
                        calcul3.chiffre2.Text = chiffre1d
                    Else
                        calcul3.chiffre1.Text = chiffre1d
                        calcul3.chiffre2.Text = chiffre2g

                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))


                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2g
                        calcul3.chiffre2.Text = chiffre1d
                    Else
                        calcul3.chiffre1.Text = chiffre1d
                        calcul3.chiffre2.Text = chiffre2g

                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre2g > chiffre1d Then
                            calcul3.chiffre1.Text = chiffre2g
                            calcul3.chiffre2.Text = chiffre1d
                        Else
                            calcul3.chiffre1.Text = chiffre1d
                            calcul3.chiffre2.Text = chiffre2g

                        End If
                        calcul3.signe1.Text = ":"

                End If
                ' Row 2 uses the same ordering rules: larger first for "-" and ":", random order
                ' for "x".
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d

                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))

                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d

                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                                calcul3.chiffre3.Text = chiffre3d
                                calcul3.chiffre4.Text = chiffre1g
                            Else
                                calcul3.chiffre3.Text = chiffre1g
                                calcul3.chiffre4.Text = chiffre3d

                            End If
                            calcul3.signe2.Text = ":"

                    End If
                End If
                    ' Row 3 again pairs chiffre4b from the upper neighbour with chiffre1h.
                    If trh2 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4b
                        calcul3.chiffre6.Text = chiffre1h
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calcul3.chiffre5.Text = chiffre4b
                            calcul3.chiffre6.Text = chiffre1h
                        Else
                            calcul3.chiffre5.Text = chiffre1h
                            calcul3.chiffre6.Text = chiffre4b

                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))


                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4b
                            calcul3.chiffre6.Text = chiffre1h
                        Else
                            calcul3.chiffre5.Text = chiffre1h
                            calcul3.chiffre6.Text = chiffre4b

                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre4b > chiffre1h Then
                                calcul3.chiffre5.Text = chiffre4b
                                calcul3.chiffre6.Text = chiffre1h
                            Else
                                calcul3.chiffre5.Text = chiffre1h
                                calcul3.chiffre6.Text = chiffre4b

                            End If
                            calcul3.signe3.Text = ":"

                    End If
                End If
                    ' Rows without a neighbour are blanked exactly as in search 1.
                    If trd2 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' The multiplier labels follow the same presence rule as in search 1.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If
        ' Attachment search 3 runs only when neither side attachment found an anchor. Here the
        ' piece must sit 53 pixels below a placed piece, and that piece's "b" code must be 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle28_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()
                                ' Example: candidate at Top 200 and Left 100 gives the target Top
                                ' 253. A drop at Top 258 and Left 96 gives 258 − 200 − 53 = 5 and
                                ' −4, so the piece snaps to Top 253 and Left 100.
                                If (triangle28_2.Top) - (ctrl.Top) - 53 <= 10 And (triangle28_2.Top) - (ctrl.Top) - 53 >= -10 And (triangle28_2.Left) - (ctrl.Left) <= 10 And (triangle28_2.Left) - (ctrl.Left) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle28_2.Top = ctrl.Top + 53
                                        triangle28_2.Left = ctrl.Left
                                        triangle28_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle28_2.Top = triangle28_1.Top
                                        triangle28_2.Left = triangle28_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Once hung below the anchor, the piece checks for a placed piece exactly 30 pixels to
            ' its left, whose "d" code must be 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: piece at Left 100 and Top 253 needs a neighbour at
                                    ' Left 70 and Top 253.
                                    If (triangle28_2.Left) - 30 = ctrl2.Left And (triangle28_2.Top) = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle28_2.Top = triangle28_1.Top
                                            triangle28_2.Left = triangle28_1.Left
                                            triangle28_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next

                    Next
                Next
            End If
            ' The other side check wants a placed piece exactly 30 pixels to the right, whose "g"
            ' code must be 3 or 4. Its value goes to chiffre4g and flag trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Example: piece at Left 100 needs a neighbour at Left 130
                                    ' with the same Top.
                                    If (triangle28_2.Left) + 30 = ctrl3.Left And (triangle28_2.Top) = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle28_2.Top = triangle28_1.Top
                                            triangle28_2.Left = triangle28_1.Left
                                            triangle28_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' The same overlap check, repeated for search 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle28_2.Top) = ctrl4.Top And (triangle28_2.Left) = ctrl4.Left And ctrl4.Name <> "triangle28_2" Then
                                    triangle28_2.Enabled = True
                                    triangle28_2.Top = triangle28_1.Top
                                    triangle28_2.Left = triangle28_1.Left
                                    triangle28_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next
            Next
            ' Row 1 pairs the upper anchor's chiffre2b with chiffre1h. Rows 2 and 3 hold the left
            ' and right neighbours, paired with chiffre1g and chiffre1d.
            If trg3 = 1 Then
                Dim calcul4 As New calculseul()
                calcul4.Show()

                If operation = 1 Then
                    calcul4.chiffre1.Text = chiffre2b
                    calcul4.chiffre2.Text = chiffre1h
                    calcul4.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        calcul4.chiffre1.Text = chiffre2b
                        calcul4.chiffre2.Text = chiffre1h
                    Else
                        calcul4.chiffre1.Text = chiffre1h
                        calcul4.chiffre2.Text = chiffre2b

                    End If
                    calcul4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))


                    If mul = 1 Then
                        calcul4.chiffre1.Text = chiffre2b
                        calcul4.chiffre2.Text = chiffre1h
                    Else
                        calcul4.chiffre1.Text = chiffre1h
                        calcul4.chiffre2.Text = chiffre2b

                    End If
                    calcul4.signe1.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre2b > chiffre1h Then
                            calcul4.chiffre1.Text = chiffre2b
                            calcul4.chiffre2.Text = chiffre1h
                        Else
                            calcul4.chiffre1.Text = chiffre1h
                            calcul4.chiffre2.Text = chiffre2b

                        End If
                        calcul4.signe1.Text = ":"

                End If
                ' Row 2 uses the left neighbour's chiffre3d and follows the same sign and ordering
                ' rules.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul4.chiffre3.Text = chiffre3d
                        calcul4.chiffre4.Text = chiffre1g
                        calcul4.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else
                            calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d

                        End If
                        calcul4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))

                        If mul = 1 Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else
                            calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d

                        End If
                        calcul4.signe2.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                                calcul4.chiffre3.Text = chiffre3d
                                calcul4.chiffre4.Text = chiffre1g
                            Else
                                calcul4.chiffre3.Text = chiffre1g
                                calcul4.chiffre4.Text = chiffre3d

                            End If
                            calcul4.signe2.Text = ":"

                    End If
                End If
                    ' Row 3 uses the right neighbour's chiffre4g against chiffre1d.
                    If trh3 = 1 Then
                    If operation = 1 Then
                        calcul4.chiffre5.Text = chiffre4g
                        calcul4.chiffre6.Text = chiffre1d
                        calcul4.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            calcul4.chiffre5.Text = chiffre4g
                            calcul4.chiffre6.Text = chiffre1d
                        Else
                            calcul4.chiffre5.Text = chiffre1d
                            calcul4.chiffre6.Text = chiffre4g

                        End If
                        calcul4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))

                        If mul = 1 Then
                            calcul4.chiffre5.Text = chiffre4g
                            calcul4.chiffre6.Text = chiffre1d
                        Else
                            calcul4.chiffre5.Text = chiffre1d
                            calcul4.chiffre6.Text = chiffre4g
                        End If
                        calcul4.signe3.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre4g > chiffre1d Then
                                calcul4.chiffre5.Text = chiffre4g
                                calcul4.chiffre6.Text = chiffre1d
                            Else
                                calcul4.chiffre5.Text = chiffre1d
                                calcul4.chiffre6.Text = chiffre4g

                            End If
                            calcul4.signe3.Text = ":"

                    End If
                End If
                    ' Rows without a neighbour are blanked and their inputs disabled, as in the
                    ' other searches.
                    If trd3 = 0 Then
                    calcul4.chiffre3.Text = "/"
                    calcul4.chiffre4.Text = "/"
                    calcul4.resultat2.Text = "/"
                    calcul4.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul4.chiffre5.Text = "/"
                    calcul4.chiffre6.Text = "/"
                    calcul4.resultat3.Text = "/"
                    calcul4.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul4.total.Text = "/"
                    calcul4.total.Enabled = False
                End If
                ' The multiplier labels follow the same presence rule as in the other searches.
                If chiffremultiple = 1 Then
                    calcul4.m1.Text = nombrechiffre & " x"
                    calcul4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul4.m3.Text = nombrechiffre & " x"
                        calcul4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul4.m5.Text = nombrechiffre & " x"
                        calcul4.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        ' No search found an anchor, so the piece returns to triangle28_1's position. It was never
        ' disabled on this path, so it can still be dragged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle28_2.Top = triangle28_1.Top
            triangle28_2.Left = triangle28_1.Left

        End If
        ' Exactly one of the three flags can be 1 on this path, so each accepted drop adds exactly
        ' one to compteurtriangle. The new count is then shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
