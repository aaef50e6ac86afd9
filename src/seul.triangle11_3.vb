' Handles the mouse release on the piece triangle11_3 in Panel1: it tries to snap the piece next
' to a piece already placed, checks that the touching edges agree, and opens a calculseul form
' built from the numbers on those edges. Three placements are tried in turn, each only when the
' earlier ones found no anchor: to the right of a placed piece, to its left, then above it. After
' a snap, exactly aligned placed pieces at the far side and below are checked too. Every edge test
' goes through couleur1 and couleur around couleur_triangle(), and through chiffre and
' chiffred/chiffreg/chiffreh around chiffrage(), so each name must be assigned before its call. A
' failed edge test or a clash with a placed odd-numbered piece sends the piece back to
' triangle11_2's position and ends the handler; a success raises compteurtriangle and starts
' Timer2.
Imports AxTransPicture

Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' The trgN flags record which of the three placements succeeded, and trdN and trhN record
    ''' whether a side neighbour and a lower neighbour also matched for that placement; each group
    ''' of three feeds one calculseul form further down.
    ''' </summary>
    Private Sub triangle11_3_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle11_3.MouseUpEvent
        ' The right button hides this piece and brings triangle11_4 to the front. The placement
        ' search below does not run for triangle11_3.
        If e.button = 2 Then
            triangle11_3.Visible = False
            triangle11_4.Visible = True
            triangle11_4.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown; a button value other than 1 or 2 reaches the
        ' placement search with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on every release because they live outside this handler and
        ' are read by later tests; a 1 left over from an earlier drop would otherwise open a form
        ' with old numbers.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are triangle11_3's own edge numbers: 5 on the g side, 1 on the d side and 8 on the
        ' b side. Each one is paired in the forms with the number read from the touching edge of a
        ' neighbour.
        chiffre1g = 5
        chiffre1d = 1
        chiffre1b = 8

        ' First placement: the scan builds the names triangle1_2 to triangle61_6, using only even
        ' second parts (2, 4, 6), and looks each one up among the Panel1 controls. Names that are
        ' not on the panel match nothing.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                ' Every built name is compared against every control in Panel1, so this scan alone
                ' makes 61 × 3 passes over the panel.
                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' An anchor must already be placed (Enabled = False), and its Top must lie
                        ' above socle1.Top by more than one triangle1_1 height; pieces lower than
                        ' that are never used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle11_4 gives couleur1 = "coul11_4d". couleur is read right
                            ' after couleur_triangle() runs on this name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()

                            ' Snap window: the piece's top-left corner must lie within 10 px
                            ' either way of (ctrl.Left + 30, ctrl.Top). Example: for an anchor at
                            ' Left 200, Top 100, a drop at Left 236, Top 95 gives differences of 6
                            ' and -5, so both are in range.
                            If triangle11_3.Top - ctrl.Top <= 10 And triangle11_3.Top - ctrl.Top >= -10 And triangle11_3.Left - (ctrl.Left + 30) <= 10 And triangle11_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' A couleur of 2 or 4 on the anchor's d edge accepts the drop. Any
                                ' other value rejects it at once, even if a later anchor in the
                                ' scan would have fitted.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre repeats the couleur1 name, so chiffrage() works on
                                    ' the same edge that passed the couleur test, and chiffred is
                                    ' read once it returns.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' The piece snaps to the exact slot and is then disabled, and
                                    ' Enabled = False is what every scan in this handler treats as
                                    ' placed. The scan keeps running after a snap, so a later
                                    ' matching anchor can move the piece again and overwrite
                                    ' chiffre2d.
                                    triangle11_3.Top = ctrl.Top
                                    triangle11_3.Left = ctrl.Left + 30

                                    triangle11_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a rejected edge the piece goes back to where triangle11_2
                                    ' sits, and the handler ends without opening a form.
                                    triangle11_3.Top = triangle11_2.Top
                                    triangle11_3.Left = triangle11_2.Left
                                    Exit Sub
                                End If
                            Else

                            End If
                        Else

                        End If
                    Else

                    End If
                Next
            Next
        Next

        ' Right-side check for the first placement: a placed even-numbered piece exactly 30 px to
        ' the right, on the same Top, must show couleur 1 or 4 on its g edge. This test uses exact
        ' equality, with no 10 px window, because the piece now sits on snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                If triangle11_3.Left + 30 = ctrl2.Left And triangle11_3.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        ' The neighbour's g number becomes chiffre3g and is later
                                        ' paired with this piece's d number.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A mismatched neighbour undoes the snap: the piece
                                        ' returns to triangle11_2's position, is enabled again,
                                        ' and no form opens.
                                        triangle11_3.Top = triangle11_2.Top
                                        triangle11_3.Left = triangle11_2.Left
                                        triangle11_3.Enabled = True
                                        Exit Sub
                                    End If
                                Else

                                End If
                            Else


                            End If
                        Else

                        End If
                    Next
                Next
            Next
        End If

        ' Lower check: a placed even-numbered piece with the same Left must show couleur 3 or 4 on
        ' its h edge, and its h number becomes chiffre4h.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                ' Tops are compared exactly, so a piece at Top 100 only looks at a
                                ' placed piece whose Top is 153.
                                If triangle11_3.Top + 53 = ctrl3.Top And triangle11_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()

                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle11_3.Top = triangle11_2.Top
                                        triangle11_3.Left = triangle11_2.Left
                                        triangle11_3.Enabled = True
                                        Exit Sub
                                    End If
                                Else

                                End If
                            Else

                            End If
                        Else

                        End If
                    Next
                Next
            Next
        End If

        ' Clash check: if a placed piece with an odd second part (1, 3, 5) sits at exactly the
        ' same Left and Top, the piece is sent back and the handler ends. This check runs even
        ' when trg1 is 0, and a match then also skips the other two placements.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the piece from clashing with itself, since
                            ' triangle11_3 falls inside the odd-numbered range that this scan
                            ' covers.
                            If triangle11_3.Top = ctrl4.Top And triangle11_3.Left = ctrl4.Left And ctrl4.Name <> "triangle11_3" Then

                                triangle11_3.Enabled = True
                                triangle11_3.Top = triangle11_2.Top
                                triangle11_3.Left = triangle11_2.Left
                                triangle11_3.Enabled = True
                                Exit Sub


                            End If
                        End If

                    End If
                Next

            Next
        Next

        If trg1 = 1 Then
            ' Each successful placement opens a new calculseul window. The only reference to it is
            ' this local variable, so the handler has no access to the window after it returns.
            Dim calculseul1 As New calculseul
            calculseul1.Show()


            ' Timer2 is started and valide shows "1" before the form's fields are filled. The
            ' filling finishes inside this handler, so a Windows Forms timer tick cannot run
            ' before the form is complete.
            Timer2.Enabled = True
            valide.Text = "1"


            ' Row 1 pairs the anchor's d number with this piece's g number (5), and operation
            ' chooses the sign. With 1 the order is kept, with 2 and 4 the larger number comes
            ' first, and with 3 the order is random; any other value leaves row 1 without numbers
            ' or sign.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For "-" the larger operand comes first: chiffre2d = 3 against chiffre1g = 5
                ' gives 5 - 3. On a tie, the else branch puts chiffre1g first.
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
                ' Rnd() returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2, each about half the time. Randomize() first reseeds the generator from the
                ' system timer.
                mul = (Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If

                calculseul1.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' For ":" the larger number also comes first, so edge numbers 2 and 8 are shown as
                ' 8 : 2.
                If chiffre2d > chiffre1g Then

                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else

                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If
                calculseul1.signe1.Text = ":"

            End If

            ' Row 2 is filled only when the right-side neighbour matched: its g number chiffre3g
            ' is paired with this piece's d number chiffre1d (1), using the same sign rules as row
            ' 1.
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
                    ' Each row draws its own random order, so the rows of one form can be laid out
                    ' differently under "x".
                    mul = (Int((2 * Rnd()) + 1))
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

            ' Row 3 pairs the lower neighbour's h number chiffre4h with this piece's b number
            ' chiffre1b (8), using the same sign rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then

                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else

                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h

                    End If

                    calculseul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b

                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h

                    End If

                    calculseul1.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else

                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h

                    End If

                    calculseul1.signe3.Text = ":"

                End If
            End If

            ' Rows with no matched neighbour are filled with "/" and their result box is disabled,
            ' so only rows backed by a real neighbour can be answered.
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

            ' total is disabled only when both extra rows are unused, which leaves the form with a
            ' single operation.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, m1 and m2 always get the nombrechiffre & " x" text, and
            ' the later pairs only for rows in use; with nombrechiffre = 3 each shows "3 x". The m
            ' labels of unused rows are not touched here.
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


        ' Second placement, tried only when the first found no anchor. Reaching this point also
        ' means the first stage rejected nothing, since every rejection exits. Here the piece goes
        ' 30 px before an anchor's Left, and the anchor's g edge must show couleur 1 or 4.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()
                                ' This is the same ±10 px window, now around (ctrl.Left - 30,
                                ' ctrl.Top): for an anchor at Left 200, a drop at Left 165 gives
                                ' 165 - 170 = -5, which is inside.
                                If triangle11_3.Top - ctrl.Top <= 10 And triangle11_3.Top - ctrl.Top >= -10 And triangle11_3.Left - (ctrl.Left - 30) <= 10 And triangle11_3.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle11_3.Top = ctrl.Top
                                        triangle11_3.Left = ctrl.Left - 30

                                        triangle11_3.Enabled = False
                                        trg2 = 1
                                        ' Only this branch sets gauche, and this handler never
                                        ' resets it.
                                        gauche = 1
                                    Else
                                        triangle11_3.Top = triangle11_2.Top
                                        triangle11_3.Left = triangle11_2.Left
                                        Exit Sub
                                    End If
                                Else


                                End If
                            Else

                            End If
                        Else

                        End If
                    Next
                Next
            Next
            ' For a left placement the far side is the left: a placed piece exactly 30 px further
            ' left must show couleur 2 or 4 on its d edge, and its d number becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle11_3.Left - 30 = ctrl2.Left And triangle11_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle11_3.Top = triangle11_2.Top
                                            triangle11_3.Left = triangle11_2.Left
                                            triangle11_3.Enabled = True
                                            Exit Sub
                                        End If
                                    Else

                                    End If
                                Else


                                End If
                            Else

                            End If
                        Next
                    Next
                Next
            End If
            ' The lower check is the same as in the first placement, but sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If triangle11_3.Top + 53 = ctrl3.Top And triangle11_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle11_3.Top = triangle11_2.Top
                                            triangle11_3.Left = triangle11_2.Left
                                            triangle11_3.Enabled = True
                                            Exit Sub
                                        End If
                                    Else

                                    End If
                                Else

                                End If
                            Else

                            End If
                        Next
                    Next
                Next
            End If

            ' The clash check is the same as after the first placement, and it also ends the
            ' handler when trg2 is 0.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle11_3.Top = ctrl4.Top And triangle11_3.Left = ctrl4.Left And ctrl4.Name <> "triangle11_3" Then

                                    triangle11_3.Enabled = True
                                    triangle11_3.Top = triangle11_2.Top
                                    triangle11_3.Left = triangle11_2.Left
                                    triangle11_3.Enabled = True
                                    Exit Sub


                                End If
                            End If

                        End If
                    Next

                Next
            Next

            ' Form for the left placement: row 1 pairs the anchor's g number chiffre2g with this
            ' piece's d number chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row 3 pairs
            ' chiffre4h with chiffre1b. Signs follow the same operation rules as the first form.
            If trg2 = 1 Then

                Dim calculseul2 As New calculseul

                calculseul2.Show()


                Timer2.Enabled = True


                valide.Text = "1"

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
                    mul = (Int((2 * Rnd()) + 1))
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
                        mul = (Int((2 * Rnd()) + 1))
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
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else

                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h

                        End If

                        calculseul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b

                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h

                        End If

                        calculseul2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else

                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h

                        End If

                        calculseul2.signe3.Text = ":"

                    End If
                End If


                ' Unused rows are blanked and disabled as in the first form.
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

        ' Third placement, only when neither side placement found an anchor: the piece goes 53 px
        ' above an anchor with the same Left, and the anchor's h edge must show couleur 3 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The window here is on the vertical gap: Top - ctrl.Top + 53 must
                                ' be within ±10. For an anchor at Top 300, a drop at Top 240 gives
                                ' 240 - 300 + 53 = -7 and is accepted, and Left must also be
                                ' within 10 px of the anchor's Left.
                                If triangle11_3.Top - ctrl.Top + 53 <= 10 And triangle11_3.Top - ctrl.Top + 53 >= -10 And triangle11_3.Left - ctrl.Left <= 10 And triangle11_3.Left - ctrl.Left >= -10 Then


                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()

                                        chiffre2h = chiffreh
                                        ' The piece snaps to exactly 53 px above the anchor, and
                                        ' the anchor's h number chiffre2h is later paired with
                                        ' this piece's b number.
                                        triangle11_3.Top = ctrl.Top - 53
                                        triangle11_3.Left = ctrl.Left
                                        triangle11_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle11_3.Top = triangle11_2.Top
                                        triangle11_3.Left = triangle11_2.Left
                                        Exit Sub
                                    End If
                                Else


                                End If
                            Else

                            End If
                        Else

                        End If
                    Next
                Next
            Next
            ' After an upward placement, a placed piece exactly 30 px to the left must show
            ' couleur 2 or 4 on its d edge; if it does, its number fills chiffre3d and trd3 is
            ' set.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle11_3.Left - 30 = ctrl2.Left And triangle11_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle11_3.Top = triangle11_2.Top
                                            triangle11_3.Left = triangle11_2.Left
                                            triangle11_3.Enabled = True
                                            Exit Sub
                                        End If
                                    Else

                                    End If
                                Else


                                End If
                            Else

                            End If
                        Next
                    Next
                Next
            End If
            ' A placed piece exactly 30 px to the right must show couleur 1 or 4 on its g edge,
            ' otherwise the piece is sent back and enabled again.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle11_3.Left + 30 = ctrl3.Left And triangle11_3.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                            chiffrage()

                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle11_3.Top = triangle11_2.Top
                                            triangle11_3.Left = triangle11_2.Left
                                            triangle11_3.Enabled = True
                                            Exit Sub
                                        End If
                                    Else

                                    End If
                                Else


                                End If
                            Else

                            End If
                        Next
                    Next
                Next
            End If

            ' The clash check is the same as in the other two branches.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle11_3.Top = ctrl4.Top And triangle11_3.Left = ctrl4.Left And ctrl4.Name <> "triangle11_3" Then

                                    triangle11_3.Enabled = True
                                    triangle11_3.Top = triangle11_2.Top
                                    triangle11_3.Left = triangle11_2.Left
                                    triangle11_3.Enabled = True
                                    Exit Sub


                                End If
                            End If

                        End If
                    Next

                Next
            Next

            ' Form for the upward placement: row 1 pairs the anchor's h number chiffre2h with this
            ' piece's b number chiffre1b, and row 2 pairs chiffre3d with chiffre1g, using the same
            ' sign rules as the other forms.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()


                Timer2.Enabled = True


                valide.Text = "1"


                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then

                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else

                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h

                    End If

                    calculseul3.signe1.Text = "-"

                ElseIf operation = 3 Then


                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b

                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h

                    End If

                    calculseul3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else

                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h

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
                        mul = (Int((2 * Rnd()) + 1))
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

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else

                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h

                        End If

                        calculseul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b

                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h

                        End If

                        calculseul3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else

                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h

                        End If

                        calculseul3.signe3.Text = ":"

                    End If
                End If

                ' Unused rows are blanked and disabled as in the other forms.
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

        ' compteurtriangle goes up by one per successful release, however many neighbours matched,
        ' and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then


            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
        ' If none of the three placements found an anchor, the piece returns to triangle11_2's
        ' position, stays enabled, and no form opens.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle11_3.Top = triangle11_2.Top
            triangle11_3.Left = triangle11_2.Left
        End If


    End Sub
End Class
