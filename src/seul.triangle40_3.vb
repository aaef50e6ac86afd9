' Handles the release of the draggable piece triangle40_3 on Panel1. It tries to snap the piece
' against a locked piece, checks which other edges then touch locked pieces, and opens a
' calculseul form that lists the number pairs found on those edges. Three anchor searches run in
' order: a locked piece to the left, then one to the right, then one below, and each later search
' runs only if the earlier ones found nothing. Every search rebuilds names of the form triangleN_M
' and compares them against all of Panel1.Controls, accepts or rejects an edge by reading couleur
' after calling couleur_triangle, and takes numbers from chiffrage into the chiffre fields. A
' rejection moves the piece back to triangle40_2's position and leaves the handler, while an
' accepted drop disables the piece, which every search here treats as placed, and raises the
' on-screen counter.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs on every button release over triangle40_3; after the right-button branch, any other
    ''' release, not only a left one, goes on into the placement searches.
    ''' </summary>
    Private Sub triangle40_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_3.MouseUpEvent
        ' A right-button release hides this piece and shows triangle40_4 in front of the panel's
        ' other controls. The snap logic below does not run for triangle40_3.
        If e.button = 2 Then
            triangle40_3.Visible = False
            triangle40_4.Visible = True
            triangle40_4.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown, yet the searches below still run for every non-right
        ' release.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not declared in this handler, so values from an earlier drop would
        ' survive without this reset. trg1, trg2 and trg3 record which anchor search placed the
        ' piece, and the trd and trh flags record whether a second or third edge touches an
        ' accepted neighbour.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' Fixed numbers on triangle40_3's own edges, suffixed g, d and b; each accepted neighbour
        ' number is later paired with one of them on the form, for example chiffre2d with
        ' chiffre1g in the first search.
        chiffre1g = 8
        chiffre1d = 8
        chiffre1b = 7
        ' First search: the anchor is a locked piece whose Left is 30 less than triangle40_3's, so
        ' the piece lands against that anchor's right side. Only suffixes 2, 4 and 6 are tried,
        ' which gives 61 × 3 = 183 names, and each name is matched by scanning all of
        ' Panel1.Controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    ' Enabled = False marks a placed piece. An anchor must sit at least one
                    ' triangle1_1 height above socle1: with socle1.Top 500 and a height of 50,
                    ' only tops below 450 qualify.
                    If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                        ' Mid from position 9 drops the eight letters of "triangle", so
                        ' triangle12_4 yields coul12_4d. couleur_triangle receives that name
                        ' through couleur1, and couleur is read right after the call.
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                        couleur_triangle()
                        ' A drop counts when the piece lies within 10 px of the snap spot on both
                        ' axes. With ctrl at Top 100 and Left 200, the spot is Top 100, Left 230,
                        ' so a drop at Top 107, Left 235 matches (differences 7 and 5), but Left
                        ' 245 does not (difference 15).
                        If triangle40_3.Top - ctrl.Top <= 10 And triangle40_3.Top - ctrl.Top >= -10 And triangle40_3.Left - (ctrl.Left + 30) <= 10 And triangle40_3.Left - (ctrl.Left + 30) >= -10 Then
                            ' Value 4 passes every edge test in this handler, while 1, 2 and 3
                            ' each pass only on edges named with suffix g, d and h respectively.
                            If couleur = 2 Or couleur = 4 Then
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                ' chiffrage receives the name through chiffre, and chiffred is
                                ' read afterwards as the neighbour's number on this edge.
                                chiffrage()
                                chiffre2d = chiffred
                                ' The snap sets the exact offset because the neighbour and overlap
                                ' checks below compare positions with = and allow no tolerance.
                                triangle40_3.Top = ctrl.Top
                                triangle40_3.Left = ctrl.Left + 30
                                ' Disabling locks the piece, so the searches below, and any scan
                                ' that uses the same Enabled test, treat it as placed.
                                triangle40_3.Enabled = False
                                trg1 = 1
                            Else
                                ' A rejected anchor sends the piece back to triangle40_2's
                                ' position and stops at once, so no form opens and the counter
                                ' stays unchanged.
                                triangle40_3.Top = triangle40_2.Top
                                triangle40_3.Left = triangle40_2.Left
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second edge for the first search: a locked piece exactly 30 px to the right on the same
        ' row. A piece snapped at Left 230 looks for one at Left 260, with no socle1 limit, and
        ' finding none just leaves trd1 at 0.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                            ' This edge reads the neighbour's g-suffixed name, the side that faces
                            ' triangle40_3.
                            couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                            couleur_triangle()
                            ' Because the piece was snapped to an exact Left, the neighbour must
                            ' sit at exactly Left + 30 on the same Top; a piece 1 px off is
                            ' ignored.
                            If triangle40_3.Left + 30 = ctrl2.Left And triangle40_3.Top = ctrl2.Top Then
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                    chiffrage()
                                    ' The accepted number goes to chiffre3g for the form's second
                                    ' row.
                                    chiffre3g = chiffreg
                                    trd1 = 1
                                Else
                                    ' A rejection here also undoes the lock set during the snap,
                                    ' because the piece is already disabled by this point.
                                    triangle40_3.Top = triangle40_2.Top
                                    triangle40_3.Left = triangle40_2.Left
                                    triangle40_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third edge: a locked piece 53 px lower in the same column, for example Top 153 under a
        ' piece snapped at Top 100, tested with suffix h and couleur 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                            couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                            couleur_triangle()
                            If triangle40_3.Top + 53 = ctrl3.Top And triangle40_3.Left = ctrl3.Left Then
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                    chiffrage()
                                    ' Stored for the third row, which pairs it with chiffre1b.
                                    chiffre4h = chiffreh
                                    trh1 = 1
                                Else
                                    triangle40_3.Top = triangle40_2.Top
                                    triangle40_3.Left = triangle40_2.Left
                                    triangle40_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap test: a locked piece with an odd suffix (1, 3 or 5) at exactly the same Top and
        ' Left means the spot is taken, so the piece is sent back and re-enabled. The name test
        ' excludes triangle40_3 itself, which has odd suffix 3 and, once locked, would always
        ' match its own position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                        If triangle40_3.Top = ctrl4.Top And triangle40_3.Left = ctrl4.Left And ctrl4.Name <> "triangle40_3" Then
                            triangle40_3.Enabled = True
                            triangle40_3.Top = triangle40_2.Top
                            triangle40_3.Left = triangle40_2.Left
                            triangle40_3.Enabled = True
                            Exit Sub
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' Each accepted drop creates and shows a new calculseul form, and its fields are
            ' filled after it is shown. Earlier forms are not closed here.
            Dim calculseul1 As New calculseul()
            calculseul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign: 1 for +, 2 for -, 3 for x and 4 for :. Any other value
            ' leaves this row's numbers and sign as the new form created them.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - and :, the larger number goes first: with chiffre2d 3 and chiffre1g 8 the
                ' row reads 8 - 3. Equal values take the else branch, which gives the same text
                ' either way.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For x the order is random. Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1)
                ' is 1 or 2; a draw of 0.73 gives Int(2.46) = 2 and puts chiffre1g first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' The second row is filled only when the right-hand neighbour was accepted. It pairs
            ' chiffre3g with chiffre1d under the same ordering rules as the first row.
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
                    ' Each x row makes its own draw, so the rows of one form can come out in
                    ' different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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
            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b.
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
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    ' Division example: chiffre4h 2 against chiffre1b 7 fails the test and shows 7
                    ' : 2.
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
            ' A row with no accepted neighbour shows "/" and its result box is disabled, so only
            ' edges that really touch are asked.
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
            ' With both extra rows absent, the total box is disabled too, and only the first row
            ' is left to answer.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's two numbers get a label such as "3 x"
            ' for nombrechiffre 3; the labels of rows shown as "/" are left as they were.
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
        ' Second search, run only when the first found no anchor. The anchor now lies 30 px to the
        ' right, and the anchor edge is tested with suffix g and couleur 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        ' The socle1 limit applies to anchors here as in the first search.
                        If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                            couleur_triangle()
                            ' The snap spot is ctrl.Left - 30: with ctrl at Left 300 the spot is
                            ' Left 270, and a drop at Left 262 matches (difference -8).
                            If triangle40_3.Top - ctrl.Top <= 10 And triangle40_3.Top - ctrl.Top >= -10 And triangle40_3.Left - (ctrl.Left - 30) <= 10 And triangle40_3.Left - (ctrl.Left - 30) >= -10 Then
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                    chiffrage()
                                    chiffre2g = chiffreg
                                    triangle40_3.Top = ctrl.Top
                                    triangle40_3.Left = ctrl.Left - 30
                                    triangle40_3.Enabled = False
                                    trg2 = 1
                                    gauche = 1
                                Else
                                    triangle40_3.Top = triangle40_2.Top
                                    triangle40_3.Left = triangle40_2.Left
                                    ' No lock was set in this branch yet, so the piece only needs
                                    ' moving back before the early return.
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second edge here is a locked piece exactly 30 px to the left, tested with suffix
            ' d and couleur 2 or 4, and it fills chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()
                                ' The exact comparison relies on the snap above having set Left to
                                ' ctrl.Left - 30.
                                If triangle40_3.Left - 30 = ctrl2.Left And triangle40_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd2 = 1
                                    Else
                                        ' Rejecting this edge also clears the lock from the snap
                                        ' before returning.
                                        triangle40_3.Top = triangle40_2.Top
                                        triangle40_3.Left = triangle40_2.Left
                                        triangle40_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same lower-neighbour test as in the first search; it writes the same chiffre4h
            ' field and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle40_3.Top + 53 = ctrl3.Top And triangle40_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh2 = 1
                                    Else
                                        triangle40_3.Top = triangle40_2.Top
                                        triangle40_3.Left = triangle40_2.Left
                                        triangle40_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap test is repeated here because this search can leave the piece at a
            ' different spot from the first.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                            If triangle40_3.Top = ctrl4.Top And triangle40_3.Left = ctrl4.Left And ctrl4.Name <> "triangle40_3" Then
                                triangle40_3.Enabled = True
                                triangle40_3.Top = triangle40_2.Top
                                triangle40_3.Left = triangle40_2.Left
                                triangle40_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    Next
                Next
            Next
            ' This form mirrors the first search's: chiffre2g is paired with chiffre1d in row one,
            ' and chiffre3d with chiffre1g in row two.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul()
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction example: chiffre2g 5 against chiffre1d 8 fails the test and
                    ' shows 8 - 5.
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
                    mul = Int((2 * Rnd()) + 1)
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
                ' The second row appears only when the left-hand neighbour was accepted.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' The third row is built the same way as in the first search's form, since both
                ' searches test the same lower neighbour.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Missing rows are blanked with "/" and their result boxes are disabled, as in the
                ' first search.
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
                ' The row labels follow the same chiffremultiple rule, applied only to rows that
                ' were filled.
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
        ' Third search, run only when neither side search found an anchor: the anchor lies 53 px
        ' below. With ctrl at Top 300 the spot is Top 247; a drop at Top 240 gives 240 - 300 + 53
        ' = -7 and matches.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        ' The socle1 limit still filters anchors, so a piece too close to socle1
                        ' cannot be built on from above.
                        If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                            couleur_triangle()
                            If triangle40_3.Top - ctrl.Top + 53 <= 10 And triangle40_3.Top - ctrl.Top + 53 >= -10 And triangle40_3.Left - ctrl.Left <= 10 And triangle40_3.Left - ctrl.Left >= -10 Then
                                ' This edge uses the anchor's h-suffixed name and accepts couleur
                                ' 3 or 4; the neighbour's number goes to chiffre2h.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                    chiffrage()
                                    chiffre2h = chiffreh
                                    ' The piece snaps to exactly 53 px above the anchor so that
                                    ' the exact-position tests that follow can match.
                                    triangle40_3.Top = ctrl.Top - 53
                                    triangle40_3.Left = ctrl.Left
                                    triangle40_3.Enabled = False
                                    trg3 = 1
                                Else
                                    triangle40_3.Top = triangle40_2.Top
                                    triangle40_3.Left = triangle40_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' A locked piece exactly 30 px to the left, tested with suffix d, fills chiffre3d and
            ' sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()
                                If triangle40_3.Left - 30 = ctrl2.Left And triangle40_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd3 = 1
                                    Else
                                        ' This rejection also re-enables the piece, which the snap
                                        ' above had disabled.
                                        triangle40_3.Top = triangle40_2.Top
                                        triangle40_3.Left = triangle40_2.Left
                                        triangle40_3.Enabled = True
                                        Exit Sub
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
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                couleur_triangle()
                                If triangle40_3.Left + 30 = ctrl3.Left And triangle40_3.Top = ctrl3.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd3 = 1
                                    Else
                                        triangle40_3.Top = triangle40_2.Top
                                        triangle40_3.Left = triangle40_2.Left
                                        triangle40_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap test is run once more for the spot chosen by this search.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                            If triangle40_3.Top = ctrl4.Top And triangle40_3.Left = ctrl4.Left And ctrl4.Name <> "triangle40_3" Then
                                triangle40_3.Enabled = True
                                triangle40_3.Top = triangle40_2.Top
                                triangle40_3.Left = triangle40_2.Left
                                triangle40_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    Next
                Next
            Next
            ' This form's first row pairs chiffre2h with chiffre1b, and its sign rules match the
            ' other two forms.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul()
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
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' Division example: chiffre2h 9 against chiffre1b 7 passes the test and shows
                    ' 9 : 7.
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                ' The second row pairs chiffre3d with chiffre1g, as in the second search's form.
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
                        ' As in the other forms, the x order is drawn again for this row alone.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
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
                ' The third row follows the same ordering rules, pairing chiffre4h with chiffre1b.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Missing rows become "/" with disabled result boxes, and the total box is
                ' disabled when both are missing.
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
                ' The labels are added only for rows this form actually filled.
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
        ' Any anchored drop counts one more placed piece, and the new total is shown in compteur.
        ' Rejections have already left through Exit Sub, so they never reach this count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' A drop near no anchor returns the piece to triangle40_2's position. Nothing on this path
        ' disabled it, so it stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle40_3.Top = triangle40_2.Top
            triangle40_3.Left = triangle40_2.Left
        End If
    End Sub
End Class
