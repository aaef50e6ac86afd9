' Handles the drop of the draggable piece triangle31_3 on Panel1 by snapping it next to a piece
' that is already placed, checking colour codes, and then opening a calculseul window with one
' arithmetic row for each edge that touches another piece. Three snap attempts run in order: an
' anchor about 30 px to the left, then one about 30 px to the right, then one about 53 px below.
' Each later attempt runs only if the earlier ones found no anchor. The steps share class-level
' state: a coul… name in couleur1 is followed by a call to couleur_triangle, and the code then
' reads couleur; a name in chiffre is followed by a call to chiffrage, and the code then reads
' chiffred, chiffreg or chiffreh. The trg*, trd* and trh* flags record which edges matched. A
' colour mismatch or an overlap sends the piece back to triangle31_2's position and ends the
' handler early; a successful snap increments the on-screen counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' A right-button release swaps this piece for triangle31_4 and brings that one forward; the
    ''' placement checks below do not run for triangle31_3. A left-button release ends the drag.
    ''' </summary>
    Private Sub triangle31_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_3.MouseUpEvent
        If e.button = 2 Then
            triangle31_3.Visible = False
            triangle31_4.Visible = True
            triangle31_4.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears _mouseDown. A release with any button other than 1 or
        ' 2 leaves _mouseDown as it is but still runs every placement check below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared in this handler, so they keep their values between drops.
        ' Zeroing them here stops a previous drop's matches from leaking into this one. trg1, trg2
        ' and trg3 mark which of the three snap attempts found an anchor; the trd* and trh* flags
        ' mark further neighbours found after that snap.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers this piece contributes to the calculation. chiffre1g is always
        ' paired with a neighbour's d value, chiffre1d with a neighbour's g value, and chiffre1b
        ' with the h value of the piece touching it vertically.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1b = 2
        ' First attempt: find a placed piece about 30 px to the left. Each candidate name
        ' triangleA_B, with A from 1 to 61 and B in 2, 4, 6, is checked against every control in
        ' Panel1. Names that match no control are skipped. Scanning continues after a snap, so a
        ' later anchor that also passes the tolerance test overwrites chiffre2d and the snapped
        ' position.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. A piece whose Top is not
                        ' above socle1.Top minus one triangle1_1 height is ignored, so a piece
                        ' lying that low cannot act as an anchor.
                        If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter "triangle" prefix, so
                            ' triangle12_4 gives coul12_4d. After couleur_triangle is called, the
                            ' code reads the result from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The piece must lie within 10 px, both vertically and horizontally,
                            ' of the point 30 px right of the anchor. Example: anchor at Left 200,
                            ' Top 100 and a drop at Left 236, Top 95 give 236-230=6 and 95-100=-5.
                            ' Both are within ±10, so the piece snaps to Left 230, Top 100.
                            If triangle31_3.Top - ctrl.Top <= 10 And triangle31_3.Top - ctrl.Top >= -10 And triangle31_3.Left - (ctrl.Left + 30) <= 10 And triangle31_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour 4 is accepted on every side checked in this handler.
                                ' Colours 1, 2 and 3 are each accepted only for the d, g and h
                                ' suffix respectively.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre is given the same coulA_Bd name so that chiffrage
                                    ' works on the anchor just found. chiffred is copied to
                                    ' chiffre2d at once, because later chiffrage calls in this
                                    ' handler reuse the shared result fields.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap uses the anchor's exact coordinates, so the
                                    ' neighbour scans that follow can compare positions with
                                    ' strict equality instead of a tolerance.
                                    triangle31_3.Top = ctrl.Top
                                    triangle31_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. This is the same
                                    ' test the scans use to recognise anchors, so the piece can
                                    ' itself anchor later drops.
                                    triangle31_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece jumps back to triangle31_2's
                                    ' position and the handler ends. The counter and the
                                    ' calculseul window are left untouched.
                                    triangle31_3.Top = triangle31_2.Top
                                    triangle31_3.Left = triangle31_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second step of the first attempt: look for a placed even-suffixed piece exactly 30 px to
        ' the right on the same row, and test it on its g colour (2 or 4).
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle31_3.Left + 30 = ctrl2.Left And triangle31_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here undoes the whole drop. The snapped piece
                                        ' returns to triangle31_2's position and is enabled again
                                        ' so it can be dragged once more.
                                        triangle31_3.Top = triangle31_2.Top
                                        triangle31_3.Left = triangle31_2.Left
                                        triangle31_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third step: a placed piece exactly 53 px below at the same Left, tested on its h colour
        ' (3 or 4). A match supplies chiffre4h for the third calculation row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle31_3.Top + 53 = ctrl3.Top And triangle31_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle31_3.Top = triangle31_2.Top
                                        triangle31_3.Left = triangle31_2.Left
                                        triangle31_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard, run whether or not an anchor was found. If any disabled odd-suffixed
        ' piece (1, 3 or 5) sits exactly at this piece's position, the drop is rejected.
        ' triangle31_3 is excluded by name because its suffix is 3, and once snapped and disabled
        ' it would otherwise match itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            If triangle31_3.Top = ctrl4.Top And triangle31_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle31_3" Then
                                ' The piece is enabled and moved back before Exit Sub, so a drop
                                ' onto an occupied spot changes neither the counter nor any
                                ' window.
                                triangle31_3.Enabled = True
                                triangle31_3.Top = triangle31_2.Top
                                triangle31_3.Left = triangle31_2.Left
                                triangle31_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A calculseul window is created and shown only after every check has passed. In this
        ' attempt its first row pairs the anchor's chiffre2d with this piece's chiffre1g.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation chooses the sign. For 1 the numbers appear in the order given; for 2 and 4
            ' the larger number comes first; for 3 the order is random. Example: operation 2 with
            ' chiffre2d 5 and chiffre1g 8 fails 5 > 8, so the row reads 8 - 5. Any other operation
            ' value leaves the row's numbers and sign empty.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize with no argument reseeds from the system timer. Rnd returns a value in
                ' [0,1), so 2*Rnd()+1 lies in [1,3) and Int gives 1 or 2. The result only decides
                ' which factor is written first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' The second row follows the same operation rules and is filled only when the
            ' right-hand neighbour matched. It pairs that neighbour's chiffre3g with this piece's
            ' chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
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
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
            ' The third row pairs chiffre4h from the piece below with this piece's chiffre1b,
            ' using the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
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
                    mul = Int(2 * Rnd() + 1)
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
            ' A row with no matched neighbour shows "/" in its numbers and its result, and its
            ' result field is disabled, so only real pairs can be answered.
            If trd1 = 0 Then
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
            ' The total field is disabled only when both extra rows are empty, which means the
            ' calculation has a single row.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, both numbers of each filled row get the prefix
            ' nombrechiffre followed by " x". The m labels of rows shown as "/" are not touched.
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

        ' Second attempt, run only when the first found no anchor: the anchor must lie about 30 px
        ' to the right. The tolerance window is therefore centred on ctrl.Left - 30, and the
        ' anchor's g colour (2 or 4) is checked instead of d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 300, Top 100 and a drop at Left 265, Top
                                ' 108 give 265-270=-5 and 108-100=8. Both are within ±10, so the
                                ' piece snaps to Left 270, Top 100.
                                If triangle31_3.Top - ctrl.Top <= 10 And triangle31_3.Top - ctrl.Top >= -10 And triangle31_3.Left - (ctrl.Left - 30) <= 10 And triangle31_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle31_3.Top = ctrl.Top
                                        triangle31_3.Left = ctrl.Left - 30
                                        triangle31_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt. Nothing in this
                                        ' handler reads it, so it reaches other code only through
                                        ' shared state.
                                        gauche = 1
                                    Else
                                        ' As in the first attempt, a wrong anchor colour returns
                                        ' the piece to triangle31_2's position and ends the
                                        ' handler before any neighbour scan.
                                        triangle31_3.Top = triangle31_2.Top
                                        triangle31_3.Left = triangle31_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the anchor now on the right, the other side is the piece exactly 30 px to the
            ' left. It is tested on its d colour (1 or 4), and a match feeds chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle31_3.Left - 30 = ctrl2.Left And triangle31_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatch on the left neighbour cancels the snap:
                                            ' the piece is moved back and re-enabled.
                                            triangle31_3.Top = triangle31_2.Top
                                            triangle31_3.Left = triangle31_2.Left
                                            triangle31_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same below-neighbour test as the first attempt. It writes the shared chiffre4h and
            ' sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle31_3.Top + 53 = ctrl3.Top And triangle31_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle31_3.Top = triangle31_2.Top
                                            triangle31_3.Left = triangle31_2.Left
                                            triangle31_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard is repeated for the position this attempt produced. It also runs
            ' when this attempt found no anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle31_3.Top = ctrl4.Top And triangle31_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle31_3" Then
                                    triangle31_3.Enabled = True
                                    triangle31_3.Top = triangle31_2.Top
                                    triangle31_3.Left = triangle31_2.Left
                                    triangle31_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows mirror the first attempt with the sides swapped: chiffre2g meets chiffre1d in
            ' row one, and chiffre3d meets chiffre1g in row two. Row three still pairs chiffre4h
            ' with chiffre1b.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for subtraction or division: chiffre2g 9 and chiffre1d 2 pass 9 > 2,
                    ' so the row reads 9 then 2. On a tie the Else branch puts chiffre1d first,
                    ' which shows the same number twice either way.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
                If trd2 = 1 Then
                    If operation = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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
                If trh2 = 1 Then
                    If operation = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Empty rows are blanked and disabled by the same rules as in the first attempt,
                ' now driven by trd2 and trh2.
                If trd2 = 0 Then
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

        ' Third attempt, run only when neither side found an anchor: the anchor must lie 53 px
        ' below. The term Top - ctrl.Top + 53 is zero when this piece sits exactly 53 px above the
        ' anchor. Example: anchor Top 300 and a drop at Top 250 give 250-300+53 = 3, within ±10,
        ' so the piece snaps to Top 247 and takes the anchor's Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor is checked on its h colour (3 or 4), the same
                                ' suffix used for the piece below in the other two attempts.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle31_3.Top - ctrl.Top + 53 <= 10 And triangle31_3.Top - ctrl.Top + 53 >= -10 And triangle31_3.Left - ctrl.Left <= 10 And triangle31_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h holds the anchor's number for row one, where
                                        ' it is paired with this piece's chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle31_3.Top = ctrl.Top - 53
                                        triangle31_3.Left = ctrl.Left
                                        triangle31_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A wrong colour on the lower anchor sends the piece back
                                        ' to triangle31_2's position without touching any flag
                                        ' beyond the reset values.
                                        triangle31_3.Top = triangle31_2.Top
                                        triangle31_3.Left = triangle31_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a vertical snap both side neighbours are looked for. This scan takes the piece
            ' exactly 30 px to the left, on its d colour (1 or 4), into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle31_3.Left - 30 = ctrl2.Left And triangle31_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle31_3.Top = triangle31_2.Top
                                            triangle31_3.Left = triangle31_2.Left
                                            triangle31_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This scan takes the piece exactly 30 px to the right, on its g colour (2 or 4), into
            ' chiffre3g. It sets the same trd3 flag as the left-hand scan.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle31_3.Left + 30 = ctrl3.Left And triangle31_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            ' As with the other neighbour scans, a colour mismatch
                                            ' cancels the vertical snap and re-enables the piece
                                            ' for another drag.
                                            triangle31_3.Top = triangle31_2.Top
                                            triangle31_3.Left = triangle31_2.Left
                                            triangle31_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Final overlap guard for the vertical attempt, using the same exact-position test
            ' against odd-suffixed pieces.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle31_3.Top = ctrl4.Top And triangle31_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle31_3" Then
                                    triangle31_3.Enabled = True
                                    triangle31_3.Top = triangle31_2.Top
                                    triangle31_3.Left = triangle31_2.Left
                                    triangle31_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the lower anchor's chiffre2h with chiffre1b. Row two is driven by trd3
            ' and pairs chiffre3d with chiffre1g. Row three is driven by trh3 and pairs chiffre4h
            ' with chiffre1b.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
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
                    mul = Int(2 * Rnd() + 1)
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
                If trd3 = 1 Then
                    If operation = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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
                    If operation = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Blanking rules match the earlier attempts: "/" in unused rows, their results
                ' disabled, and the total disabled only when both extra rows are unused.
                If trd3 = 0 Then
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

        ' Execution reaches this point only if no Exit Sub fired, so the counter advances once per
        ' accepted drop, whichever attempt succeeded. compteur displays the running total kept in
        ' compteurtriangle.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' A drop near no anchor at all also ends here. The piece returns to triangle31_2's
        ' position and stays enabled, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle31_3.Top = triangle31_2.Top
            triangle31_3.Left = triangle31_2.Left
        End If

    End Sub
End Class
