' Handles the mouse release on the draggable piece triangle47_1 in Panel1. A right click swaps it
' for triangle47_2. A drop tries to attach it to a piece already placed there, by comparing
' positions and edge colour codes. Three attempts run in order: right of an anchor, left of it,
' then on top of it, and each runs only if the earlier ones attached nothing. After a snap it
' looks for exact side and lower neighbours, rejects the drop if another placed piece holds the
' same spot, then opens a calculseul form with one arithmetic line per touching edge and bumps the
' placed-piece counter. The shared fields couleur1/couleur and chiffre carry keys and results
' between the loops and the couleur_triangle and chiffrage helpers.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A drop that matches no anchor ends with the piece moved to triangle47_2's location. A failed
    ''' colour or overlap check also moves it back, but it leaves the handler at once, so no result
    ''' form opens and the counter does not change.
    ''' </summary>
    Private Sub triangle47_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_1.MouseUpEvent
        ' A right click hides this piece and shows triangle47_2 in front. The snapping logic below
        ' does not run afterwards.
        If e.button = 2 Then
            ' The two controls swap visibility, and BringToFront lifts triangle47_2 above any
            ' overlapping controls in Panel1's z-order.
            triangle47_1.Visible = False
            triangle47_2.Visible = True
            triangle47_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; any button other than 1 or 2 still runs the
        ' snapping logic below with _mouseDown unchanged.
        If e.button = 1 Then _mouseDown = False
        ' All nine flags are cleared on every release. trg1, trg2 and trg3 record which of the
        ' three attempts attached the piece; the trd and trh flags of the same number record a
        ' side neighbour and a neighbour 53 px below found after that attachment.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this piece's own edges. chiffre1g pairs with a neighbour
        ' on its left, chiffre1d with one on its right, and chiffre1b with one below it; each pair
        ' becomes one line of the result form.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1b = 7
        ' First attempt. It scans each name triangle<a>_<b>, with a from 1 to 61 and even b (2, 4,
        ' 6), and walks all Panel1 controls for each name. The cost is 183 names times the number
        ' of controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = ("triangle") & a & ("_") & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must already be placed (disabled) and sit higher than
                        ' socle1.Top minus one piece height. For example, with socle1.Top 500 and
                        ' a height of 53, only controls with Top below 447 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives the key coul12_4d. The trailing letter picks
                            ' which edge of that piece is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & ("d")
                            ' couleur is read right after this call, and the checks below treat it
                            ' as the colour code for the key in couleur1.
                            Call couleur_triangle()
                            ' Drop tolerance is ±10 px around the slot 30 px right of the anchor.
                            ' With the anchor at Left 100, Top 200 and the piece at Left 138, Top
                            ' 195, the offsets are 138 - 130 = 8 and 195 - 200 = -5, both inside,
                            ' so the piece snaps to Left 130, Top 200.
                            If triangle47_1.Top - ctrl.Top <= 10 And triangle47_1.Top - ctrl.Top >= -10 And triangle47_1.Left - (ctrl.Left + 30) <= 10 And triangle47_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any code from 1 to 4 accepts the anchor's d edge. Any other
                                ' value rejects the drop, sends the piece back to triangle47_2's
                                ' spot and ends the handler before the other attempts run.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & ("d")
                                    ' chiffred is read right after chiffrage runs with this key
                                    ' and is copied into chiffre2d at once, because later
                                    ' chiffrage calls reuse the same shared fields.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot lets the neighbour checks below,
                                    ' which need exact coordinate equality, succeed.
                                    triangle47_1.Top = ctrl.Top
                                    triangle47_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. This is the same test
                                    ' every loop uses to recognise anchors and neighbours, so from
                                    ' here on the piece could match itself unless excluded by
                                    ' name.
                                    triangle47_1.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle47_1.Top = triangle47_2.Top
                                    triangle47_1.Left = triangle47_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece snapped, look for a placed piece exactly 30 px to its right at the same
        ' Top. There is no tolerance, because snapping assigns exact coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = ("triangle") & c & ("_") & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g edge is checked, and only codes 2 or 4 accept
                                ' it.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & ("g")
                                Call couleur_triangle()
                                ' The two exact-equality tests mean only a piece sitting precisely
                                ' one slot to the right counts; one that is 1 px off is ignored
                                ' rather than rejected.
                                If triangle47_1.Left + 30 = ctrl2.Left And triangle47_1.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & ("g")
                                        Call chiffrage()
                                        ' chiffre3g is kept for the second line of the form, where
                                        ' it pairs with chiffre1d, this piece's right edge.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle47_1.Top = triangle47_2.Top
                                        triangle47_1.Left = triangle47_2.Left
                                        ' A mismatch returns the piece and re-enables it, undoing
                                        ' the Enabled = False set by the snap, so it counts as
                                        ' unplaced again.
                                        triangle47_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The same exact-match search 53 px below (Top + 53, same Left) uses the neighbour's h
        ' edge. Only codes 1 or 4 accept it, and chiffre4h later pairs with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = ("triangle") & f & ("_") & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & ("h")
                                Call couleur_triangle()
                                If triangle47_1.Top + 53 = ctrl3.Top And triangle47_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & ("h")
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle47_1.Top = triangle47_2.Top
                                        triangle47_1.Left = triangle47_2.Left
                                        triangle47_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over odd suffixes 1, 3 and 5. A placed control at exactly this piece's Top
        ' and Left means the spot is taken, so the piece is re-enabled and sent back. The name
        ' test stops the piece from matching itself once it is disabled. This check runs whether
        ' or not the first attempt attached.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = ("triangle") & h & ("_") & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle47_1.Top = ctrl4.Top And triangle47_1.Left = ctrl4.Left And ctrl4.Name <> ("triangle47_1") Then
                                triangle47_1.Enabled = True
                                triangle47_1.Top = triangle47_2.Top
                                triangle47_1.Left = triangle47_2.Left
                                triangle47_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The form is built only after all rejection checks have passed. Each line holds a
        ' neighbour's number, a sign chosen by operation (1 +, 2 -, 3 x, 4 :) and this piece's
        ' matching edge number.
        If trg1 = 1 Then


            ' Each success creates a new calculseul instance. Show does not wait, so the handler
            ' fills the labels after the form is already visible.
            Dim resultats As New calculseul
            resultats.Show()
            Timer2.Enabled = True
            valide.Text = ("1")
            If operation = 1 Then
                ' Addition always shows the neighbour's number first.
                resultats.chiffre1.Text = chiffre2d
                resultats.chiffre2.Text = chiffre1g
                resultats.signe1.Text = ("+")
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. chiffre2d 5 with chiffre1g 2 shows 5 -
                ' 2, while chiffre2d 1 shows 2 - 1. On a tie, the else branch puts this piece's
                ' own value first.
                If chiffre2d > chiffre1g Then
                    resultats.chiffre1.Text = chiffre2d
                    resultats.chiffre2.Text = chiffre1g
                Else
                    resultats.chiffre1.Text = chiffre1g
                    resultats.chiffre2.Text = chiffre2d
                End If
                resultats.signe1.Text = ("-")
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd is in [0, 1), so Int(2 * Rnd + 1) is 1 or 2. Rnd 0.3 gives Int(1.6) = 1 and
                ' shows the neighbour's number first; Rnd 0.7 gives Int(2.4) = 2 and shows this
                ' piece's number first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    resultats.chiffre1.Text = chiffre2d
                    resultats.chiffre2.Text = chiffre1g
                Else
                    resultats.chiffre1.Text = chiffre1g
                    resultats.chiffre2.Text = chiffre2d
                End If
                resultats.signe1.Text = ("x")
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    resultats.chiffre1.Text = chiffre2d
                    resultats.chiffre2.Text = chiffre1g
                Else
                    resultats.chiffre1.Text = chiffre1g
                    resultats.chiffre2.Text = chiffre2d
                End If
                resultats.signe1.Text = (":")
            End If
            ' The second line is filled only when a right-hand neighbour was found. It pairs
            ' chiffre3g with chiffre1d under the same per-operation ordering rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    resultats.chiffre3.Text = chiffre3g
                    resultats.chiffre4.Text = chiffre1d
                    resultats.signe2.Text = ("+")
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resultats.chiffre3.Text = chiffre3g
                        resultats.chiffre4.Text = chiffre1d
                    Else
                        resultats.chiffre3.Text = chiffre1d
                        resultats.chiffre4.Text = chiffre3g
                    End If
                    resultats.signe2.Text = ("-")
                ElseIf operation = 3 Then
                    ' Each line gets its own coin flip, so the two lines of one form can order
                    ' their multiplication operands differently.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultats.chiffre3.Text = chiffre3g
                        resultats.chiffre4.Text = chiffre1d
                    Else
                        resultats.chiffre3.Text = chiffre1d
                        resultats.chiffre4.Text = chiffre3g
                    End If
                    resultats.signe2.Text = ("x")
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resultats.chiffre3.Text = chiffre3g
                        resultats.chiffre4.Text = chiffre1d
                    Else
                        resultats.chiffre3.Text = chiffre1d
                        resultats.chiffre4.Text = chiffre3g
                    End If
                    resultats.signe2.Text = (":")
                End If
            End If
            ' The third line is for the neighbour below and pairs chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    resultats.chiffre5.Text = chiffre4h
                    resultats.chiffre6.Text = chiffre1b
                    resultats.signe3.Text = ("+")
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        resultats.chiffre5.Text = chiffre4h
                        resultats.chiffre6.Text = chiffre1b
                    Else
                        resultats.chiffre5.Text = chiffre1b
                        resultats.chiffre6.Text = chiffre4h
                    End If
                    resultats.signe3.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultats.chiffre5.Text = chiffre4h
                        resultats.chiffre6.Text = chiffre1b
                    Else
                        resultats.chiffre5.Text = chiffre1b
                        resultats.chiffre6.Text = chiffre4h
                    End If
                    resultats.signe3.Text = ("x")
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        resultats.chiffre5.Text = chiffre4h
                        resultats.chiffre6.Text = chiffre1b
                    Else
                        resultats.chiffre5.Text = chiffre1b
                        resultats.chiffre6.Text = chiffre4h
                    End If
                    resultats.signe3.Text = (":")
                End If
            End If
            ' A missing side neighbour leaves its line showing "/" and disables resultat2, so only
            ' lines with a real pair stay active.
            If trd1 = 0 Then
                resultats.chiffre3.Text = ("/")
                resultats.chiffre4.Text = ("/")
                resultats.resultat2.Text = ("/")
                resultats.resultat2.Enabled = False
            End If
            ' The same placeholder treatment applies to the lower line and resultat3 when no piece
            ' lies 53 px below.
            If trh1 = 0 Then
                resultats.chiffre5.Text = ("/")
                resultats.chiffre6.Text = ("/")
                resultats.resultat3.Text = ("/")
                resultats.resultat3.Enabled = False
            End If
            ' When only the anchor line is present, total is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                resultats.total.Text = ("/")
                resultats.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label on an active line is prefixed with
            ' nombrechiffre and " x". The anchor line's m1 and m2 are always set, and the others
            ' only when their neighbour exists.
            If chiffremultiple = 1 Then
                resultats.m1.Text = nombrechiffre & (" x")
                resultats.m2.Text = nombrechiffre & (" x")
                If trd1 = 1 Then
                    resultats.m3.Text = nombrechiffre & (" x")
                    resultats.m4.Text = nombrechiffre & (" x")
                End If
                If trh1 = 1 Then
                    resultats.m5.Text = nombrechiffre & (" x")
                    resultats.m6.Text = nombrechiffre & (" x")
                End If
            End If
        End If
        ' Second attempt, run only when the first attached nothing. The piece may sit 30 px left
        ' of an anchor, so the ±10 px window is centred on ctrl.Left - 30, and the anchor's g edge
        ' must have code 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = ("triangle") & a & ("_") & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & ("g")
                                Call couleur_triangle()
                                ' Example: an anchor at Left 200, Top 100 and a piece at Left 175,
                                ' Top 104 give 175 - 170 = 5 and 4, so the piece snaps to Left
                                ' 170, Top 100.
                                If triangle47_1.Top - ctrl.Top <= 10 And triangle47_1.Top - ctrl.Top >= -10 And triangle47_1.Left - (ctrl.Left - 30) <= 10 And triangle47_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & ("g")
                                        Call chiffrage()
                                        ' chiffre2g pairs with chiffre1d, this piece's right edge,
                                        ' because the anchor lies to its right.
                                        chiffre2g = chiffreg
                                        triangle47_1.Top = ctrl.Top
                                        triangle47_1.Left = ctrl.Left - 30
                                        triangle47_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this left-side path and is
                                        ' not cleared anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle47_1.Top = triangle47_2.Top
                                        triangle47_1.Left = triangle47_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The side-neighbour search mirrors the first attempt. It looks for a placed piece
            ' exactly 30 px to the left, checked on its d edge with any code from 1 to 4, and
            ' yields chiffre3d to pair with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle") & c & ("_") & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & ("d")
                                    Call couleur_triangle()
                                    If triangle47_1.Left - 30 = ctrl2.Left And triangle47_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & ("d")
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle47_1.Top = triangle47_2.Top
                                            triangle47_1.Left = triangle47_2.Left
                                            triangle47_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour below is handled exactly as in the first attempt, filling chiffre4h
            ' and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle") & f & ("_") & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & ("h")
                                    Call couleur_triangle()
                                    If triangle47_1.Top + 53 = ctrl3.Top And triangle47_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & ("h")
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle47_1.Top = triangle47_2.Top
                                            triangle47_1.Left = triangle47_2.Left
                                            triangle47_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap rejection as after the first attempt. It also runs when
            ' this attempt found no anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle") & h & ("_") & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_1.Top = ctrl4.Top And triangle47_1.Left = ctrl4.Left And ctrl4.Name <> ("triangle47_1") Then
                                    triangle47_1.Enabled = True
                                    triangle47_1.Top = triangle47_2.Top
                                    triangle47_1.Left = triangle47_2.Left
                                    triangle47_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Result form for a left-side attachment. The anchor line pairs chiffre2g with
            ' chiffre1d, the side line pairs chiffre3d with chiffre1g, and the lower line pairs
            ' chiffre4h with chiffre1b.
            If trg2 = 1 Then


                Dim resultats2 As New calculseul
                resultats2.Show()
                Timer2.Enabled = True
                valide.Text = ("1")
                If operation = 1 Then
                    resultats2.chiffre1.Text = chiffre2g
                    resultats2.chiffre2.Text = chiffre1d
                    resultats2.signe1.Text = ("+")
                ElseIf operation = 2 Then
                    ' Subtraction and division again show the larger value first, and
                    ' multiplication flips a coin per line.
                    If chiffre2g > chiffre1d Then
                        resultats2.chiffre1.Text = chiffre2g
                        resultats2.chiffre2.Text = chiffre1d
                    Else
                        resultats2.chiffre1.Text = chiffre1d
                        resultats2.chiffre2.Text = chiffre2g
                    End If
                    resultats2.signe1.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultats2.chiffre1.Text = chiffre2g
                        resultats2.chiffre2.Text = chiffre1d
                    Else
                        resultats2.chiffre1.Text = chiffre1d
                        resultats2.chiffre2.Text = chiffre2g
                    End If
                    resultats2.signe1.Text = ("x")
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultats2.chiffre1.Text = chiffre2g
                        resultats2.chiffre2.Text = chiffre1d
                    Else
                        resultats2.chiffre1.Text = chiffre1d
                        resultats2.chiffre2.Text = chiffre2g
                    End If
                    resultats2.signe1.Text = (":")
                End If
                ' The side line appears only when a left neighbour was found; the comparisons use
                ' chiffre3d against this piece's left edge number.
                If trd2 = 1 Then
                    If operation = 1 Then
                        resultats2.chiffre3.Text = chiffre3d
                        resultats2.chiffre4.Text = chiffre1g
                        resultats2.signe2.Text = ("+")
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultats2.chiffre3.Text = chiffre3d
                            resultats2.chiffre4.Text = chiffre1g
                        Else
                            resultats2.chiffre3.Text = chiffre1g
                            resultats2.chiffre4.Text = chiffre3d
                        End If
                        resultats2.signe2.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultats2.chiffre3.Text = chiffre3d
                            resultats2.chiffre4.Text = chiffre1g
                        Else
                            resultats2.chiffre3.Text = chiffre1g
                            resultats2.chiffre4.Text = chiffre3d
                        End If
                        resultats2.signe2.Text = ("x")
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultats2.chiffre3.Text = chiffre3d
                            resultats2.chiffre4.Text = chiffre1g
                        Else
                            resultats2.chiffre3.Text = chiffre1g
                            resultats2.chiffre4.Text = chiffre3d
                        End If
                        resultats2.signe2.Text = (":")
                    End If
                End If
                ' The lower line appears only when trh2 is 1 and pairs chiffre4h with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        resultats2.chiffre5.Text = chiffre4h
                        resultats2.chiffre6.Text = chiffre1b
                        resultats2.signe3.Text = ("+")
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultats2.chiffre5.Text = chiffre4h
                            resultats2.chiffre6.Text = chiffre1b
                        Else
                            resultats2.chiffre5.Text = chiffre1b
                            resultats2.chiffre6.Text = chiffre4h
                        End If
                        resultats2.signe3.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultats2.chiffre5.Text = chiffre4h
                            resultats2.chiffre6.Text = chiffre1b
                        Else
                            resultats2.chiffre5.Text = chiffre1b
                            resultats2.chiffre6.Text = chiffre4h
                        End If
                        resultats2.signe3.Text = ("x")
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultats2.chiffre5.Text = chiffre4h
                            resultats2.chiffre6.Text = chiffre1b
                        Else
                            resultats2.chiffre5.Text = chiffre1b
                            resultats2.chiffre6.Text = chiffre4h
                        End If
                        resultats2.signe3.Text = (":")
                    End If
                End If
                ' Lines with no neighbour get the same "/" placeholders and disabled answer fields
                ' as in the first form.
                If trd2 = 0 Then
                    resultats2.chiffre3.Text = ("/")
                    resultats2.chiffre4.Text = ("/")
                    resultats2.resultat2.Text = ("/")
                    resultats2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    resultats2.chiffre5.Text = ("/")
                    resultats2.chiffre6.Text = ("/")
                    resultats2.resultat3.Text = ("/")
                    resultats2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    resultats2.total.Text = ("/")
                    resultats2.total.Enabled = False
                End If
                ' The multiplier prefixes follow the same rule, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    resultats2.m1.Text = nombrechiffre & (" x")
                    resultats2.m2.Text = nombrechiffre & (" x")
                    If trd2 = 1 Then
                        resultats2.m3.Text = nombrechiffre & (" x")
                        resultats2.m4.Text = nombrechiffre & (" x")
                    End If
                    If trh2 = 1 Then
                        resultats2.m5.Text = nombrechiffre & (" x")
                        resultats2.m6.Text = nombrechiffre & (" x")
                    End If
                End If

            End If
        End If
        ' Third attempt, run only when neither side attachment happened: the piece may sit on top
        ' of an anchor. The window is centred on ctrl.Top - 53. An anchor at Top 200 and a piece
        ' at Top 150 give 150 - 200 + 53 = 3, inside ±10, so the piece snaps to Top 147 at the
        ' anchor's Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = ("triangle") & a & ("_") & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & ("h")
                                Call couleur_triangle()
                                If triangle47_1.Top - ctrl.Top + 53 <= 10 And triangle47_1.Top - ctrl.Top + 53 >= -10 And triangle47_1.Left - ctrl.Left <= 10 And triangle47_1.Left - ctrl.Left >= -10 Then
                                    ' The anchor's h edge must have code 1 or 4. chiffre2h is
                                    ' later paired with chiffre1b, because the anchor lies below
                                    ' this piece.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & ("h")
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle47_1.Top = ctrl.Top - 53
                                        triangle47_1.Left = ctrl.Left
                                        triangle47_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle47_1.Top = triangle47_2.Top
                                        triangle47_1.Left = triangle47_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' A neighbour exactly 30 px to the left is checked on its d edge as in the second
            ' attempt, and a match fills chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle") & c & ("_") & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & ("d")
                                    Call couleur_triangle()
                                    If triangle47_1.Left - 30 = ctrl2.Left And triangle47_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & ("d")
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle47_1.Top = triangle47_2.Top
                                            triangle47_1.Left = triangle47_2.Left
                                            triangle47_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A neighbour exactly 30 px to the right is accepted on codes 2 or 4 for its g edge,
            ' and a match also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle") & f & ("_") & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & ("g")
                                    Call couleur_triangle()
                                    If triangle47_1.Left + 30 = ctrl3.Left And triangle47_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & ("g")
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle47_1.Top = triangle47_2.Top
                                            triangle47_1.Left = triangle47_2.Left
                                            triangle47_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap rejection by odd suffix runs before the form is built.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle") & h & ("_") & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_1.Top = ctrl4.Top And triangle47_1.Left = ctrl4.Left And ctrl4.Name <> ("triangle47_1") Then
                                    triangle47_1.Enabled = True
                                    triangle47_1.Top = triangle47_2.Top
                                    triangle47_1.Left = triangle47_2.Left
                                    triangle47_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Result form for an attachment above an anchor. The anchor line pairs chiffre2h with
            ' chiffre1b, and when trd3 is set the side line shows chiffre3d with chiffre1g.
            If trg3 = 1 Then

                Dim resultats3 As New calculseul
                resultats3.Show()
                Timer2.Enabled = True
                valide.Text = ("1")
                If operation = 1 Then
                    resultats3.chiffre1.Text = chiffre2h
                    resultats3.chiffre2.Text = chiffre1b
                    resultats3.signe1.Text = ("+")
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        resultats3.chiffre1.Text = chiffre2h
                        resultats3.chiffre2.Text = chiffre1b
                    Else
                        resultats3.chiffre1.Text = chiffre1b
                        resultats3.chiffre2.Text = chiffre2h
                    End If
                    resultats3.signe1.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultats3.chiffre1.Text = chiffre2h
                        resultats3.chiffre2.Text = chiffre1b
                    Else
                        resultats3.chiffre1.Text = chiffre1b
                        resultats3.chiffre2.Text = chiffre2h
                    End If
                    resultats3.signe1.Text = ("x")
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        resultats3.chiffre1.Text = chiffre2h
                        resultats3.chiffre2.Text = chiffre1b
                    Else
                        resultats3.chiffre1.Text = chiffre1b
                        resultats3.chiffre2.Text = chiffre2h
                    End If
                    resultats3.signe1.Text = (":")
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        resultats3.chiffre3.Text = chiffre3d
                        resultats3.chiffre4.Text = chiffre1g
                        resultats3.signe2.Text = ("+")
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultats3.chiffre3.Text = chiffre3d
                            resultats3.chiffre4.Text = chiffre1g
                        Else
                            resultats3.chiffre3.Text = chiffre1g
                            resultats3.chiffre4.Text = chiffre3d
                        End If
                        resultats3.signe2.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultats3.chiffre3.Text = chiffre3d
                            resultats3.chiffre4.Text = chiffre1g
                        Else
                            resultats3.chiffre3.Text = chiffre1g
                            resultats3.chiffre4.Text = chiffre3d
                        End If
                        resultats3.signe2.Text = ("x")
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultats3.chiffre3.Text = chiffre3d
                            resultats3.chiffre4.Text = chiffre1g
                        Else
                            resultats3.chiffre3.Text = chiffre1g
                            resultats3.chiffre4.Text = chiffre3d
                        End If
                        resultats3.signe2.Text = (":")
                    End If
                End If
                ' The lower line is filled only when trh3 is 1, pairing chiffre4h with chiffre1b
                ' as in the other forms.
                If trh3 = 1 Then
                    If operation = 1 Then
                        resultats3.chiffre5.Text = chiffre4h
                        resultats3.chiffre6.Text = chiffre1b
                        resultats3.signe3.Text = ("+")
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultats3.chiffre5.Text = chiffre4h
                            resultats3.chiffre6.Text = chiffre1b
                        Else
                            resultats3.chiffre5.Text = chiffre1b
                            resultats3.chiffre6.Text = chiffre4h
                        End If
                        resultats3.signe3.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultats3.chiffre5.Text = chiffre4h
                            resultats3.chiffre6.Text = chiffre1b
                        Else
                            resultats3.chiffre5.Text = chiffre1b
                            resultats3.chiffre6.Text = chiffre4h
                        End If
                        resultats3.signe3.Text = ("x")
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultats3.chiffre5.Text = chiffre4h
                            resultats3.chiffre6.Text = chiffre1b
                        Else
                            resultats3.chiffre5.Text = chiffre1b
                            resultats3.chiffre6.Text = chiffre4h
                        End If
                        resultats3.signe3.Text = (":")
                    End If
                End If
                ' Lines without a neighbour are set to "/" and their answer fields are disabled,
                ' the same as in the first two forms.
                If trd3 = 0 Then
                    resultats3.chiffre3.Text = ("/")
                    resultats3.chiffre4.Text = ("/")
                    resultats3.resultat2.Text = ("/")
                    resultats3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resultats3.chiffre5.Text = ("/")
                    resultats3.chiffre6.Text = ("/")
                    resultats3.resultat3.Text = ("/")
                    resultats3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    resultats3.total.Text = ("/")
                    resultats3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    resultats3.m1.Text = nombrechiffre & (" x")
                    resultats3.m2.Text = nombrechiffre & (" x")
                    If trd3 = 1 Then
                        resultats3.m3.Text = nombrechiffre & (" x")
                        resultats3.m4.Text = nombrechiffre & (" x")
                    End If
                    If trh3 = 1 Then
                        resultats3.m5.Text = nombrechiffre & (" x")
                        resultats3.m6.Text = nombrechiffre & (" x")
                    End If
                End If

            End If
        End If
        ' Any attachment counts once, whichever attempt succeeded, and the running total is
        ' written to compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = (compteurtriangle)
        End If
        ' With no attachment at all, the piece goes back to triangle47_2's location. Nothing in
        ' this call disabled it, so its Enabled state is untouched.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle47_1.Top = triangle47_2.Top
            triangle47_1.Left = triangle47_2.Left
        End If
    End Sub
End Class
