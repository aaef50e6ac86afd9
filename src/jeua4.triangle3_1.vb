' Decides whether the triangle3_1 piece may stay where it was released on Panel1, and if it stays,
' builds an arithmetic exercise from it. The piece is tried against placed, disabled even-suffix
' triangles in up to three ways in turn: to the right of one, to the left of one, then above one.
' Each snap is kept only when the colour code that couleur_triangle leaves in couleur fits the
' touching side. Once the piece is anchored, the other side slot and the lower slot are checked
' for exact neighbours. A clash with an odd-suffix piece sends it back to triangle3_2's spot. A
' kept placement opens a calculseul form with one to three operand rows, pairing this piece's
' numbers with the neighbours' numbers from chiffrage, and increases the placement counter;
' everything passes through shared fields such as couleur1, couleur, chiffre, operation and the tr
' flags.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle3_1. Every Exit Sub below skips both the
    ''' calculseul form and the counter update at the end, so an early exit leaves no trace beyond
    ''' the piece's position and Enabled state.
    ''' </summary>
    Private Sub triangle3_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_1.MouseUpEvent
        ' Button 2 is the right button. It swaps this piece for its other orientation, triangle3_2,
        ' and the placement checks below do not run for triangle3_1.
        If e.button = 2 Then
            ' Hiding this control and raising triangle3_2 to the front makes the other orientation
            ' the visible piece the user can grab next.
            triangle3_1.Visible = False
            triangle3_2.Visible = True
            triangle3_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag; a release with any button other than 1 or 2
        ' still runs every placement check below with _mouseDown left as it was.
        If e.button = 1 Then _mouseDown = False

        '......triangle3_1....................................................
        trg1 = 0
        ' All nine flags are reset on each release. trg1, trg2 and trg3 record which anchoring
        ' held (right of, left of, above a placed triangle), and trdN and trhN record a matched
        ' side and lower neighbour for anchoring N; the form-filling blocks read them to decide
        ' which rows to show.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own numbers for its g, d and b sides. Each is paired with the number of the
        ' neighbour touching that side: chiffre1g with a d side, chiffre1d with a g side,
        ' chiffre1b with an h side. Example: anchored right of a neighbour whose d number is 3
        ' under operation 1, row 1 reads 3 + 7.
        chiffre1g = 7
        chiffre1d = 6
        chiffre1b = 1
        ' First attempt: snap the piece so it sits 30 pixels right of a placed even-suffix
        ' triangle. A name is built for each a from 1 to 61 and each suffix 2, 4 and 6, and each
        ' name is looked up by scanning all of Panel1.Controls, so the panel is scanned 183 times
        ' in this loop alone.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed, and only those whose top lies
                        ' above socle1's top minus one piece height. Mid(triangle, 9, 12) drops
                        ' the eight letters of "triangle", so triangle12_4 gives couleur1 =
                        ' coul12_4d.
                        If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle hands its answer back through couleur, so it must
                            ' run before the colour test. It runs for every placed candidate, not
                            ' only for the one within reach.
                            couleur_triangle()
                        ' The snap window is ±10 pixels on each axis around (ctrl.Left + 30,
                        ' ctrl.Top). Example: ctrl at Left 100, Top 200 and the piece dropped at
                        ' Left 137, Top 205 give differences of 7 and 5, both inside, so the piece
                        ' moves to Left 130, Top 200.
                        If triangle3_1.Top - ctrl.Top <= 10 And triangle3_1.Top - ctrl.Top >= -10 And triangle3_1.Left - (ctrl.Left + 30) <= 10 And triangle3_1.Left - (ctrl.Left + 30) >= -10 Then
                            ' Colour 3 or 4 accepts this d side. The g-side tests take 2 or 4 and
                            ' the h-side tests take 1 or 4, so 4 passes every side check.
                            If couleur = 3 Or couleur = 4 Then
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                ' chiffrage works from the name in chiffre, and its number is read
                                ' back from chiffred. That number becomes the neighbour operand of
                                ' row 1.
                                chiffrage()
                                chiffre2d = chiffred
                                triangle3_1.Top = ctrl.Top
                                triangle3_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same state the Not
                                    ' Enabled tests look for on the other triangles.
                                    triangle3_1.Enabled = False
                                    trg1 = 1
                            Else
                                ' A wrong colour within reach sends the piece to the position of
                                ' triangle3_2, its other orientation, and ends the handler before
                                ' any form is opened.
                                triangle3_1.Top = triangle3_2.Top
                                triangle3_1.Left = triangle3_2.Left
                            Exit Sub
                            End If
                        End If
                        End If
                    End If
                Next
            Next
        Next

        ' Right-neighbour check. After the snap the piece's position was copied from a placed
        ' triangle, so a neighbour on the same row sits exactly 30 pixels further right and plain
        ' equality is enough. That neighbour must show colour 2 or 4 on its g side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle3_1.Left + 30 = ctrl2.Left And triangle3_1.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with chiffre1d in row 2 of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' By now the snap has disabled the piece, so it is
                                        ' re-enabled as well as moved back, letting it be dragged
                                        ' again.
                                        triangle3_1.Top = triangle3_2.Top
                                        triangle3_1.Left = triangle3_2.Left
                                        triangle3_1.Enabled = True
                                    Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Lower-neighbour check: a placed even triangle exactly 53 pixels lower in the same column
        ' must show colour 1 or 4 on its h side. Its number becomes chiffre4h for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle3_1.Top + 53 = ctrl3.Top And triangle3_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle3_1.Top = triangle3_2.Top
                                        triangle3_1.Left = triangle3_2.Left
                                        triangle3_1.Enabled = True
                                    Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard over odd-suffix pieces. If a placed one sits at exactly this piece's
        ' position, the drop is undone and the neighbour flags just set are discarded. The name
        ' test excludes triangle3_1 itself, because the snap just disabled it at that very spot.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            ' Both coordinates must be equal; a piece one pixel off is not treated
                            ' as overlapping.
                            If triangle3_1.Top = ctrl4.Top And triangle3_1.Left = ctrl4.Left And ctrl4.Name <> "triangle3_1" Then
                                triangle3_1.Enabled = True
                                triangle3_1.Top = triangle3_2.Top
                                triangle3_1.Left = triangle3_2.Left
                                triangle3_1.Enabled = True
                                ' Leaving here means no form and no counter change for this drop.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Anchored right of a neighbour. A calculseul form is opened, and each row gets an operand
        ' pair and a sign chosen by operation: 1 gives +, 2 gives -, 3 gives x and 4 gives ":".
        ' Values greater than 4 leave row 1 unfilled.
        If trg1 = 1 Then
            Dim o As New calculseul
            o.Show()
            If operation = 1 Then
                o.chiffre1.Text = chiffre2d
                o.chiffre2.Text = chiffre1g
                o.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first so the difference is not negative.
                ' Example: chiffre2d 3 against chiffre1g 7 fails the test, so the row reads 7 - 3.
                ' Equal values take the Else branch, which gives the same row.
                If chiffre2d > chiffre1g Then
                    o.chiffre1.Text = chiffre2d
                    o.chiffre2.Text = chiffre1g
                Else
                    o.chiffre1.Text = chiffre1g
                    o.chiffre2.Text = chiffre2d
                End If
                o.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with equal odds. Example: Rnd 0.7 gives 2.4, so mul is 2 and chiffre1g goes
                ' first. Randomize reseeds from the system timer on each call.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    o.chiffre1.Text = chiffre2d
                    o.chiffre2.Text = chiffre1g
                Else
                    o.chiffre1.Text = chiffre1g
                    o.chiffre2.Text = chiffre2d
                End If
                o.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    o.chiffre1.Text = chiffre2d
                    o.chiffre2.Text = chiffre1g
                Else
                    o.chiffre1.Text = chiffre1g
                    o.chiffre2.Text = chiffre2d
                End If
                o.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right neighbour matched: its g number against this
            ' piece's d number, under the same operator rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    o.chiffre3.Text = chiffre3g
                    o.chiffre4.Text = chiffre1d
                    o.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        o.chiffre3.Text = chiffre3g
                        o.chiffre4.Text = chiffre1d
                    Else
                        o.chiffre3.Text = chiffre1d
                        o.chiffre4.Text = chiffre3g
                    End If
                    o.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own mul, so the rows of one form can come out in
                    ' different orders for multiplication.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        o.chiffre3.Text = chiffre3g
                        o.chiffre4.Text = chiffre1d
                    Else
                        o.chiffre3.Text = chiffre1d
                        o.chiffre4.Text = chiffre3g
                    End If
                    o.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        o.chiffre3.Text = chiffre3g
                        o.chiffre4.Text = chiffre1d
                    Else
                        o.chiffre3.Text = chiffre1d
                        o.chiffre4.Text = chiffre3g
                    End If
                    o.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when the lower neighbour matched: its h number against this
            ' piece's b number.
            If trh1 = 1 Then
                If operation = 1 Then
                    o.chiffre5.Text = chiffre4h
                    o.chiffre6.Text = chiffre1b
                    o.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        o.chiffre5.Text = chiffre4h
                        o.chiffre6.Text = chiffre1b
                    Else
                        o.chiffre5.Text = chiffre1b
                        o.chiffre6.Text = chiffre4h
                    End If
                    o.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        o.chiffre5.Text = chiffre4h
                        o.chiffre6.Text = chiffre1b
                    Else
                        o.chiffre5.Text = chiffre1b
                        o.chiffre6.Text = chiffre4h
                    End If
                    o.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        o.chiffre5.Text = chiffre4h
                        o.chiffre6.Text = chiffre1b
                    Else
                        o.chiffre5.Text = chiffre1b
                        o.chiffre6.Text = chiffre4h
                    End If
                    o.signe3.Text = ":"
                End If
            End If

            ' A row whose neighbour was not found shows "/" in every field, and its result box is
            ' disabled so nothing can be entered there.
            If trd1 = 0 Then
                o.chiffre3.Text = "/"
                o.chiffre4.Text = "/"
                o.resultat2.Text = "/"
                o.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                o.chiffre5.Text = "/"
                o.chiffre6.Text = "/"
                o.resultat3.Text = "/"
                o.resultat3.Enabled = False
            End If
            ' With only row 1 present the total box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                o.total.Text = "/"
                o.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand gets a multiplier prefix taken from
            ' nombrechiffre; for example, a nombrechiffre of 5 gives "5 x". The prefixes for rows
            ' 2 and 3 are set only when those rows are filled.
            If chiffremultiple = 1 Then
                o.m1.Text = nombrechiffre & " x"
                o.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    o.m3.Text = nombrechiffre & " x"
                    o.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    o.m5.Text = nombrechiffre & " x"
                    o.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, run only when the first found no anchor: snap the piece 30 pixels left
        ' of a placed even triangle. That triangle's g side must show colour 2 or 4, and its
        ' number pairs with chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                            ' The window is ±10 pixels around (ctrl.Left - 30, ctrl.Top). Example:
                            ' ctrl at Left 100 and the piece dropped at Left 64 give 64 - 70 = -6,
                            ' which is inside.
                            If triangle3_1.Top - ctrl.Top <= 10 And triangle3_1.Top - ctrl.Top >= -10 And triangle3_1.Left - (ctrl.Left - 30) <= 10 And triangle3_1.Left - (ctrl.Left - 30) >= -10 Then
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                    chiffrage()
                                    chiffre2g = chiffreg
                                    triangle3_1.Top = ctrl.Top
                                    triangle3_1.Left = ctrl.Left - 30
                                        triangle3_1.Enabled = False
                                        trg2 = 1
                                        ' gauche records that the piece was anchored on its right
                                        ' side; nothing in this handler reads it.
                                        gauche = 1
                                Else
                                    triangle3_1.Top = triangle3_2.Top
                                    triangle3_1.Left = triangle3_2.Left
                                Exit Sub
                                End If
                            End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the anchor on the piece's right, the side neighbour is looked for 30 pixels to
            ' the left. It must match on its d side with colour 3 or 4, and its number pairs with
            ' chiffre1g in row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle3_1.Left - 30 = ctrl2.Left And triangle3_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle3_1.Top = triangle3_2.Top
                                            triangle3_1.Left = triangle3_2.Left
                                            triangle3_1.Enabled = True
                                        Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower-neighbour check is the same as in the first attempt, but it records its
            ' result in trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle3_1.Top + 53 = ctrl3.Top And triangle3_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle3_1.Top = triangle3_2.Top
                                            triangle3_1.Left = triangle3_2.Left
                                            triangle3_1.Enabled = True
                                        Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same exact-position overlap guard, now for the left-anchored placement.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle3_1.Top = ctrl4.Top And triangle3_1.Left = ctrl4.Left And ctrl4.Name <> "triangle3_1" Then
                                    triangle3_1.Enabled = True
                                    triangle3_1.Top = triangle3_2.Top
                                    triangle3_1.Left = triangle3_2.Left
                                    triangle3_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form p mirrors form o with the sides swapped. Row 1 is chiffre2g against chiffre1d,
            ' row 2 is chiffre3d against chiffre1g, and row 3 is the lower neighbour against
            ' chiffre1b.
            If trg2 = 1 Then
                Dim p As New calculseul
                p.Show()
                If operation = 1 Then
                    p.chiffre1.Text = chiffre2g
                    p.chiffre2.Text = chiffre1d
                    p.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        p.chiffre1.Text = chiffre2g
                        p.chiffre2.Text = chiffre1d
                    Else
                        p.chiffre1.Text = chiffre1d
                        p.chiffre2.Text = chiffre2g
                    End If
                    p.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        p.chiffre1.Text = chiffre2g
                        p.chiffre2.Text = chiffre1d
                    Else
                        p.chiffre1.Text = chiffre1d
                        p.chiffre2.Text = chiffre2g
                    End If
                    p.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        p.chiffre1.Text = chiffre2g
                        p.chiffre2.Text = chiffre1d
                    Else
                        p.chiffre1.Text = chiffre1d
                        p.chiffre2.Text = chiffre2g
                    End If
                    p.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        p.chiffre3.Text = chiffre3d
                        p.chiffre4.Text = chiffre1g
                        p.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            p.chiffre3.Text = chiffre3d
                            p.chiffre4.Text = chiffre1g
                        Else
                            p.chiffre3.Text = chiffre1g
                            p.chiffre4.Text = chiffre3d
                        End If
                        p.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            p.chiffre3.Text = chiffre3d
                            p.chiffre4.Text = chiffre1g
                        Else
                            p.chiffre3.Text = chiffre1g
                            p.chiffre4.Text = chiffre3d
                        End If
                        p.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            p.chiffre3.Text = chiffre3d
                            p.chiffre4.Text = chiffre1g
                        Else
                            p.chiffre3.Text = chiffre1g
                            p.chiffre4.Text = chiffre3d
                        End If
                        p.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        p.chiffre5.Text = chiffre4h
                        p.chiffre6.Text = chiffre1b
                        p.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            p.chiffre5.Text = chiffre4h
                            p.chiffre6.Text = chiffre1b
                        Else
                            p.chiffre5.Text = chiffre1b
                            p.chiffre6.Text = chiffre4h
                        End If
                        p.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            p.chiffre5.Text = chiffre4h
                            p.chiffre6.Text = chiffre1b
                        Else
                            p.chiffre5.Text = chiffre1b
                            p.chiffre6.Text = chiffre4h
                        End If
                        p.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            p.chiffre5.Text = chiffre4h
                            p.chiffre6.Text = chiffre1b
                        Else
                            p.chiffre5.Text = chiffre1b
                            p.chiffre6.Text = chiffre4h
                        End If
                        p.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour are blanked and locked exactly as in form o.
                If trd2 = 0 Then
                    p.chiffre3.Text = "/"
                    p.chiffre4.Text = "/"
                    p.resultat2.Text = "/"
                    p.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    p.chiffre5.Text = "/"
                    p.chiffre6.Text = "/"
                    p.resultat3.Text = "/"
                    p.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    p.total.Text = "/"
                    p.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    p.m1.Text = nombrechiffre & " x"
                    p.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        p.m3.Text = nombrechiffre & " x"
                        p.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        p.m5.Text = nombrechiffre & " x"
                        p.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, run only when neither side anchor held: snap the piece 53 pixels above a
        ' placed even triangle in the same column. That triangle's h side must show colour 1 or 4,
        ' and its number pairs with chiffre1b in row 1.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                            ' Adding 53 moves the target, so the window is ±10 pixels around
                            ' (ctrl.Left, ctrl.Top - 53). Example: ctrl at Top 300 and the piece
                            ' dropped at Top 250 give 250 - 300 + 53 = 3, which is inside.
                            If triangle3_1.Top - ctrl.Top + 53 <= 10 And triangle3_1.Top - ctrl.Top + 53 >= -10 And triangle3_1.Left - ctrl.Left <= 10 And triangle3_1.Left - ctrl.Left >= -10 Then
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                    chiffrage()
                                    chiffre2h = chiffreh
                                    triangle3_1.Top = ctrl.Top - 53
                                    triangle3_1.Left = ctrl.Left
                                        triangle3_1.Enabled = False
                                        trg3 = 1
                                Else
                                    triangle3_1.Top = triangle3_2.Top
                                    triangle3_1.Left = triangle3_2.Left
                                Exit Sub
                                End If
                            End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Side neighbour 30 pixels to the left: its d side must show colour 3 or 4, and its
            ' number goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle3_1.Left - 30 = ctrl2.Left And triangle3_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle3_1.Top = triangle3_2.Top
                                            triangle3_1.Left = triangle3_2.Left
                                            triangle3_1.Enabled = True
                                        Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Side neighbour 30 pixels to the right: its g side must show colour 2 or 4, and the
            ' value read lands in chiffre3g. Both side checks set the same trd3 flag.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle3_1.Left + 30 = ctrl3.Left And triangle3_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle3_1.Top = triangle3_2.Top
                                            triangle3_1.Left = triangle3_2.Left
                                            triangle3_1.Enabled = True
                                        Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same exact-position overlap guard for the above-anchored placement.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle3_1.Top = ctrl4.Top And triangle3_1.Left = ctrl4.Left And ctrl4.Name <> "triangle3_1" Then
                                    triangle3_1.Enabled = True
                                    triangle3_1.Top = triangle3_2.Top
                                    triangle3_1.Left = triangle3_2.Left
                                    triangle3_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In form q, row 1 pairs the lower triangle's h number with chiffre1b, and row 2 uses
            ' chiffre3d against chiffre1g whenever trd3 is set. Row 3 depends on trh3, which this
            ' attempt never sets.
            If trg3 = 1 Then
                Dim q As New calculseul
                q.Show()
                If operation = 1 Then
                    q.chiffre1.Text = chiffre2h
                    q.chiffre2.Text = chiffre1b
                    q.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        q.chiffre1.Text = chiffre2h
                        q.chiffre2.Text = chiffre1b
                    Else
                        q.chiffre1.Text = chiffre1b
                        q.chiffre2.Text = chiffre2h
                    End If
                    q.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        q.chiffre1.Text = chiffre2h
                        q.chiffre2.Text = chiffre1b
                    Else
                        q.chiffre1.Text = chiffre1b
                        q.chiffre2.Text = chiffre2h
                    End If
                    q.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        q.chiffre1.Text = chiffre2h
                        q.chiffre2.Text = chiffre1b
                    Else
                        q.chiffre1.Text = chiffre1b
                        q.chiffre2.Text = chiffre2h
                    End If
                    q.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        q.chiffre3.Text = chiffre3d
                        q.chiffre4.Text = chiffre1g
                        q.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            q.chiffre3.Text = chiffre3d
                            q.chiffre4.Text = chiffre1g
                        Else
                            q.chiffre3.Text = chiffre1g
                            q.chiffre4.Text = chiffre3d
                        End If
                        q.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            q.chiffre3.Text = chiffre3d
                            q.chiffre4.Text = chiffre1g
                        Else
                            q.chiffre3.Text = chiffre1g
                            q.chiffre4.Text = chiffre3d
                        End If
                        q.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            q.chiffre3.Text = chiffre3d
                            q.chiffre4.Text = chiffre1g
                        Else
                            q.chiffre3.Text = chiffre1g
                            q.chiffre4.Text = chiffre3d
                        End If
                        q.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        q.chiffre5.Text = chiffre4h
                        q.chiffre6.Text = chiffre1b
                        q.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            q.chiffre5.Text = chiffre4h
                            q.chiffre6.Text = chiffre1b
                        Else
                            q.chiffre5.Text = chiffre1b
                            q.chiffre6.Text = chiffre4h
                        End If
                        q.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            q.chiffre5.Text = chiffre4h
                            q.chiffre6.Text = chiffre1b
                        Else
                            q.chiffre5.Text = chiffre1b
                            q.chiffre6.Text = chiffre4h
                        End If
                        q.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            q.chiffre5.Text = chiffre4h
                            q.chiffre6.Text = chiffre1b
                        Else
                            q.chiffre5.Text = chiffre1b
                            q.chiffre6.Text = chiffre4h
                        End If
                        q.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are blanked and locked as in the other two forms.
                If trd3 = 0 Then
                    q.chiffre3.Text = "/"
                    q.chiffre4.Text = "/"
                    q.resultat2.Text = "/"
                    q.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    q.chiffre5.Text = "/"
                    q.chiffre6.Text = "/"
                    q.resultat3.Text = "/"
                    q.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    q.total.Text = "/"
                    q.total.Enabled = False
                End If

                ' The multiplier prefixes follow the same rule as in forms o and p.
                If chiffremultiple = 1 Then
                    q.m1.Text = nombrechiffre & " x"
                    q.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        q.m3.Text = nombrechiffre & " x"
                        q.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        q.m5.Text = nombrechiffre & " x"
                        q.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' No anchor held in any attempt, so the piece goes back to triangle3_2's position. The
        ' piece stays enabled, since only a successful snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle3_1.Top = triangle3_2.Top
            triangle3_1.Left = triangle3_2.Left
        End If
        ' Any kept anchoring counts as one placed piece, and the running total is shown in
        ' compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
