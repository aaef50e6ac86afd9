' Handles the mouse release of the draggable piece triangle55_3 on Panel1. It tries to snap the
' piece against a placed (disabled) piece with an even second index: first to that piece's right,
' then to its left, then above it, and it stops after the first attempt that snaps. After a snap
' it looks for more placed neighbours on the other sides and checks that no placed odd-index piece
' already sits on the spot. It then opens a calculseul form with one arithmetic row per touching
' side, pairing the piece's own numbers with the neighbours' numbers. Shared fields carry the
' state between steps: couleur1 and chiffre are set before couleur_triangle and chiffrage run, and
' couleur, chiffred, chiffreg and chiffreh are read right after. A rejected drop moves the piece
' back to the position of triangle55_2, and a drop that passes every check raises
' compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button holds the released button. The value 2 swaps pieces and ends the handler, and the
    ''' value 1 also clears _mouseDown. Any value other than 2 goes through the full placement logic
    ''' below.
    ''' </summary>
    Private Sub triangle55_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_3.MouseUpEvent
        ' There is one local form variable per placement attempt. At most one calculseul window is
        ' created per release, because the second attempt runs only when the first did not snap,
        ' and the third only when neither did.
        Dim resultat As calculseul
        Dim resultat2 As calculseul
        Dim resultat3 As calculseul

        ' Right button swaps the shown piece for triangle55_4. This is an early exit: nothing below
        ' runs for triangle55_3.
        If e.button = 2 Then
            triangle55_3.Visible = False
            triangle55_4.Visible = True
            triangle55_4.BringToFront()
            Exit Sub

        End If
        ' Only the left button clears _mouseDown. A release with any other button except 2 still
        ' runs the placement logic below without touching it.
        If e.button = 1 Then
            _mouseDown = False


        End If
        ' All nine flags start at 0 on every release. trg1, trg2 and trg3 record which placement
        ' attempt snapped. trd* and trh* record the extra neighbours found for that attempt. Later
        ' blocks test these flags to decide which attempt runs, which result rows are filled, and
        ' whether the counter rises.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own three numbers are fixed here: chiffre1g is 5, chiffre1d is 1 and
        ' chiffre1b is 8. Each result row pairs one of them with the number read from a
        ' neighbour's touching side. For example, a snap to the right in the first attempt pairs
        ' chiffre2d with chiffre1g.
        chiffre1g = 5
        chiffre1d = 1
        chiffre1b = 8

        ' First attempt: snap the piece to the right of a placed piece. a runs from 1 to 61 and b
        ' takes 2, 4 and 6, so only names with an even second index are tried. For example, a=12
        ' and b=4 give "triangle12_4". For each name the whole Panel1.Controls collection is
        ' walked, which makes 183 full passes.
        a = 1
        While a <= 61
            b = 2
            While b <= 6
                triangle = "triangle" & a & "_" & b
                ' ctrl, triangle, couleur and the loop counters are not declared in this method.
                ' They are shared state, and each scan below overwrites them.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. Their Top must also be
                        ' above socle1.Top minus the height of triangle1_1, which excludes any
                        ' piece lying within one piece height of socle1 or below it.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) skips the eight letters of "triangle" and keeps
                            ' the index part, so "triangle12_4" gives couleur1 = "coul12_4d".
                            ' couleur is tested right after couleur_triangle is called, so
                            ' couleur1 must be set before that call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' This is the snap window. The piece's Top must be within 10 px of
                            ' ctrl.Top, and its Left within 10 px of ctrl.Left + 30. Example: ctrl
                            ' at Left 200, Top 100 and a drop at Left 236, Top 95 give 236 - 230 =
                            ' 6 and 95 - 100 = -5. Both lie inside ±10, so the piece snaps to Left
                            ' 230, Top 100.
                            If triangle55_3.Top - ctrl.Top <= 10 And triangle55_3.Top - ctrl.Top >= -10 And triangle55_3.Left - (ctrl.Left + 30) <= 10 And triangle55_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side only couleur 2 or 4 is accepted. chiffre is set to
                                ' the same key before chiffrage is called, and chiffred is read
                                ' after it to become the neighbour's number in row 1.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece copies the exact coordinates derived from ctrl, so
                                    ' the neighbour scans below can use plain equality instead of
                                    ' a tolerance. Setting Enabled = False marks it as placed,
                                    ' which is the same test this handler applies to the other
                                    ' pieces.
                                    triangle55_3.Top = ctrl.Top
                                    triangle55_3.Left = ctrl.Left + 30
                                    triangle55_3.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle55_3.Top = triangle55_2.Top
                                    triangle55_3.Left = triangle55_2.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next ctrl
                b = b + 2

            End While
            a = a + 1

        End While

        ' The piece is now locked, so look for a second placed even-index piece exactly 30 px to
        ' its right on the same Top. This scan has no socle1 height filter, unlike the snap scan.
        If trg1 = 1 Then
            c = 1
            While c <= 61
                d = 2
                While d <= 6
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's "g" colour is read. Any couleur from 1 to 4
                                ' is accepted, and chiffreg becomes chiffre3g, which row 2 pairs
                                ' with chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle55_3.Left + 30 = ctrl2.Left And triangle55_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle55_3.Top = triangle55_2.Top
                                        triangle55_3.Left = triangle55_2.Left
                                        triangle55_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next ctrl2
                    d = d + 2
                End While
                c = c + 1
            End While
        End If



        ' This is the last neighbour check for the first attempt: a placed piece exactly 53 px
        ' below, with the same Left. For example, the piece at Top 100 matches a neighbour at Top
        ' 153. Its "h" colour must be 3 or 4, and chiffreh becomes chiffre4h for row 3, paired
        ' with chiffre1b.
        If trg1 = 1 Then

            f = 1
            While f <= 61
                g = 2
                While g <= 6

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle55_3.Top + 53 = ctrl3.Top And triangle55_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle55_3.Top = triangle55_2.Top
                                        triangle55_3.Left = triangle55_2.Left
                                        triangle55_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next ctrl3
                    g = g + 2
                End While
                f = f + 1
            End While
        End If

        ' The occupancy check runs whatever the outcome above. i takes 1, 3 and 5, so only
        ' odd-index names are tried. If a placed piece other than triangle55_3 sits at exactly the
        ' same Top and Left, the piece is re-enabled, returned to the position of triangle55_2,
        ' and the handler ends before any result form opens.
        h = 1
        While h <= 61
            i = 1
            While i <= 5
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test stops the piece from matching itself, because
                            ' triangle55_3 has an odd index and is disabled once it snaps.
                            If triangle55_3.Top = ctrl4.Top And triangle55_3.Left = ctrl4.Left And ctrl4.Name <> "triangle55_3" Then
                                triangle55_3.Enabled = True
                                triangle55_3.Top = triangle55_2.Top
                                triangle55_3.Left = triangle55_2.Left
                                triangle55_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next ctrl4
                i = i + 2
            End While
            h = h + 1

        End While

        ' This builds the result form for the first attempt. The form is shown first and its
        ' labels are filled afterwards. Timer2 is started and valide.Text is set to "1" on every
        ' snapped release.
        If trg1 = 1 Then
            resultat = New calculseul
            resultat.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign and the order of the two numbers in row 1. With 1, the
            ' numbers are added with the neighbour's number first. With 2 and 4, the larger number
            ' comes first. With 3, they are multiplied in random order. Any other value leaves
            ' these three labels untouched here.
            If operation = 1 Then
                resultat.chiffre1.Text = chiffre2d
                resultat.chiffre2.Text = chiffre1g
                resultat.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' With single-digit values, chiffre2d = 3 against chiffre1g = 5 fails this test,
                ' so the row reads 5 - 3 and the larger number is shown first.
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int yields 1
                ' or 2 with equal chance. For example, Rnd() = 0.7 gives Int(2.4) = 2, which puts
                ' chiffre1g first. Randomize reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If

                resultat.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction, compared with the
                ' same > test on the two values.
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right-hand neighbour was found. It pairs chiffre3g with
            ' chiffre1d under the same sign and ordering rules as row 1, including a fresh random
            ' draw for multiplication.
            If trd1 = 1 Then
                If operation = 1 Then
                    resultat.chiffre3.Text = chiffre3g
                    resultat.chiffre4.Text = chiffre1d
                    resultat.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the number from the piece below, chiffre4h, with chiffre1b, and only
            ' when that neighbour was found.
            If trh1 = 1 Then
                If operation = 1 Then
                    resultat.chiffre5.Text = chiffre4h
                    resultat.chiffre6.Text = chiffre1b
                    resultat.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                    Else
                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h
                    End If
                    resultat.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                    Else
                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h
                    End If
                    resultat.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                    Else
                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h
                    End If
                    resultat.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows "/" in both operands and in its answer control, and
            ' that control is disabled. resultat.resultat2 and resultat.resultat3 are controls on
            ' the calculseul form, not the local variables with the same names.
            If trd1 = 0 Then
                resultat.chiffre3.Text = "/"
                resultat.chiffre4.Text = "/"
                resultat.resultat2.Text = "/"
                resultat.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                resultat.chiffre5.Text = "/"
                resultat.chiffre6.Text = "/"
                resultat.resultat3.Text = "/"
                resultat.resultat3.Enabled = False
            End If

            ' When rows 2 and 3 are both unused, only row 1 remains, and total is marked "/" and
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                resultat.total.Text = "/"
                resultat.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each used row gets nombrechiffre followed by " x" in its
            ' two m labels. For example, nombrechiffre = 10 gives "10 x". Rows without a neighbour
            ' do not get this text.
            If chiffremultiple = 1 Then
                resultat.m1.Text = nombrechiffre & " x"
                resultat.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resultat.m3.Text = nombrechiffre & " x"
                    resultat.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resultat.m5.Text = nombrechiffre & " x"
                    resultat.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, tried only when the first did not snap. It repeats the same even-index
        ' scan, but the piece must lie about 30 px to the left of a placed piece (Left ≈ ctrl.Left
        ' - 30). The neighbour's "g" colour decides: values 1 to 4 are accepted, and chiffreg
        ' becomes chiffre2g.
        If trg1 = 0 Then
            a = 1
            While a <= 61
                b = 2
                While b <= 6
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: ctrl at Left 200, Top 100 and a drop at Left 165, Top
                                ' 104 give 165 - 170 = -5 and 104 - 100 = 4. Both lie inside ±10,
                                ' so the piece snaps to Left 170, Top 100.
                                If triangle55_3.Top - ctrl.Top <= 10 And triangle55_3.Top - ctrl.Top >= -10 And triangle55_3.Left - (ctrl.Left - 30) <= 10 And triangle55_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle55_3.Top = ctrl.Top
                                        triangle55_3.Left = ctrl.Left - 30
                                        triangle55_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and nothing in
                                        ' this handler reads it.
                                        gauche = 1
                                    Else
                                        triangle55_3.Top = triangle55_2.Top
                                        triangle55_3.Left = triangle55_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If

                    Next ctrl
                    b = b + 2

                End While
                a = a + 1

            End While
            ' After snapping to the left, the next neighbour is looked for further left: an exact
            ' match at Left - 30 on the same Top. Its "d" colour must be 2 or 4, and chiffred
            ' gives chiffre3d for row 2.
            If trg2 = 1 Then
                c = 1
                While c <= 61
                    d = 2
                    While d <= 6
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Exact equality works here because the snap copied ctrl.Left
                                    ' - 30 into the piece's Left.
                                    If triangle55_3.Left - 30 = ctrl2.Left And triangle55_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle55_3.Top = triangle55_2.Top
                                            triangle55_3.Left = triangle55_2.Left
                                            triangle55_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next ctrl2
                        d = d + 2
                    End While
                    c = c + 1
                End While


            End If
            ' This below-neighbour check is the same as in the first attempt: Top + 53 and the
            ' same Left, an "h" colour of 3 or 4, and chiffre4h for row 3.
            If trg2 = 1 Then

                f = 1
                While f <= 61
                    g = 2
                    While g <= 6

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle55_3.Top + 53 = ctrl3.Top And triangle55_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle55_3.Top = triangle55_2.Top
                                            triangle55_3.Left = triangle55_2.Left
                                            triangle55_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next ctrl3
                        g = g + 2
                    End While
                    f = f + 1
                End While
            End If
            ' This is the same occupancy check over odd-index names. If this attempt did not snap,
            ' it compares against the position where the piece was dropped.
            h = 1
            While h <= 61
                i = 1
                While i <= 5
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle55_3.Top = ctrl4.Top And triangle55_3.Left = ctrl4.Left And ctrl4.Name <> "triangle55_3" Then
                                    triangle55_3.Enabled = True
                                    triangle55_3.Top = triangle55_2.Top
                                    triangle55_3.Left = triangle55_2.Left
                                    triangle55_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next ctrl4
                    i = i + 2
                End While
                h = h + 1

            End While
            ' This builds the result form for the second attempt. The pairings mirror the first
            ' attempt: row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with chiffre1g,
            ' and row 3 again pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                resultat2 = New calculseul
                resultat2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    resultat2.chiffre1.Text = chiffre2g
                    resultat2.chiffre2.Text = chiffre1d
                    resultat2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With single digits, chiffre2g = 7 against chiffre1d = 1 passes this test, so
                    ' the row reads 7 - 1.
                    If chiffre2g > chiffre1d Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If
                    resultat2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' The same 1-or-2 draw as in the first form decides which operand is shown
                    ' first for multiplication.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If
                    resultat2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If

                    resultat2.signe1.Text = ":"
                End If

                ' Row 2 of this form depends only on trd2, which the left-neighbour scan sets.
                If trd2 = 1 Then
                    If operation = 1 Then
                        resultat2.chiffre3.Text = chiffre3d
                        resultat2.chiffre4.Text = chiffre1g
                        resultat2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        resultat2.chiffre5.Text = chiffre4h
                        resultat2.chiffre6.Text = chiffre1b
                        resultat2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultat2.chiffre5.Text = chiffre4h
                            resultat2.chiffre6.Text = chiffre1b
                        Else
                            resultat2.chiffre5.Text = chiffre1b
                            resultat2.chiffre6.Text = chiffre4h
                        End If
                        resultat2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat2.chiffre5.Text = chiffre4h
                            resultat2.chiffre6.Text = chiffre1b
                        Else
                            resultat2.chiffre5.Text = chiffre1b
                            resultat2.chiffre6.Text = chiffre4h
                        End If
                        resultat2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultat2.chiffre5.Text = chiffre4h
                            resultat2.chiffre6.Text = chiffre1b
                        Else
                            resultat2.chiffre5.Text = chiffre1b
                            resultat2.chiffre6.Text = chiffre4h
                        End If
                        resultat2.signe3.Text = ":"
                    End If
                End If
                ' As in the first form, an unused row gets "/" and a disabled answer control. Here
                ' resultat2.resultat2 is the form's row-2 control, not the local form variable.
                If trd2 = 0 Then
                    resultat2.chiffre3.Text = "/"
                    resultat2.chiffre4.Text = "/"
                    resultat2.resultat2.Text = "/"
                    resultat2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    resultat2.chiffre5.Text = "/"
                    resultat2.chiffre6.Text = "/"
                    resultat2.resultat3.Text = "/"
                    resultat2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    resultat2.total.Text = "/"
                    resultat2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    resultat2.m1.Text = nombrechiffre & " x"
                    resultat2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resultat2.m3.Text = nombrechiffre & " x"
                        resultat2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resultat2.m5.Text = nombrechiffre & " x"
                        resultat2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, only when neither side snap worked. The piece must sit about 53 px above
        ' a placed even-index piece, and the neighbour's "h" colour must be 3 or 4, with chiffreh
        ' becoming chiffre2h.
        If trg1 = 0 And trg2 = 0 Then
            a = 1
            While a <= 61
                b = 2
                While b <= 6
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' This test rewrites Top ≈ ctrl.Top - 53 as Top - ctrl.Top + 53
                                ' within ±10. For example, ctrl.Top 200 and a drop at Top 150 give
                                ' 150 - 200 + 53 = 3, so the piece snaps to Top 147 with ctrl's
                                ' Left.
                                If triangle55_3.Top - ctrl.Top + 53 <= 10 And triangle55_3.Top - ctrl.Top + 53 >= -10 And triangle55_3.Left - ctrl.Left <= 10 And triangle55_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle55_3.Top = ctrl.Top - 53
                                        triangle55_3.Left = ctrl.Left
                                        triangle55_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle55_3.Top = triangle55_2.Top
                                        triangle55_3.Left = triangle55_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If

                    Next ctrl
                    b = b + 2

                End While
                a = a + 1

            End While

            ' After this snap, look for a placed piece exactly 30 px to the left on the same Top.
            ' Its "d" colour must be 2 or 4, giving chiffre3d and setting trd3.
            If trg3 = 1 Then

                c = 1
                While c <= 61
                    d = 2
                    While d <= 6
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle55_3.Left - 30 = ctrl2.Left And triangle55_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle55_3.Top = triangle55_2.Top
                                            triangle55_3.Left = triangle55_2.Left
                                            triangle55_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next ctrl2
                        d = d + 2
                    End While
                    c = c + 1
                End While
            End If


            ' Then look for a placed piece exactly 30 px to the right on the same Top. Any "g"
            ' colour from 1 to 4 is accepted.
            If trg3 = 1 Then

                f = 1
                While f <= 61
                    g = 2
                    While g <= 6

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle55_3.Left + 30 = ctrl3.Left And triangle55_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle55_3.Top = triangle55_2.Top
                                            triangle55_3.Left = triangle55_2.Left
                                            triangle55_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next ctrl3
                        g = g + 2
                    End While
                    f = f + 1
                End While
            End If
            ' This is the third copy of the occupancy check. A match undoes the snap made above
            ' and ends the handler before the result form opens.
            h = 1
            While h <= 61
                i = 1
                While i <= 5
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle55_3.Top = ctrl4.Top And triangle55_3.Left = ctrl4.Left And ctrl4.Name <> "triangle55_3" Then
                                    triangle55_3.Enabled = True
                                    triangle55_3.Top = triangle55_2.Top
                                    triangle55_3.Left = triangle55_2.Left
                                    triangle55_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next ctrl4
                    i = i + 2
                End While
                h = h + 1

            End While

            ' This builds the result form for the third attempt. Row 1 pairs chiffre2h with
            ' chiffre1b.
            If trg3 = 1 Then
                resultat3 = New calculseul
                resultat3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    resultat3.chiffre1.Text = chiffre2h
                    resultat3.chiffre2.Text = chiffre1b
                    resultat3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With single digits, chiffre2h = 4 against chiffre1b = 8 fails this test, so
                    ' the row reads 8 - 4.
                    If chiffre2h > chiffre1b Then
                        resultat3.chiffre1.Text = chiffre2h
                        resultat3.chiffre2.Text = chiffre1b
                    Else
                        resultat3.chiffre1.Text = chiffre1b
                        resultat3.chiffre2.Text = chiffre2h
                    End If
                    resultat3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat3.chiffre1.Text = chiffre2h
                        resultat3.chiffre2.Text = chiffre1b
                    Else
                        resultat3.chiffre1.Text = chiffre1b
                        resultat3.chiffre2.Text = chiffre2h
                    End If
                    resultat3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        resultat3.chiffre1.Text = chiffre2h
                        resultat3.chiffre2.Text = chiffre1b
                    Else
                        resultat3.chiffre1.Text = chiffre1b
                        resultat3.chiffre2.Text = chiffre2h
                    End If
                    resultat3.signe1.Text = ":"
                End If

                ' Row 2 of this form shows chiffre3d against chiffre1g whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        resultat3.chiffre3.Text = chiffre3d
                        resultat3.chiffre4.Text = chiffre1g
                        resultat3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If
                        resultat3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If
                        resultat3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If
                        resultat3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        resultat3.chiffre5.Text = chiffre4h
                        resultat3.chiffre6.Text = chiffre1b
                        resultat3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultat3.chiffre5.Text = chiffre4h
                            resultat3.chiffre6.Text = chiffre1b
                        Else
                            resultat3.chiffre5.Text = chiffre1b
                            resultat3.chiffre6.Text = chiffre4h
                        End If
                        resultat3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat3.chiffre5.Text = chiffre4h
                            resultat3.chiffre6.Text = chiffre1b
                        Else
                            resultat3.chiffre5.Text = chiffre1b
                            resultat3.chiffre6.Text = chiffre4h
                        End If
                        resultat3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultat3.chiffre5.Text = chiffre4h
                            resultat3.chiffre6.Text = chiffre1b
                        Else
                            resultat3.chiffre5.Text = chiffre1b
                            resultat3.chiffre6.Text = chiffre4h
                        End If
                        resultat3.signe3.Text = ":"
                    End If

                End If
                ' Unused rows are marked "/" and disabled in the same way as in the other two
                ' result forms.
                If trd3 = 0 Then
                    resultat3.chiffre3.Text = "/"
                    resultat3.chiffre4.Text = "/"
                    resultat3.resultat2.Text = "/"
                    resultat3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resultat3.chiffre5.Text = "/"
                    resultat3.chiffre6.Text = "/"
                    resultat3.resultat3.Text = "/"
                    resultat3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    resultat3.total.Text = "/"
                    resultat3.total.Enabled = False
                End If

                ' The m labels follow the same chiffremultiple rule as the other two forms.
                If chiffremultiple = 1 Then
                    resultat3.m1.Text = nombrechiffre & " x"
                    resultat3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resultat3.m3.Text = nombrechiffre & " x"
                        resultat3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resultat3.m5.Text = nombrechiffre & " x"
                        resultat3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter rises once per release that snapped, whichever attempt succeeded. Rejected
        ' drops already left through Exit Sub and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' No attempt matched, so the piece returns to the position of triangle55_2. It was never
        ' disabled on this path, so Enabled needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle55_3.Top = triangle55_2.Top
            triangle55_3.Left = triangle55_2.Left

        End If
    End Sub
End Class
