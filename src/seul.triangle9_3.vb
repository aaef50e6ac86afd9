' Handles the release of the draggable picture triangle9_3 on Panel1. A right click swaps it for
' triangle9_4; any other release tries to snap it beside a piece already placed. Up to three
' placement attempts run in order: to the right of a placed piece, to its left, then above it.
' Each later attempt runs only when the earlier ones snapped nothing. Every attempt checks edge
' colours through couleur_triangle, reads edge numbers through chiffrage and records which sides
' touched in the trg/trd/trh flags. On success it opens a calculseul form with one to three
' operations built from those numbers and adds one to the placed-piece counter; otherwise the
' piece returns to triangle9_2's position.
Imports AxTransPicture
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The flags, chiffre and couleur values, keys and counters used here are not declared in this
    ''' method. They are written in one step and read in later ones, so the order of the steps below
    ''' matters.
    ''' </summary>
    Private Sub triangle9_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_3.MouseUpEvent


        ' Right button (2) only swaps pictures: no flag is reset, nothing snaps and the counter is
        ' unchanged. BringToFront keeps triangle9_4 above the other pictures on Panel1.
        If e.button = 2 Then
            triangle9_3.Visible = False
            triangle9_4.Visible = True
            triangle9_4.BringToFront()
            Exit Sub
        End If


        ' Only the left button clears _mouseDown. A release with any button other than 1 or 2
        ' still runs all the placement logic below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False

        End If


        'sur la socle1
        trg1 = 0
        ' All nine flags are cleared so each release decides afresh. trgN = 1 means attempt N
        ' snapped the piece (1: right of an anchor, 2: left of it, 3: above it). trdN means a side
        ' neighbour's edge also matched, and trhN means the piece below matched.
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The three numbers on this piece's own edges, used as the fixed operand of each
        ' operation. chiffre1g pairs with the right-edge number of a piece on its left, chiffre1d
        ' with the left-edge number of a piece on its right, and chiffre1b with the number of the
        ' piece below.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1b = 9
        ' Attempt 1 scans the names triangle1_2 through triangle61_6 with even suffixes only (2,
        ' 4, 6), so pieces with odd suffixes never serve as anchors here. Each of the 183 names is
        ' matched by walking the whole of Panel1.Controls.
        For a = 1 To 61 Step 1


            For b = 2 To 6 Step 2

                ' For example, a = 9 and b = 2 give "triangle9_2".
                triangle = "triangle" + a.ToString + "_" + b.ToString
                ' The scan does not stop after a snap. Later names are still tested against the
                ' piece's new, exact position.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then


                        ' A piece counts as a placed anchor only if it is disabled and its Top is
                        ' more than one triangle1_1 height above socle1.Top. Disabled pieces lower
                        ' down, near socle1, are ignored as anchors, although the neighbour scans
                        ' below do not apply this filter.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character "triangle" prefix and
                            ' keeps up to 12 characters of the rest, so "triangle9_2" gives
                            ' "coul9_2d". The d suffix names the anchor edge that faces a piece
                            ' lying to its right.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"

                            ' couleur_triangle runs with couleur1 as just set, and couleur is
                            ' tested right after. Keep these three lines in this order.
                            couleur_triangle()

                            ' The snap window is 10 pixels either way around the slot 30 pixels
                            ' right of the anchor, at the anchor's Top. For example, with the
                            ' anchor at Left 200 and Top 100, a drop at Left 236 and Top 94 gives
                            ' 236 - 230 = 6 and 94 - 100 = -6, so it snaps; Left 242 gives 12 and
                            ' does not.
                            If triangle9_3.Top - ctrl.Top <= 10 And triangle9_3.Top - ctrl.Top >= -10 And triangle9_3.Left - (ctrl.Left + 30) <= 10 And triangle9_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' On a d edge, colours 1 and 4 are accepted. The g edges accept 2
                                ' or 4 and the h edges 3 or 4, so colour 4 matches every side.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffrage gets the same key as couleur1, and the number is
                                    ' then taken from chiffred.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"

                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved to the exact slot because the neighbour
                                    ' tests below use exact equality (Left + 30, Top + 53), not
                                    ' the ±10 window. Disabling it gives it the same "placed" mark
                                    ' that anchors carry.
                                    triangle9_3.Top = ctrl.Top
                                    triangle9_3.Left = ctrl.Left + 30
                                    triangle9_3.Enabled = False
                                    trg1 = 1

                                Else
                                    'remettre les couleurs de depart

                                    triangle9_3.Top = triangle9_2.Top
                                    ' If the colours clash, the piece goes back to triangle9_2's
                                    ' position and the handler ends. The counter is not changed
                                    ' and no calculation form opens.
                                    triangle9_3.Left = triangle9_2.Left

                                    Exit Sub
                                End If


                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This step runs only after a snap to the right of an anchor. It looks for a placed piece
        ' sitting directly to the right of the new position.
        If trg1 = 1 Then

            'sur le socle2 à droite


            For c = 1 To 61 Step 1


                For d = 2 To 6 Step 2

                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' The g suffix names the neighbour edge that faces a piece on its
                                ' left.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"

                                couleur_triangle()


                                ' Here the position must match exactly. A piece now at Left 230
                                ' and Top 100 pairs only with a piece at Left 260 and Top 100.
                                If triangle9_3.Left + 30 = ctrl2.Left And triangle9_3.Top = ctrl2.Top Then

                                    ' If it matches, the neighbour's number goes to chiffre3g, and
                                    ' trd1 later fills the second row of the calculation form.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        'remettre les couleurs de depart

                                        triangle9_3.Top = triangle9_2.Top
                                        ' A clashing neighbour cancels the whole placement even
                                        ' though the anchor matched. trg1 stays 1, but the exit
                                        ' below comes before the counter and the form.
                                        triangle9_3.Left = triangle9_2.Left

                                        ' The piece is enabled again so it can be dragged after
                                        ' being disabled by the snap.
                                        triangle9_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' The third check of attempt 1 looks for a placed piece directly below: 53 pixels lower,
        ' at the same Left.
        If trg1 = 1 Then


            'sur le socle2 à droite


            For f = 1 To 61 Step 1


                For g = 2 To 6 Step 2

                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                ' The h suffix names the edge that two pieces stacked vertically
                                ' share.
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"

                                couleur_triangle()


                                ' For example, a piece now at Top 100 and Left 230 pairs only with
                                ' a piece at Top 153 and Left 230.
                                If triangle9_3.Top + 53 = ctrl3.Top And triangle9_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                        chiffrage()
                                        ' chiffre4h feeds the third row; attempt 2 writes the same
                                        ' field in the same way.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        'remettre les couleurs de depart

                                        triangle9_3.Top = triangle9_2.Top
                                        ' The piece goes back, is enabled again and the handler
                                        ' exits, as for a clashing side neighbour.
                                        triangle9_3.Left = triangle9_2.Left

                                        triangle9_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' This overlap check runs whether or not attempt 1 snapped. It covers the odd suffixes 1,
        ' 3 and 5, and a placed piece at exactly the same Top and Left sends triangle9_3 back.
        For h = 1 To 61 Step 1


            For i = 1 To 5 Step 2

                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' Equality is exact, so this mainly catches a snap that put the piece
                            ' exactly onto an odd-suffix piece. The name test keeps triangle9_3,
                            ' which is in this scan, from matching itself.
                            If triangle9_3.Top = ctrl4.Top And triangle9_3.Left = ctrl4.Left And ctrl4.Name <> "triangle9_3" Then
                                'si le triangle mobile retombe sur un autre triangle enabled = false , juste à remettre à l'origine

                                triangle9_3.Enabled = True

                                ' The piece is sent back and the handler exits before any form,
                                ' flag-driven row or counter update.
                                triangle9_3.Top = triangle9_2.Top
                                triangle9_3.Left = triangle9_2.Left

                                triangle9_3.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next


        'remettre les valeurs de début -  resultat1 =? -  mais très important 2éme phase

        If trg1 = 1 Then
            ' Each successful placement creates and shows a new calculseul form, then fills its
            ' fields. Timer2 starts and valide becomes "1" before any field is set.
            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"


            ' operation picks the sign and the operand order. A value outside 1 to 4 leaves row
            ' 1's operands and sign unset, although the "/" handling below still runs.
            If operation = 1 Then  'operation

                ' Addition keeps the anchor's number first: with chiffre2d = 3 and chiffre1g = 5
                ' the form shows 3 + 5.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' Subtraction puts the larger number first so the answer is not negative: with 3
                ' and 5 the form shows 5 - 3. Equal values take the Else branch, where the order
                ' makes no difference.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then


                ' Randomize reseeds Rnd from the system timer. Rnd returns values in [0, 1), so 2
                ' * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2 with even odds. 1 keeps the
                ' anchor's number first and 2 swaps them.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division also puts the larger number first: 2 and 8 show as 8 : 2. Nothing here
                ' makes the quotient a whole number.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If

            ' Row 2 is filled only when the right-hand neighbour matched. Its left-edge number
            ' chiffre3g pairs with this piece's chiffre1d, under the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then  'operation

                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"

                ElseIf operation = 3 Then


                    ' Each multiplication row draws its own random order, so rows can differ.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else

                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"

                End If
            End If

            ' Row 3 pairs the lower piece's chiffre4h with chiffre1b when the piece below matched.
            If trh1 = 1 Then


                If operation = 1 Then  'operation

                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"

                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else

                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If

                    calcul.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"

                End If
            End If


            'PUT CALCUL (R2-R3)

            If trd1 = 0 Then
                ' A row with no matching neighbour shows "/" in both operands and its answer box,
                ' and that box is disabled so only real operations can be answered.
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' With only row 1 present, the total box is also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple = 1, each operand label of each filled row gets the
            ' nombrechiffre prefix followed by " x". Rows shown as "/" get no prefix.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If

            End If


        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        If trg1 = 0 Then
            'on change de socle 

            For a = 1 To 61 Step 1


                ' Attempt 2 runs only when attempt 1 snapped nothing. It uses the same scan and
                ' socle1 filter, but the target slot lies 30 pixels left of the anchor.
                For b = 2 To 6 Step 2

                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The g suffix names the anchor edge that faces a piece lying to
                                ' its left.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"

                                couleur_triangle()

                                ' For example, with the anchor at Left 200 and Top 100, a drop at
                                ' Left 165 and Top 108 gives 165 - 170 = -5 and 108 - 100 = 8, so
                                ' the piece snaps to Left 170 and Top 100.
                                If triangle9_3.Top - ctrl.Top <= 10 And triangle9_3.Top - ctrl.Top >= -10 And triangle9_3.Left - (ctrl.Left - 30) <= 10 And triangle9_3.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Colours 2 and 4 are accepted on a g edge, the same rule as
                                    ' in attempt 1's right-neighbour check.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"

                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle9_3.Top = ctrl.Top
                                        triangle9_3.Left = ctrl.Left - 30
                                        triangle9_3.Enabled = False
                                        trg2 = 1
                                        ' gauche = 1 is set only on this path; nothing in this
                                        ' method reads it.
                                        gauche = 1
                                    Else
                                        'remettre les couleurs de depart

                                        triangle9_3.Top = triangle9_2.Top
                                        triangle9_3.Left = triangle9_2.Left

                                        ' A colour clash returns the piece and ends the handler,
                                        ' with no counter change.
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This looks for a placed piece directly left of the new position, the mirror of
            ' attempt 1's right-neighbour check.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1


                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    ' The d suffix names the neighbour's right edge, which faces
                                    ' this piece.
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()


                                    ' For example, a piece now at Left 170 and Top 100 pairs only
                                    ' with a piece at Left 140 and Top 100.
                                    If triangle9_3.Left - 30 = ctrl2.Left And triangle9_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()
                                            ' chiffre3d later fills row 2, paired with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            'remettre les couleurs de depart

                                            triangle9_3.Top = triangle9_2.Top
                                            triangle9_3.Left = triangle9_2.Left

                                            ' As in attempt 1, the piece goes back, is enabled
                                            ' again and the handler exits before the counter or
                                            ' form.
                                            triangle9_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The check for a piece below is the same as in attempt 1, but it sets trh2.
            If trg2 = 1 Then


                'sur le socle2 à droite


                For f = 1 To 61 Step 1


                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"

                                    couleur_triangle()


                                    If triangle9_3.Top + 53 = ctrl3.Top And triangle9_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            'remettre les couleurs de depart

                                            triangle9_3.Top = triangle9_2.Top
                                            triangle9_3.Left = triangle9_2.Left

                                            triangle9_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' The overlap check runs again, now for the position attempt 2 may have set.
            For h = 1 To 61 Step 1


                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle9_3.Top = ctrl4.Top And triangle9_3.Left = ctrl4.Left And ctrl4.Name <> "triangle9_3" Then
                                    'si le triangle mobile retombe sur un autre triangle enabled = false , juste à remettre à l'origine

                                    triangle9_3.Enabled = True

                                    triangle9_3.Top = triangle9_2.Top
                                    triangle9_3.Left = triangle9_2.Left

                                    triangle9_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'remettre les valeurs de début -  resultat1 =? -  mais très important 2éme phase

            If trg2 = 1 Then
                ' Row 1 pairs the anchor's left-edge number chiffre2g with this piece's chiffre1d.
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then  'operation

                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"


                ElseIf operation = 2 Then

                    ' With chiffre2g = 7 and chiffre1d = 4 the form shows 7 - 4; with 2 and 4 it
                    ' shows 4 - 2.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"


                ElseIf operation = 3 Then


                    ' A random order as in attempt 1: 1 puts the anchor's number first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"

                End If

                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then


                    If operation = 1 Then  'operation

                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else

                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"

                    End If
                End If

                ' Row 3 uses chiffre4h and chiffre1b exactly as in attempt 1.
                If trh2 = 1 Then


                    If operation = 1 Then  'operation

                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else

                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"

                    End If
                End If


                'PUT CALCUL (R2-R3)
                If trd2 = 0 Then
                    ' These are the same "/" placeholders and disabled answer boxes as in attempt
                    ' 1, driven by trd2 and trh2.
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' The nombrechiffre prefix is applied only to rows that were filled.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' on change de socle
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        If trg1 = 0 And trg2 = 0 Then


            ' Attempt 3 runs only when neither side attempt snapped. It tries to set the piece
            ' directly above an anchor.
            For a = 1 To 61 Step 1


                For b = 2 To 6 Step 2

                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The h suffix reads the anchor's edge that is shared vertically.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"

                                couleur_triangle()
                                ' This test is true when the piece's Top lies within 10 pixels of
                                ' ctrl.Top - 53 and its Left within 10 of ctrl.Left. For example,
                                ' with the anchor at Top 200 and Left 100, a drop at Top 150 and
                                ' Left 104 gives 150 - 200 + 53 = 3 and 4, so the piece snaps to
                                ' Top 147 and Left 100.
                                If triangle9_3.Top - ctrl.Top + 53 <= 10 And triangle9_3.Top - ctrl.Top + 53 >= -10 And triangle9_3.Left - ctrl.Left <= 10 And triangle9_3.Left - ctrl.Left >= -10 Then
                                    ' Colours 3 and 4 are accepted on the h edge.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"

                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle9_3.Top = ctrl.Top - 53
                                        triangle9_3.Left = ctrl.Left
                                        triangle9_3.Enabled = False
                                        ' trg3 decides whether the side checks and the form below
                                        ' run.
                                        trg3 = 1
                                    Else
                                        'remettre les couleurs de depart

                                        triangle9_3.Top = triangle9_2.Top
                                        triangle9_3.Left = triangle9_2.Left

                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This looks for a placed piece directly left of the new position; a match sets
            ' chiffre3d and trd3.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1


                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()


                                    ' The match is exact: a piece at Left 100 pairs only with one
                                    ' at Left 70 on the same Top.
                                    If triangle9_3.Left - 30 = ctrl2.Left And triangle9_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            'remettre les couleurs de depart

                                            triangle9_3.Top = triangle9_2.Top
                                            triangle9_3.Left = triangle9_2.Left

                                            triangle9_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' This looks for a placed piece directly to the right. A match sets chiffre3g and the
            ' same trd3 flag, while row 2 below is filled from chiffre3d.
            If trg3 = 1 Then


                'sur le socle2 à droite


                For f = 1 To 61 Step 1


                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"

                                    couleur_triangle()


                                    ' The match is exact: a piece at Left 100 pairs only with one
                                    ' at Left 130 on the same Top.
                                    If triangle9_3.Left + 30 = ctrl3.Left And triangle9_3.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            'remettre les couleurs de depart

                                            triangle9_3.Top = triangle9_2.Top
                                            ' The piece goes back, is enabled again and the
                                            ' handler exits.
                                            triangle9_3.Left = triangle9_2.Left

                                            triangle9_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' The overlap check runs once more for the position attempt 3 may have set.
            For h = 1 To 61 Step 1


                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle9_3.Top = ctrl4.Top And triangle9_3.Left = ctrl4.Left And ctrl4.Name <> "triangle9_3" Then
                                    'si le triangle mobile retombe sur un autre triangle enabled = false , juste à remettre à l'origine

                                    triangle9_3.Enabled = True

                                    triangle9_3.Top = triangle9_2.Top
                                    triangle9_3.Left = triangle9_2.Left

                                    triangle9_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'remettre les valeurs de début -  resultat1 =? -  mais très important 2éme phase

            If trg3 = 1 Then
                ' Row 1 pairs the lower anchor's chiffre2h with this piece's chiffre1b.
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' The same four operation rules apply: add in anchor order, subtract and divide
                ' with the larger number first, multiply in random order.
                If operation = 1 Then  'operation

                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else

                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If

                    calcul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"

                End If

                ' Row 2 pairs chiffre3d with chiffre1g when trd3 is 1.
                If trd3 = 1 Then

                    If operation = 1 Then  'operation

                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else

                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"

                    End If
                End If

                If trh3 = 1 Then

                    If operation = 1 Then  'operation

                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else

                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"

                    End If
                End If


                'PUT CALCUL (R2-R3)
                If trd3 = 0 Then
                    ' These are the same "/" placeholders, driven by trd3 and trh3.
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' The nombrechiffre prefix is applied only to filled rows, as in the other
                ' attempts.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If
        End If
        ' end if pour ne pas compter le triangle mobile si on le pose à gauche et sur le triangle mobile de depart
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Only one of trg1, trg2 and trg3 can be 1, because each later attempt runs only when
            ' the earlier ones set nothing. A release that reaches this line therefore adds
            ' exactly one to compteurtriangle. Releases that exited early never get here.
            compteurtriangle += 1
            compteur.Text = compteurtriangle

        End If
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            ' If no attempt found an anchor, for example after a drop in empty space or just
            ' outside every 10-pixel window, the piece returns to triangle9_2's position. Its
            ' Enabled state is left as it is.
            triangle9_3.Top = triangle9_2.Top
            triangle9_3.Left = triangle9_2.Left
        End If
    End Sub


End Class
