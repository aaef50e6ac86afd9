' Handles the release of the draggable piece triangle26_1 inside Panel1. A right click swaps it
' for triangle26_2; any other button tries to snap it next to a piece that is already placed and
' disabled. Three placement modes are tried in turn, with the anchor on the left, on the right or
' below, each within 10 pixels. The matching side's colour is checked through couleur_triangle and
' its digit read through chiffrage, both driven by shared fields that must be set just before each
' call. A colour clash or an occupied spot sends the piece back to triangle26_2's position. A
' success opens a calculseul form with one to three operations that pair neighbour digits with
' this piece's own digits, and raises compteurtriangle, which is shown in compteur.
Partial Public Class seul
    Inherits Form

    Private Sub triangle26_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_1.MouseUpEvent
        ' A right click shows triangle26_2 in place of this control. The rest of the handler does
        ' not run afterwards.
        If e.button = 2 Then
            Me.triangle26_1.Visible = False
            Me.triangle26_2.Visible = True
            ' BringToFront puts triangle26_2 at the top of Panel1's z-order, so it is drawn over
            ' any placed piece it overlaps.
            Me.triangle26_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; a middle or other button skips this line but
        ' still runs the whole placement below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release. The trg, trd and trh flags with suffix 1, 2
        ' or 3 record the anchor, side neighbour and lower neighbour found in the first, second or
        ' third placement mode. A value left over from an earlier drop would otherwise open a form
        ' or fill its rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own digits. The form-filling blocks below pair chiffre1g with the
        ' digit read from a piece on its left, chiffre1d with one on its right, and chiffre1b with
        ' one below it.
        chiffre1g = 8
        chiffre1d = 5
        chiffre1b = 4
        ' First mode: look for a placed piece that the dropped piece can sit against, 30 pixels to
        ' its right on the same row.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                ' Only even suffixes are built here, from triangle1_2 to triangle61_6; a name with
                ' no control in Panel1 simply never matches in the inner loop.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A control counts as an anchor only if it is disabled, the state this
                        ' handler gives triangle26_1 once it snaps, and if its Top lies more than
                        ' one triangle1_1 height above socle1's Top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 keeps everything after the eight letters of
                            ' "triangle", so triangle7_4 gives the key coul7_4d; a length of 12
                            ' runs past the end of any such suffix, so the whole suffix is kept.
                            couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every disabled anchor candidate, in range
                            ' or not, and couleur is read only after it, so couleur1 must hold the
                            ' right key before the call.
                            couleur_triangle()
                            ' Both offsets must lie within 10 pixels. Example: an anchor at Left
                            ' 200, Top 100 and a drop at Left 236, Top 95 give 236 - 230 = 6 and
                            ' 95 - 100 = -5, so the piece snaps to Left 230, Top 100.
                            If triangle26_1.Top - ctrl.Top <= +10 And triangle26_1.Top - ctrl.Top >= -10 And (triangle26_1.Left - (ctrl.Left + 30)) <= +10 And triangle26_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour 2 or 4 on the anchor's d key accepts the drop; any other
                                ' colour value rejects it.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage works from the key in chiffre, and its result is
                                    ' taken from chiffred right after, kept as chiffre2d for the
                                    ' first row of the form.
                                    chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle26_1.Top = ctrl.Top
                                    triangle26_1.Left = ctrl.Left + 30
                                    ' Disabling marks triangle26_1 as placed; because of this, the
                                    ' occupancy scan below has to skip it by name.
                                    triangle26_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour puts the piece back at triangle26_2's
                                    ' position and leaves the handler, so no form opens and the
                                    ' counter stays unchanged.
                                    triangle26_1.Top = triangle26_2.Top
                                    triangle26_1.Left = triangle26_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'si placement réussi on cherche s'il y a un triangle g, g2 et/ou h dessus, on les inscrit sur la mouche.
        'triangle g ou g2 dessous
        If trg1 = 1 Then
            ' With the piece snapped, look for a placed piece exactly 30 pixels to its right on
            ' the same row. Exact equality is used here, with no 10-pixel tolerance, since
            ' triangle26_1 now sits on coordinates taken from its anchor.
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a piece snapped at Left 230, Top 100 matches only a
                                ' neighbour at Left 260, Top 100.
                                If triangle26_1.Left + 30 = ctrl2.Left And triangle26_1.Top = ctrl2.Top Then
                                    ' The neighbour's g key must have colour 3 or 4; its digit
                                    ' becomes chiffre3g for the second row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash with a neighbour undoes the snap. The piece goes
                                        ' back to triangle26_2's position and is enabled again,
                                        ' since it was disabled when it snapped.
                                        triangle26_1.Top = triangle26_2.Top
                                        triangle26_1.Left = triangle26_2.Left
                                        triangle26_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Next, look for a placed piece exactly 53 pixels below at the same Left. Its h key must
        ' have colour 1 or 4, and its digit becomes chiffre4h for the third row.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: a piece at Top 100 matches a lower piece at Top 153
                                ' with the same Left.
                                If triangle26_1.Top + 53 = ctrl3.Top And triangle26_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle26_1.Top = triangle26_2.Top
                                        triangle26_1.Left = triangle26_2.Left
                                        triangle26_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' si pas de triangle dessous, on cherche un point sur le tableau
        For h = 1 To 61 Step 1
            ' This occupancy scan runs even when nothing snapped. It builds odd suffixes,
            ' triangle1_1 to triangle61_5, and any disabled one at exactly triangle26_1's Top and
            ' Left means the spot is taken, so the piece is sent back and the handler ends.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle26_1 itself is excluded by name, since after a snap it is
                            ' disabled and would always find itself.
                            If triangle26_1.Top = ctrl4.Top And triangle26_1.Left = ctrl4.Left And ctrl4.Name <> "triangle26_1" Then
                                triangle26_1.Enabled = True
                                triangle26_1.Top = triangle26_2.Top
                                triangle26_1.Left = triangle26_2.Left
                                triangle26_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'on cherche s'il n'y a pas un triangle du haut en dessous de notre triangle
        'si pas trouvé, tester droite, puis gauche, puis haut. si bonne couleur on engage la comparaison
        If trg1 = 1 Then
            ' One calculseul form is created for each successful first-mode placement; the rows
            ' are filled after Show, so the texts land on a form that is already visible.
            Dim calculr As New calculseul
            calculr.Show()
            ' Timer2 is enabled and valide set to 1 as each form opens; the handler itself reads
            ' neither again.
            Timer2.Enabled = True
            valide.Text = 1
            ' operation picks the sign: 1 for "+", 2 for "-", 3 for "x" and 4 for ":". Any other
            ' value leaves the first row's operands and sign as the form created them.
            If operation = 1 Then
                calculr.chiffre1.Text = chiffre2d
                calculr.chiffre2.Text = chiffre1g
                calculr.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the larger digit goes first. Example: chiffre2d = 3 against
                ' chiffre1g = 8 fails the test, so the form shows 8 - 3.
                If chiffre2d > chiffre1g Then
                    calculr.chiffre1.Text = chiffre2d
                    calculr.chiffre2.Text = chiffre1g
                Else
                    calculr.chiffre1.Text = chiffre1g
                    calculr.chiffre2.Text = chiffre2d
                End If
                calculr.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) yields 1 or 2 with even odds, so the operands of "x" appear
                ' in a random order; Rnd() = 0.7 gives Int(2.4) = 2, which swaps them. Randomize
                ' reseeds from the system timer before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculr.chiffre1.Text = chiffre2d
                    calculr.chiffre2.Text = chiffre1g
                Else
                    calculr.chiffre1.Text = chiffre1g
                    calculr.chiffre2.Text = chiffre2d
                End If
                calculr.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculr.chiffre1.Text = chiffre2d
                    calculr.chiffre2.Text = chiffre1g
                Else
                    calculr.chiffre1.Text = chiffre1g
                    calculr.chiffre2.Text = chiffre2d
                End If
                calculr.signe1.Text = ":"
            End If

            ' The second row is filled only if a right-hand neighbour was found. It pairs that
            ' neighbour's digit with chiffre1d under the same ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculr.chiffre3.Text = chiffre3g
                    calculr.chiffre4.Text = chiffre1d
                    calculr.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculr.chiffre3.Text = chiffre3g
                        calculr.chiffre4.Text = chiffre1d
                    Else
                        calculr.chiffre3.Text = chiffre1d
                        calculr.chiffre4.Text = chiffre3g
                    End If
                    calculr.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculr.chiffre3.Text = chiffre3g
                        calculr.chiffre4.Text = chiffre1d
                    Else
                        calculr.chiffre3.Text = chiffre1d
                        calculr.chiffre4.Text = chiffre3g
                    End If
                    calculr.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculr.chiffre3.Text = chiffre3g
                        calculr.chiffre4.Text = chiffre1d
                    Else
                        calculr.chiffre3.Text = chiffre1d
                        calculr.chiffre4.Text = chiffre3g
                    End If
                    calculr.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b, again only if
            ' such a neighbour was found.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculr.chiffre5.Text = chiffre4h
                    calculr.chiffre6.Text = chiffre1b
                    calculr.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculr.chiffre5.Text = chiffre4h
                        calculr.chiffre6.Text = chiffre1b
                    Else
                        calculr.chiffre5.Text = chiffre1b
                        calculr.chiffre6.Text = chiffre4h
                    End If
                    calculr.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculr.chiffre5.Text = chiffre4h
                        calculr.chiffre6.Text = chiffre1b
                    Else
                        calculr.chiffre5.Text = chiffre1b
                        calculr.chiffre6.Text = chiffre4h
                    End If
                    calculr.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculr.chiffre5.Text = chiffre4h
                        calculr.chiffre6.Text = chiffre1b
                    Else
                        calculr.chiffre5.Text = chiffre1b
                        calculr.chiffre6.Text = chiffre4h
                    End If
                    calculr.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows "/" in place of its operands and result, and its
            ' result box is disabled so nothing can be typed there.
            If trd1 = 0 Then
                calculr.chiffre3.Text = "/"
                calculr.chiffre4.Text = "/"
                calculr.resultat2.Text = "/"
                calculr.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculr.chiffre5.Text = "/"
                calculr.chiffre6.Text = "/"
                calculr.resultat3.Text = "/"
                calculr.resultat3.Enabled = False
            End If
            ' With neither extra row in use there is nothing to total, so the total box also gets
            ' "/" and is disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculr.total.Text = "/"
                calculr.total.Enabled = False
            End If

            ' When chiffremultiple is 1, m1 and m2 get nombrechiffre followed by " x", and so do
            ' m3 to m6 for each extra row that is in use.
            If chiffremultiple = 1 Then
                calculr.m1.Text = nombrechiffre & " " & "x"
                calculr.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calculr.m3.Text = nombrechiffre & " " & "x"
                    calculr.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calculr.m5.Text = nombrechiffre & " " & "x"
                    calculr.m6.Text = nombrechiffre & " " & "x"
                End If
            End If

        End If
        'si verif ok, on envoie

        If trg1 = 0 Then
            ' Second mode, tried only when the first found no anchor: the dropped piece may sit 30
            ' pixels to the left of a placed piece, whose g key is checked.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 200, Top 100 and a drop at Left 165,
                                ' Top 104 give 165 - 170 = -5 and 104 - 100 = 4, so the piece
                                ' snaps to Left 170, Top 100.
                                If triangle26_1.Top - ctrl.Top <= +10 And triangle26_1.Top - ctrl.Top >= -10 And triangle26_1.Left - (ctrl.Left - 30) <= +10 And triangle26_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Colour 3 or 4 accepts the anchor; its digit is kept as
                                    ' chiffre2g for the first row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle26_1.Top = ctrl.Top
                                        triangle26_1.Left = ctrl.Left - 30
                                        triangle26_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this mode; nothing else in
                                        ' this handler reads or resets it.
                                        gauche = 1
                                    Else
                                        triangle26_1.Top = triangle26_2.Top
                                        triangle26_1.Left = triangle26_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After the snap, a placed piece exactly 30 pixels to the left must show colour 2 or 4
            ' on its d key; its digit becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle26_1.Left - 30 = ctrl2.Left And triangle26_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle26_1.Top = triangle26_2.Top
                                            triangle26_1.Left = triangle26_2.Left
                                            triangle26_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A piece exactly 53 pixels below is checked as in the first mode and feeds chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle26_1.Top + 53 = ctrl3.Top And triangle26_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle26_1.Top = triangle26_2.Top
                                            triangle26_1.Left = triangle26_2.Left
                                            triangle26_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same occupancy test as after the first mode. It runs whenever the first
            ' mode found nothing, whether or not this mode snapped.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle26_1.Top = ctrl4.Top And triangle26_1.Left = ctrl4.Left And ctrl4.Name <> "triangle26_1" Then
                                    triangle26_1.Enabled = True
                                    triangle26_1.Top = triangle26_2.Top
                                    triangle26_1.Left = triangle26_2.Left
                                    triangle26_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In the second-mode form, the first row pairs the anchor's chiffre2g with chiffre1d,
            ' the second row the left neighbour's chiffre3d with chiffre1g, and the third row
            ' chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calcull As New calculseul
                calcull.Show()
                Timer2.Enabled = True
                valide.Text = 1
                If operation = 1 Then
                    calcull.chiffre1.Text = chiffre2g
                    calcull.chiffre2.Text = chiffre1d
                    calcull.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Same larger-first rule: chiffre2g = 7 against chiffre1d = 5 passes the test
                    ' and shows 7 - 5.
                    If chiffre2g > chiffre1d Then
                        calcull.chiffre1.Text = chiffre2g
                        calcull.chiffre2.Text = chiffre1d
                    Else
                        calcull.chiffre1.Text = chiffre1d
                        calcull.chiffre2.Text = chiffre2g
                    End If
                    calcull.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcull.chiffre1.Text = chiffre2g
                        calcull.chiffre2.Text = chiffre1d
                    Else
                        calcull.chiffre1.Text = chiffre1d
                        calcull.chiffre2.Text = chiffre2g
                    End If
                    calcull.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcull.chiffre1.Text = chiffre2g
                        calcull.chiffre2.Text = chiffre1d
                    Else
                        calcull.chiffre1.Text = chiffre1d
                        calcull.chiffre2.Text = chiffre2g
                    End If
                    calcull.signe1.Text = ":"
                End If

                ' The second row is used only when a left-hand neighbour set trd2.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcull.chiffre3.Text = chiffre3d
                        calcull.chiffre4.Text = chiffre1g
                        calcull.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcull.chiffre3.Text = chiffre3d
                            calcull.chiffre4.Text = chiffre1g
                        Else
                            calcull.chiffre3.Text = chiffre1g
                            calcull.chiffre4.Text = chiffre3d
                        End If
                        calcull.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcull.chiffre3.Text = chiffre3d
                            calcull.chiffre4.Text = chiffre1g
                        Else
                            calcull.chiffre3.Text = chiffre1g
                            calcull.chiffre4.Text = chiffre3d
                        End If
                        calcull.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcull.chiffre3.Text = chiffre3d
                            calcull.chiffre4.Text = chiffre1g
                        Else
                            calcull.chiffre3.Text = chiffre1g
                            calcull.chiffre4.Text = chiffre3d
                        End If
                        calcull.signe2.Text = ":"
                    End If
                End If

                ' The third row is used only when a lower neighbour set trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcull.chiffre5.Text = chiffre4h
                        calcull.chiffre6.Text = chiffre1b
                        calcull.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcull.chiffre5.Text = chiffre4h
                            calcull.chiffre6.Text = chiffre1b
                        Else
                            calcull.chiffre5.Text = chiffre1b
                            calcull.chiffre6.Text = chiffre4h
                        End If
                        calcull.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcull.chiffre5.Text = chiffre4h
                            calcull.chiffre6.Text = chiffre1b
                        Else
                            calcull.chiffre5.Text = chiffre1b
                            calcull.chiffre6.Text = chiffre4h
                        End If
                        calcull.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcull.chiffre5.Text = chiffre4h
                            calcull.chiffre6.Text = chiffre1b
                        Else
                            calcull.chiffre5.Text = chiffre1b
                            calcull.chiffre6.Text = chiffre4h
                        End If
                        calcull.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour are blanked with "/" and their result boxes disabled,
                ' as in the first mode.
                If trd2 = 0 Then
                    calcull.chiffre3.Text = "/"
                    calcull.chiffre4.Text = "/"
                    calcull.resultat2.Text = "/"
                    calcull.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcull.chiffre5.Text = "/"
                    calcull.chiffre6.Text = "/"
                    calcull.resultat3.Text = "/"
                    calcull.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcull.total.Text = "/"
                    calcull.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcull.m1.Text = nombrechiffre & " " & "x"
                    calcull.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calcull.m3.Text = nombrechiffre & " " & "x"
                        calcull.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calcull.m5.Text = nombrechiffre & " " & "x"
                        calcull.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If

            End If

        End If

        ' Third mode, only when no side anchor was found: the piece may sit on top of a placed
        ' piece, 53 pixels above it at the same Left, whose h key must have colour 1 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test works on Top minus the anchor's Top plus 53. Example:
                                ' an anchor at Top 200 and a drop at Top 150 give 150 - 200 + 53 =
                                ' 3, within 10, so the piece snaps to Top 147 with the anchor's
                                ' Left.
                                If triangle26_1.Top - ctrl.Top + 53 <= +10 And triangle26_1.Top - ctrl.Top + 53 >= -10 And triangle26_1.Left - ctrl.Left <= +10 And triangle26_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle26_1.Top = ctrl.Top - 53
                                        triangle26_1.Left = ctrl.Left
                                        triangle26_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle26_1.Top = triangle26_2.Top
                                        triangle26_1.Left = triangle26_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After this snap, a placed piece exactly 30 pixels to the left with colour 2 or 4 on
            ' its d key sets chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle26_1.Left - 30 = ctrl2.Left And triangle26_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle26_1.Top = triangle26_2.Top
                                            triangle26_1.Left = triangle26_2.Left
                                            triangle26_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A placed piece exactly 30 pixels to the right with colour 3 or 4 on its g key stores
            ' chiffre3g and sets trd3, the same flag as the left-hand neighbour.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle26_1.Left + 30 = ctrl3.Left And triangle26_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle26_1.Top = triangle26_2.Top
                                            triangle26_1.Left = triangle26_2.Left
                                            triangle26_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The occupancy test again, reached only when neither side mode snapped.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle26_1.Top = ctrl4.Top And triangle26_1.Left = ctrl4.Left And ctrl4.Name <> "triangle26_1" Then
                                    triangle26_1.Enabled = True
                                    triangle26_1.Top = triangle26_2.Top
                                    triangle26_1.Left = triangle26_2.Left
                                    triangle26_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The third-mode form's first row pairs the lower anchor's chiffre2h with chiffre1b.
            If trg3 = 1 Then
                Dim calculh As New calculseul
                calculh.Show()
                Timer2.Enabled = True
                valide.Text = 1
                If operation = 1 Then
                    calculh.chiffre1.Text = chiffre2h
                    calculh.chiffre2.Text = chiffre1b
                    calculh.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2h = 2 against chiffre1b = 4 fails the test, so the row
                    ' shows 4 - 2.
                    If chiffre2h > chiffre1b Then
                        calculh.chiffre1.Text = chiffre2h
                        calculh.chiffre2.Text = chiffre1b
                    Else
                        calculh.chiffre1.Text = chiffre1b
                        calculh.chiffre2.Text = chiffre2h
                    End If
                    calculh.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculh.chiffre1.Text = chiffre2h
                        calculh.chiffre2.Text = chiffre1b
                    Else
                        calculh.chiffre1.Text = chiffre1b
                        calculh.chiffre2.Text = chiffre2h
                    End If
                    calculh.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculh.chiffre1.Text = chiffre2h
                        calculh.chiffre2.Text = chiffre1b
                    Else
                        calculh.chiffre1.Text = chiffre1b
                        calculh.chiffre2.Text = chiffre2h
                    End If
                    calculh.signe1.Text = ":"
                End If

                ' The second row is filled when trd3 is 1, taking its operands from chiffre3d and
                ' chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculh.chiffre3.Text = chiffre3d
                        calculh.chiffre4.Text = chiffre1g
                        calculh.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculh.chiffre3.Text = chiffre3d
                            calculh.chiffre4.Text = chiffre1g
                        Else
                            calculh.chiffre3.Text = chiffre1g
                            calculh.chiffre4.Text = chiffre3d
                        End If
                        calculh.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculh.chiffre3.Text = chiffre3d
                            calculh.chiffre4.Text = chiffre1g
                        Else
                            calculh.chiffre3.Text = chiffre1g
                            calculh.chiffre4.Text = chiffre3d
                        End If
                        calculh.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculh.chiffre3.Text = chiffre3d
                            calculh.chiffre4.Text = chiffre1g
                        Else
                            calculh.chiffre3.Text = chiffre1g
                            calculh.chiffre4.Text = chiffre3d
                        End If
                        calculh.signe2.Text = ":"
                    End If
                End If


                ' The third row is filled from chiffre4h and chiffre1b when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculh.chiffre5.Text = chiffre4h
                        calculh.chiffre6.Text = chiffre1b
                        calculh.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculh.chiffre5.Text = chiffre4h
                            calculh.chiffre6.Text = chiffre1b
                        Else
                            calculh.chiffre5.Text = chiffre1b
                            calculh.chiffre6.Text = chiffre4h
                        End If
                        calculh.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculh.chiffre5.Text = chiffre4h
                            calculh.chiffre6.Text = chiffre1b
                        Else
                            calculh.chiffre5.Text = chiffre1b
                            calculh.chiffre6.Text = chiffre4h
                        End If
                        calculh.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculh.chiffre5.Text = chiffre4h
                            calculh.chiffre6.Text = chiffre1b
                        Else
                            calculh.chiffre5.Text = chiffre1b
                            calculh.chiffre6.Text = chiffre4h
                        End If
                        calculh.signe3.Text = ":"
                    End If
                End If

                ' Unused rows and, below, an unused total are blanked and disabled as in the other
                ' modes.
                If trd3 = 0 Then
                    calculh.chiffre3.Text = "/"
                    calculh.chiffre4.Text = "/"
                    calculh.resultat2.Text = "/"
                    calculh.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculh.chiffre5.Text = "/"
                    calculh.chiffre6.Text = "/"
                    calculh.resultat3.Text = "/"
                    calculh.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculh.total.Text = "/"
                    calculh.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculh.m1.Text = nombrechiffre & " " & "x"
                    calculh.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calculh.m3.Text = nombrechiffre & " " & "x"
                        calculh.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calculh.m5.Text = nombrechiffre & " " & "x"
                        calculh.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        ' The counter rises once for each release that reaches this point with a placement. Every
        ' rejection above leaves through Exit Sub first, so only accepted drops are counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no mode found an anchor, the piece returns to triangle26_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle26_1.Top = triangle26_2.Top
            triangle26_1.Left = triangle26_2.Left
        End If

    End Sub

End Class
