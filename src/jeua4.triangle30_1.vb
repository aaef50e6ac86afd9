' Handles the release of a dragged triangle piece on the board. It tries to snap the piece beside
' an already placed, disabled piece, checks its other sides against further neighbours, and then
' opens a calculseul form filled with the numbers paired along each touching side. Three placement
' cases are tried in order: dropped to the right of a piece, to its left, or above it. Each later
' case runs only when the earlier ones snapped nothing. Steps pass results through shared form
' fields: the trg, trd and trh flags, couleur read back after couleur_triangle, and the chiffre
' values read back after chiffrage. A right click instead swaps this piece for triangle30_2, whose
' position is also where the piece goes back whenever a drop is refused.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle30_1. Apart from the right-click swap, each path
    ''' ends in one of two ways: the piece is snapped to an exact offset from a placed piece, or it
    ''' is moved back onto triangle30_2's spot. A refused drop therefore never leaves the piece
    ''' where it was let go.
    ''' </summary>
    Private Sub triangle30_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_1.MouseUpEvent
        ' An Exit Sub follows the right-button swap, so the placement search below does not run
        ' after a right click.
        If e.button = 2 Then
            triangle30_1.Visible = False
            triangle30_2.Visible = True
            triangle30_2.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. A release with any other button except the right
        ' one still falls through to the placement search below.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' All nine flags are cleared on each release, so an earlier drop cannot make this one look
        ' placed. A trg flag marks which of the three cases snapped the piece. The trd and trh
        ' flags with the same number mark extra neighbours found in that case.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are fixed values for this piece's sides, keyed by the same g, d and b letters used
        ' for neighbour values. Each one is paired with the neighbour value on the side it touches
        ' when the calculseul form is filled, for example chiffre1g with chiffre2d.
        chiffre1g = 9
        chiffre1d = 1
        chiffre1b = 4

        ' Case one looks for a placed piece that triangle30_1 was dropped about 30 pixels to the
        ' right of. Names are built as triangleA_B with A from 1 to 61 and B in 2, 4 and 6, giving
        ' 183 names. The whole panel1.Controls collection is scanned once for each name.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In panel1.Controls


                    ' Matching by Name means only controls whose names fit this pattern are
                    ' tested. Other controls on panel1 are passed over.
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed. A piece also qualifies only if its
                        ' top is more than one triangle1_1 height above socle1's top, so pieces
                        ' lower than that are never snap targets in this first search.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives couleur1 = "coul12_4d". The length 12 simply
                            ' takes the rest of the name. couleur_triangle runs next and the test
                            ' below reads couleur, so this order must be kept.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' This is a tolerance window of plus or minus 10 pixels on both axes
                            ' around the spot 30 pixels right of ctrl. Example: ctrl at Left 200,
                            ' Top 100 and the piece dropped at Left 237, Top 95 gives 237 - 230 =
                            ' 7 and 95 - 100 = -5. Both are inside the window, so the piece
                            ' matches.
                            If triangle30_1.Top - ctrl.Top <= 10 And triangle30_1.Top - ctrl.Top >= -10 And triangle30_1.Left - (ctrl.Left + 30) <= 10 And triangle30_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' On the d key, only couleur values 2 or 4 accept a neighbour. Any
                                ' other value sends the piece back to triangle30_2's spot and ends
                                ' the handler before any form is opened or the counter changes.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage receives the same side key through chiffre, and
                                    ' chiffred is read right after it as the neighbour's value for
                                    ' this side. The call must come before that read.
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' Snapping sets the exact offset, so the exact-equality tests
                                    ' below against Left + 30 and Top + 53 can line up to the
                                    ' pixel. Disabling marks the piece as placed, in the same way
                                    ' as the pieces it was tested against.
                                    triangle30_1.Top = ctrl.Top
                                    triangle30_1.Left = ctrl.Left + 30
                                    triangle30_1.Enabled = False

                                    ' The scan does not stop after a match. A later name that also
                                    ' falls inside the window moves the piece again and replaces
                                    ' chiffre2d.
                                    trg1 = 1
                                Else
                                    ' This is a refused drop: the piece returns to where
                                    ' triangle30_2 sits, and nothing else in this release runs.
                                    triangle30_1.Top = triangle30_2.Top
                                    triangle30_1.Left = triangle30_2.Left

                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' Case one, second side: a placed piece whose Left is exactly 30 more than the snapped
        ' piece's, on the same Top, read through its g key. Exact equality is used here, unlike
        ' the window above, so a piece even one pixel off is not a neighbour.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' This search and the below-side search have no socle1 height filter,
                            ' so neighbours at any height qualify.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                If triangle30_1.Left + 30 = ctrl2.Left And triangle30_1.Top = ctrl2.Top Then

                                    ' The g key accepts couleur 3 or 4. A mismatch undoes the
                                    ' whole drop, position and Enabled, even though the first side
                                    ' already matched. The handler then ends with no form and no
                                    ' change to the counter.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' This value becomes the second row of the form, paired
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle30_1.Top = triangle30_2.Top
                                        triangle30_1.Left = triangle30_2.Left
                                        triangle30_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Case one, third side: a placed piece exactly 53 pixels lower at the same Left, read
        ' through its h key. 53 is the vertical step used by every up-down test in this handler,
        ' as 30 is for left-right.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In panel1.Controls


                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()

                                If triangle30_1.Top + 53 = ctrl3.Top And triangle30_1.Left = ctrl3.Left Then
                                    ' The h key accepts couleur 1 or 4. Value 4 is the only one
                                    ' accepted by the d, g and h tests alike.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()

                                        ' This value feeds the third row, paired with chiffre1b.
                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else
                                        triangle30_1.Top = triangle30_2.Top
                                        triangle30_1.Left = triangle30_2.Left
                                        triangle30_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check. Names ending in _1, _3 or _5 form the odd set that the searches above
        ' never examine. If any disabled one sits at exactly the piece's position, the drop is
        ' undone. The name test skips triangle30_1 itself, which matches the pattern as 30_1 and,
        ' once disabled by the snap, would otherwise always match its own position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle30_1.Top = ctrl4.Top And triangle30_1.Left = ctrl4.Left And ctrl4.Name <> "triangle30_1" Then

                                triangle30_1.Enabled = True

                                triangle30_1.Top = triangle30_2.Top
                                triangle30_1.Left = triangle30_2.Left

                                triangle30_1.Enabled = True

                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' The exercise is built only after all side searches and the overlap check have passed.
        ' Show is not modal, so the handler keeps running and fills the fields while the new form
        ' is already visible.
        If trg1 = 1 Then
            ' The local variable has the same name as its type. Each successful drop creates a
            ' separate instance.
            Dim calculseul As New calculseul

            calculseul.Show()

            ' operation picks the sign: 1 gives +, 2 gives -, 3 gives x, 4 gives :. For - and :
            ' the greater value by the > test goes first, so chiffre2d = 5 against chiffre1g = 9
            ' reads 9 - 5. On a tie, the Else branch puts chiffre1g first. A value outside 1 to 4
            ' leaves this row unfilled here.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Because Rnd returns at least 0 and less
                ' than 1, Int(Rnd() * 2 + 1) yields 1 or 2. The operands of x therefore appear in
                ' either order with equal chance.
                Randomize()
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If

            ' The second row is filled only when a second neighbour was found. It uses the same
            ' ordering rules, pairing chiffre3g with chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If

            ' The third row is filled only when the lower neighbour matched. It pairs chiffre4h
            ' with chiffre1b under the same rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4h
                    calculseul.chiffre6.Text = chiffre1b
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If


            ' A row with no neighbour shows "/" in both operands and in its result field. That
            ' field is disabled, so it cannot be edited.
            If trd1 = 0 Then

                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"

                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then

                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"

                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If

            ' total is disabled only when both extra rows are empty, that is when the piece
            ' touched a single neighbour.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, nombrechiffre followed by " x" is written into m1 and m2
            ' unconditionally. It goes into m3 to m6 only when the matching row was filled.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Case two is tried only when case one snapped nothing, since every refusal in case one
        ' has already left the handler. Here triangle30_1 was dropped about 30 pixels to the left
        ' of a placed piece, which must accept through its g key.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' This is the same plus or minus 10 window, now centred on
                                ' ctrl.Left - 30. Example: ctrl at Left 200 and the piece at Left
                                ' 165 gives 165 - 170 = -5, which is inside. Top must also be
                                ' within 10 of ctrl.Top.
                                If triangle30_1.Top - ctrl.Top <= 10 And triangle30_1.Top - ctrl.Top >= -10 And triangle30_1.Left - (ctrl.Left - 30) <= 10 And triangle30_1.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()

                                        ' This value becomes the first row, paired with chiffre1d
                                        ' because the neighbour touches this piece's right side.
                                        chiffre2g = chiffreg

                                        triangle30_1.Top = ctrl.Top
                                        triangle30_1.Left = ctrl.Left - 30
                                        triangle30_1.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only in this case. Cases one and
                                        ' three leave it unchanged.
                                        gauche = 1

                                    Else
                                        triangle30_1.Top = triangle30_2.Top
                                        triangle30_1.Left = triangle30_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Case two, other side: a piece exactly 30 pixels further left on the same row, read
            ' through its d key with couleur 2 or 4. A match stores chiffre3d; a mismatch undoes
            ' the drop and ends the handler.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle30_1.Left - 30 = ctrl2.Left And triangle30_1.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle30_1.Top = triangle30_2.Top
                                            triangle30_1.Left = triangle30_2.Left
                                            triangle30_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The below-side test is the same as in case one: exactly 53 pixels lower at the same
            ' Left, h key, couleur 1 or 4. A match sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()

                                    If triangle30_1.Top + 53 = ctrl3.Top And triangle30_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()

                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else
                                            triangle30_1.Top = triangle30_2.Top
                                            triangle30_1.Left = triangle30_2.Left
                                            triangle30_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap check against the odd-numbered names, run after case two's
            ' searches and before any form is opened.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In panel1.Controls


                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle30_1.Top = ctrl4.Top And triangle30_1.Left = ctrl4.Left And ctrl4.Name <> "triangle30_1" Then

                                    triangle30_1.Enabled = True

                                    triangle30_1.Top = triangle30_2.Top
                                    triangle30_1.Left = triangle30_2.Left

                                    triangle30_1.Enabled = True

                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next


            ' Form filling mirrors case one with the sides swapped. The first row puts chiffre2g
            ' against chiffre1d, and the second row puts chiffre3d against chiffre1g.
            If trg2 = 1 Then
                Dim calculseul As New calculseul

                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If

                ' The second row follows the same ordering and random rules as the first, and is
                ' skipped when trd2 is 0.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then

                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If

                ' Empty rows get the same "/" treatment as in case one, driven by trd2 and trh2.
                If trd2 = 0 Then

                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"

                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"

                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                ' The m labels are filled by the same rule as in case one, keyed on this case's
                ' flags.
                If chiffremultiple = 1 Then

                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If

        End If

        ' Case three is reached only when neither horizontal case snapped. Here triangle30_1 was
        ' dropped about 53 pixels above a placed piece, which must accept through its h key with
        ' couleur 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The test uses Top - ctrl.Top + 53, so the window is centred on
                                ' Top = ctrl.Top - 53. Example: ctrl at Top 300 and the piece at
                                ' Top 250 gives 250 - 300 + 53 = 3, which is inside plus or minus
                                ' 10. Left must also be within 10 of ctrl.Left.
                                If triangle30_1.Top - ctrl.Top + 53 <= 10 And triangle30_1.Top - ctrl.Top + 53 >= -10 And triangle30_1.Left - ctrl.Left <= 10 And triangle30_1.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()

                                        chiffre2h = chiffreh

                                        ' The piece snaps to exactly 53 pixels above ctrl, with
                                        ' the same Left.
                                        triangle30_1.Top = ctrl.Top - 53
                                        triangle30_1.Left = ctrl.Left
                                        triangle30_1.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle30_1.Top = triangle30_2.Top
                                        triangle30_1.Left = triangle30_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Side neighbours for case three are searched next. First comes a piece exactly 30
            ' pixels to the left, read through its d key. Then, in the next loop, a piece exactly
            ' 30 pixels to the right is read through its g key. Either match sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle30_1.Left - 30 = ctrl2.Left And triangle30_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()

                                            ' chiffre3d feeds the second row, paired with
                                            ' chiffre1g.
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle30_1.Top = triangle30_2.Top
                                            triangle30_1.Left = triangle30_2.Left
                                            triangle30_1.Enabled = True

                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle30_1.Left + 30 = ctrl3.Left And triangle30_1.Top = ctrl3.Top Then
                                        ' As elsewhere, the g key accepts couleur 3 or 4. Any
                                        ' other value undoes the drop, restores Enabled and ends
                                        ' the handler.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()

                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else
                                            triangle30_1.Top = triangle30_2.Top
                                            triangle30_1.Left = triangle30_2.Left
                                            triangle30_1.Enabled = True

                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check runs once more, here after case three's side searches.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle30_1.Top = ctrl4.Top And triangle30_1.Left = ctrl4.Left And ctrl4.Name <> "triangle30_1" Then

                                    triangle30_1.Enabled = True

                                    triangle30_1.Top = triangle30_2.Top
                                    triangle30_1.Left = triangle30_2.Left

                                    triangle30_1.Enabled = True

                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Case three's first row pairs chiffre2h from the piece below with chiffre1b. The
            ' ordering and random rules are the same as in the other cases.
            If trg3 = 1 Then

                Dim calculseul As New calculseul

                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2h
                    calculseul.chiffre2.Text = chiffre1b
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = ":"
                End If

                ' When trd3 is set, the second row uses chiffre3d against chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If

                ' Empty rows are handled as in the other cases, keyed on trd3 and trh3.
                If trd3 = 0 Then

                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"

                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then

                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"

                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                ' The m labels follow the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then

                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If

        End If

        ' A successful snap in any case adds one to compteurtriangle, and the new count is shown
        ' in compteur. Refused drops have already left through Exit Sub and never reach this
        ' point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' If no case found a candidate within range, the piece goes back to triangle30_2's spot.
        ' Enabled is not touched because no snap happened.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle30_1.Top = triangle30_2.Top
            triangle30_1.Left = triangle30_2.Left
        End If
    End Sub

End Class
