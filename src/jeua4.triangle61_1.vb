' Handles the mouse release of the draggable picture piece triangle61_1 on Panel1. It tries to
' snap the piece next to a piece that is already placed, then opens a calculseul form filled from
' the side values that now touch. Placed pieces are marked by Enabled = False, and every scan
' finds them by building names of the form "triangle<n>_<k>" and matching them against
' Panel1.Controls. Three placements are tried in order, each only if the earlier ones found no
' anchor: to the right of a piece, to its left, and above it. Each placement tests the couleur
' value from couleur_triangle, reads side values through chiffrage and rejects overlap with
' odd-numbered pieces; any failure sends the piece back to where triangle61_2 is. The shared
' fields operation, chiffremultiple and nombrechiffre decide how the form is filled, and
' compteurtriangle counts successful placements.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Serialization
Imports Microsoft.VisualBasic.FileIO
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs on every mouse-up over triangle61_1. Button 2 swaps pieces; any other button goes on to
    ''' the placement logic, and only button 1 clears _mouseDown. Every failed check ends the
    ''' handler through Exit Sub, so the calculseul form and the counter update are reached only
    ''' after all earlier checks for that placement have passed.
    ''' </summary>
    Private Sub triangle61_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_1.MouseUpEvent

        ' A right click hides this piece and shows triangle61_2 in front. The placement checks below
        ' do not run for triangle61_1 afterwards.
        If e.button = 2 Then
            triangle61_1.Visible = False
            triangle61_2.Visible = True
            triangle61_2.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then _mouseDown = False
        ' The nine flags record, for each attempt (1 right of an anchor, 2 left of it, 3 above
        ' it), whether the anchor was found (trg), a side neighbour matched (trd) and a neighbour
        ' below matched (trh). They are reset on every release because later blocks test them for
        ' 1.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own side values, reassigned on each release. In the form,
        ' chiffre1g is paired with a piece on the left, chiffre1d with a piece on the right and
        ' chiffre1b with a piece 53 pixels below.
        chiffre1g = 1
        chiffre1d = 6
        chiffre1b = 5
        ' First attempt: the loops look for a placed even-numbered piece (suffix 2, 4 or 6) whose
        ' right-hand slot, 30 pixels to its right at the same Top, lies near the drop point. There
        ' are 183 names from triangle1_2 to triangle61_6, and each one is matched by a full pass
        ' over Panel1.Controls.
        For a = 1 To 61 Step 1

            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed. To serve as an anchor, a piece's
                        ' Top must also be more than one piece height above socle1.Top. For
                        ' example, with socle1.Top 500 and triangle1_1.Height 53, an anchor needs
                        ' a Top below 447.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives "coul12_4d"; the length 12 just covers the rest
                            ' of the name. couleur_triangle is then called with that name in
                            ' couleur1, and the code reads the outcome from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                        
                            ' The tolerance is ±10 pixels on both axes around the slot at
                            ' (ctrl.Left + 30, ctrl.Top). For an anchor at Left 200, Top 100, a
                            ' drop at Left 238, Top 95 gives differences of 8 and -5, so the piece
                            ' snaps to Left 230, Top 100.
                            If triangle61_1.Top - ctrl.Top <= 10 And triangle61_1.Top - ctrl.Top >= -10 And triangle61_1.Left - (ctrl.Left + 30) <= 10 And triangle61_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' The anchor's d side accepts couleur 1 to 4. Any other value
                                ' returns the piece to triangle61_2's position and ends the
                                ' handler.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works on the name placed in chiffre, and for a d
                                    ' side its value is read back from chiffred. That value
                                    ' becomes chiffre2d, the anchor's value for the first row of
                                    ' the form.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot is needed because the neighbour
                                    ' and overlap checks below compare positions for exact
                                    ' equality. Enabled = False makes the piece count as placed in
                                    ' scans run by other pieces. The loop does not stop after a
                                    ' snap, so a later name that also falls within tolerance moves
                                    ' the piece again.
                                    triangle61_1.Top = ctrl.Top
                                    triangle61_1.Left = ctrl.Left + 30
                                    triangle61_1.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle61_1.Top = triangle61_2.Top
                                    triangle61_1.Left = triangle61_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the piece snapped, the code looks for a placed even-numbered piece exactly 30
        ' pixels to its right at the same Top. That piece's g side must have couleur 3 or 4, and
        ' its value becomes chiffre3g for the second row.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is used here instead of the ±10 window, because
                                ' triangle61_1 now sits exactly on the slot.
                                If triangle61_1.Left + 30 = ctrl2.Left And triangle61_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' On a mismatch, the piece returns to triangle61_2's
                                        ' position and Enabled goes back to True. This undoes the
                                        ' False set at the snap, so the piece can be dragged
                                        ' again.
                                        triangle61_1.Top = triangle61_2.Top
                                        triangle61_1.Left = triangle61_2.Left
                                        triangle61_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Next comes a placed even-numbered piece exactly 53 pixels below at the same Left. Its h
        ' side must have couleur 2 or 4, and its value becomes chiffre4h for the third row.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()


                                ' The offset of 53 is fixed, so a piece 52 or 54 pixels below is
                                ' not counted as a neighbour and does not cause a rejection
                                ' either.
                                If triangle61_1.Top + 53 = ctrl3.Top And triangle61_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle61_1.Top = triangle61_2.Top
                                        triangle61_1.Left = triangle61_2.Left
                                        triangle61_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap check runs even when trg1 is 0. If a placed odd-numbered piece (suffix 1, 3
        ' or 5) other than triangle61_1 has exactly the same Top and Left, the piece is re-enabled
        ' and sent back to triangle61_2's position.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle61_1.Top = ctrl4.Top And triangle61_1.Left = ctrl4.Left And ctrl4.Name <> "triangle61_1" Then
                                triangle61_1.Enabled = True
                                triangle61_1.Top = triangle61_2.Top
                                triangle61_1.Left = triangle61_2.Left
                                triangle61_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' A new calculseul instance is created and shown on every successful placement. The
            ' labels are set after Show, so the form is filled once it is already displayed.
            Dim calcavec61 As New calculseul()
            calcavec61.Show()
            ' operation selects the sign for each row. 1 adds in the found order. 2 and 4 put
            ' first whichever value compares greater, so 8 and 1 give "8 - 1"; on a tie the
            ' piece's own value comes first. 3 picks the order at random. Other values leave the
            ' row's labels untouched.
            If operation = 1 Then
                calcavec61.chiffre1.Text = chiffre2d
                calcavec61.chiffre2.Text = chiffre1g
                calcavec61.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcavec61.chiffre1.Text = chiffre2d
                    calcavec61.chiffre2.Text = chiffre1g
                Else
                    calcavec61.chiffre1.Text = chiffre1g
                    calcavec61.chiffre2.Text = chiffre2d
                End If
                calcavec61.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer on each call. Rnd returns
                ' a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2. A
                ' result of 1 keeps the neighbour value first; 2 swaps the operands.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcavec61.chiffre1.Text = chiffre2d
                    calcavec61.chiffre2.Text = chiffre1g
                Else
                    calcavec61.chiffre1.Text = chiffre1g
                    calcavec61.chiffre2.Text = chiffre2d
                End If
                calcavec61.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcavec61.chiffre1.Text = chiffre2d
                    calcavec61.chiffre2.Text = chiffre1g
                Else
                    calcavec61.chiffre1.Text = chiffre1g
                    calcavec61.chiffre2.Text = chiffre2d
                End If
                calcavec61.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a right-hand neighbour matched. It pairs that neighbour's
            ' g value with chiffre1d using the same sign rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcavec61.chiffre3.Text = chiffre3g
                    calcavec61.chiffre4.Text = chiffre1d
                    calcavec61.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcavec61.chiffre3.Text = chiffre3g
                        calcavec61.chiffre4.Text = chiffre1d
                    Else
                        calcavec61.chiffre3.Text = chiffre1d
                        calcavec61.chiffre4.Text = chiffre3g
                    End If
                    calcavec61.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcavec61.chiffre3.Text = chiffre3g
                        calcavec61.chiffre4.Text = chiffre1d
                    Else
                        calcavec61.chiffre3.Text = chiffre1d
                        calcavec61.chiffre4.Text = chiffre3g
                    End If
                    calcavec61.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcavec61.chiffre3.Text = chiffre3g
                        calcavec61.chiffre4.Text = chiffre1d
                    Else
                        calcavec61.chiffre3.Text = chiffre1d
                        calcavec61.chiffre4.Text = chiffre3g
                    End If
                    calcavec61.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the value of the piece below (chiffre4h) with chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    calcavec61.chiffre5.Text = chiffre4h
                    calcavec61.chiffre6.Text = chiffre1b
                    calcavec61.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcavec61.chiffre5.Text = chiffre4h
                        calcavec61.chiffre6.Text = chiffre1b
                    Else
                        calcavec61.chiffre5.Text = chiffre1b
                        calcavec61.chiffre6.Text = chiffre4h
                    End If
                    calcavec61.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcavec61.chiffre5.Text = chiffre4h
                        calcavec61.chiffre6.Text = chiffre1b
                    Else
                        calcavec61.chiffre5.Text = chiffre1b
                        calcavec61.chiffre6.Text = chiffre4h
                    End If
                    calcavec61.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcavec61.chiffre5.Text = chiffre4h
                        calcavec61.chiffre6.Text = chiffre1b
                    Else
                        calcavec61.chiffre5.Text = chiffre1b
                        calcavec61.chiffre6.Text = chiffre4h
                    End If
                    calcavec61.signe3.Text = ":"
                End If
            End If
            ' A row with no matching neighbour gets "/" in both operands and in its result box,
            ' and that box is disabled. When both optional rows are missing, the total box is
            ' disabled as well, so only the first row remains to answer.
            If trd1 = 0 Then
                calcavec61.chiffre3.Text = "/"
                calcavec61.chiffre4.Text = "/"
                calcavec61.resultat2.Text = "/"
                calcavec61.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcavec61.chiffre5.Text = "/"
                calcavec61.chiffre6.Text = "/"
                calcavec61.resultat3.Text = "/"
                calcavec61.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calcavec61.total.Text = "/"
                calcavec61.total.Enabled = False
            End If
            ' When chiffremultiple is 1, labels m1 and m2, plus m3 to m6 for the rows that are
            ' filled, get nombrechiffre & " x". For example, nombrechiffre 3 gives "3 x".
            If chiffremultiple = 1 Then
                calcavec61.m1.Text = nombrechiffre & " x"
                calcavec61.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcavec61.m3.Text = nombrechiffre & " x"
                    calcavec61.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcavec61.m5.Text = nombrechiffre & " x"
                    calcavec61.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, run only when the first found no anchor. The slot now lies 30 pixels to
        ' the left of a placed even-numbered piece. The anchor's g side is read, and it must have
        ' couleur 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The same ±10 window applies, centred on (ctrl.Left - 30,
                                ' ctrl.Top). An anchor at Left 200 puts the slot at 170, so a drop
                                ' with Left from 160 to 180 and Top within 10 of the anchor's
                                ' qualifies.
                                If triangle61_1.Top - ctrl.Top <= 10 And triangle61_1.Top - ctrl.Top >= -10 And (triangle61_1.Left - (ctrl.Left - 30) <= 10 And triangle61_1.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle61_1.Top = ctrl.Top
                                        triangle61_1.Left = ctrl.Left - 30
                                        triangle61_1.Enabled = False
                                        trg2 = 1
                                        ' Only this left-of-anchor path sets gauche to 1.
                                        gauche = 1
                                    Else
                                        ' The piece has not been snapped on this path when couleur
                                        ' fails, so the handler only moves it back and leaves
                                        ' Enabled as it was.
                                        triangle61_1.Top = triangle61_2.Top
                                        triangle61_1.Left = triangle61_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The side neighbour is now searched 30 pixels further left. Its d side accepts
            ' couleur 1 to 4, and its value becomes chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_1.Left - 30 = ctrl2.Left And triangle61_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle61_1.Top = triangle61_2.Top
                                            triangle61_1.Left = triangle61_2.Left
                                            triangle61_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour-below check is the same as in the first attempt and fills chiffre4h
            ' and trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle61_1.Top + 53 = ctrl3.Top And triangle61_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle61_1.Top = triangle61_2.Top
                                            triangle61_1.Left = triangle61_2.Left
                                            triangle61_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as in the first attempt, run whether or not trg2 was set.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_1.Top = ctrl4.Top And triangle61_1.Left = ctrl4.Left And ctrl4.Name <> "triangle61_1" Then
                                    triangle61_1.Enabled = True
                                    triangle61_1.Top = triangle61_2.Top
                                    triangle61_1.Left = triangle61_2.Left
                                    triangle61_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form is filled as in the first attempt but with mirrored pairs. Row 1 uses
            ' chiffre2g with chiffre1d, row 2 uses chiffre3d with chiffre1g, and row 3 uses
            ' chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calcavec61 As New calculseul()
                calcavec61.Show()
                If operation = 1 Then
                    calcavec61.chiffre1.Text = chiffre2g
                    calcavec61.chiffre2.Text = chiffre1d
                    calcavec61.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcavec61.chiffre1.Text = chiffre2g
                        calcavec61.chiffre2.Text = chiffre1d
                    Else
                        calcavec61.chiffre1.Text = chiffre1d
                        calcavec61.chiffre2.Text = chiffre2g
                    End If
                    calcavec61.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcavec61.chiffre1.Text = chiffre2g
                        calcavec61.chiffre2.Text = chiffre1d
                    Else
                        calcavec61.chiffre1.Text = chiffre1d
                        calcavec61.chiffre2.Text = chiffre2g
                    End If
                    calcavec61.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcavec61.chiffre1.Text = chiffre2g
                        calcavec61.chiffre2.Text = chiffre1d
                    Else
                        calcavec61.chiffre1.Text = chiffre1d
                        calcavec61.chiffre2.Text = chiffre2g
                    End If
                    calcavec61.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcavec61.chiffre3.Text = chiffre3d
                        calcavec61.chiffre4.Text = chiffre1g
                        calcavec61.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcavec61.chiffre3.Text = chiffre3d
                            calcavec61.chiffre4.Text = chiffre1g
                        Else
                            calcavec61.chiffre3.Text = chiffre1g
                            calcavec61.chiffre4.Text = chiffre3d
                        End If
                        calcavec61.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcavec61.chiffre3.Text = chiffre3d
                            calcavec61.chiffre4.Text = chiffre1g
                        Else
                            calcavec61.chiffre3.Text = chiffre1g
                            calcavec61.chiffre4.Text = chiffre3d
                        End If
                        calcavec61.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcavec61.chiffre3.Text = chiffre3d
                            calcavec61.chiffre4.Text = chiffre1g
                        Else
                            calcavec61.chiffre3.Text = chiffre1g
                            calcavec61.chiffre4.Text = chiffre3d
                        End If
                        calcavec61.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then

                    If operation = 1 Then
                        calcavec61.chiffre5.Text = chiffre4h
                        calcavec61.chiffre6.Text = chiffre1b
                        calcavec61.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcavec61.chiffre5.Text = chiffre4h
                            calcavec61.chiffre6.Text = chiffre1b
                        Else
                            calcavec61.chiffre5.Text = chiffre1b
                            calcavec61.chiffre6.Text = chiffre4h
                        End If
                        calcavec61.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcavec61.chiffre5.Text = chiffre4h
                            calcavec61.chiffre6.Text = chiffre1b
                        Else
                            calcavec61.chiffre5.Text = chiffre1b
                            calcavec61.chiffre6.Text = chiffre4h
                        End If
                        calcavec61.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcavec61.chiffre5.Text = chiffre4h
                            calcavec61.chiffre6.Text = chiffre1b
                        Else
                            calcavec61.chiffre5.Text = chiffre1b
                            calcavec61.chiffre6.Text = chiffre4h
                        End If
                        calcavec61.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    calcavec61.chiffre3.Text = "/"
                    calcavec61.chiffre4.Text = "/"
                    calcavec61.resultat2.Text = "/"
                    calcavec61.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcavec61.chiffre5.Text = "/"
                    calcavec61.chiffre6.Text = "/"
                    calcavec61.resultat3.Text = "/"
                    calcavec61.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcavec61.total.Text = "/"
                    calcavec61.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcavec61.m1.Text = nombrechiffre & " x"
                    calcavec61.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcavec61.m3.Text = nombrechiffre & " x"
                        calcavec61.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcavec61.m5.Text = nombrechiffre & " x"
                        calcavec61.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        ' Third attempt, run only when neither side placement found an anchor. The piece is
        ' snapped 53 pixels above a placed even-numbered piece whose h side has couleur 2 or 4,
        ' and that value becomes chiffre2h.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Top - ctrl.Top + 53 is the gap to the slot at ctrl.Top - 53. An
                                ' anchor at Top 300 puts the slot at 247; a drop at Top 255 gives
                                ' 8, which is inside the window, so Top snaps to 247.
                                If triangle61_1.Top - ctrl.Top + 53 <= 10 And triangle61_1.Top - ctrl.Top + 53 >= -10 And (triangle61_1.Left - ctrl.Left <= 10 And triangle61_1.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle61_1.Top = ctrl.Top - 53
                                        triangle61_1.Left = ctrl.Left
                                        triangle61_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle61_1.Top = triangle61_2.Top
                                        triangle61_1.Left = triangle61_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours of the raised piece are checked in two loops. A piece 30 pixels to
            ' the left is tested on its d side and a piece 30 pixels to the right on its g side. A
            ' match in either loop sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The d side of the left neighbour accepts couleur 1 to 4, and
                                    ' its value becomes chiffre3d, which the form uses for row 2.
                                    If triangle61_1.Left - 30 = ctrl2.Left And triangle61_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle61_1.Top = triangle61_2.Top
                                            triangle61_1.Left = triangle61_2.Left
                                            triangle61_1.Enabled = True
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
                For f = 1 To 61 Step 1

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle61_1.Left + 30 = ctrl3.Left And triangle61_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle61_1.Top = triangle61_2.Top
                                            triangle61_1.Left = triangle61_2.Left
                                            triangle61_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as in the other attempts, run whether or not trg3 was set.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_1.Top = ctrl4.Top And triangle61_1.Left = ctrl4.Left And ctrl4.Name <> "triangle61_1" Then
                                    triangle61_1.Enabled = True
                                    triangle61_1.Top = triangle61_2.Top
                                    triangle61_1.Left = triangle61_2.Left
                                    triangle61_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs chiffre2h with chiffre1b. Row 2, filled when trd3 is 1, pairs chiffre3d
            ' with chiffre1g. The sign rules are the same as in the other attempts.
            If trg3 = 1 Then
                Dim calcavec61 As New calculseul()
                calcavec61.Show()
                If operation = 1 Then
                    calcavec61.chiffre1.Text = chiffre2h
                    calcavec61.chiffre2.Text = chiffre1b
                    calcavec61.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcavec61.chiffre1.Text = chiffre2h
                        calcavec61.chiffre2.Text = chiffre1b
                    Else
                        calcavec61.chiffre1.Text = chiffre1b
                        calcavec61.chiffre2.Text = chiffre2h
                    End If
                    calcavec61.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcavec61.chiffre1.Text = chiffre2h
                        calcavec61.chiffre2.Text = chiffre1b
                    Else
                        calcavec61.chiffre1.Text = chiffre1b
                        calcavec61.chiffre2.Text = chiffre2h
                    End If
                    calcavec61.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcavec61.chiffre1.Text = chiffre2h
                        calcavec61.chiffre2.Text = chiffre1b
                    Else
                        calcavec61.chiffre1.Text = chiffre1b
                        calcavec61.chiffre2.Text = chiffre2h
                    End If
                    calcavec61.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcavec61.chiffre3.Text = chiffre3d
                        calcavec61.chiffre4.Text = chiffre1g
                        calcavec61.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcavec61.chiffre3.Text = chiffre3d
                            calcavec61.chiffre4.Text = chiffre1g
                        Else
                            calcavec61.chiffre3.Text = chiffre1g
                            calcavec61.chiffre4.Text = chiffre3d
                        End If
                        calcavec61.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcavec61.chiffre3.Text = chiffre3d
                            calcavec61.chiffre4.Text = chiffre1g
                        Else
                            calcavec61.chiffre3.Text = chiffre1g
                            calcavec61.chiffre4.Text = chiffre3d
                        End If
                        calcavec61.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcavec61.chiffre3.Text = chiffre3d
                            calcavec61.chiffre4.Text = chiffre1g
                        Else
                            calcavec61.chiffre3.Text = chiffre1g
                            calcavec61.chiffre4.Text = chiffre3d
                        End If
                        calcavec61.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then

                    If operation = 1 Then
                        calcavec61.chiffre5.Text = chiffre4h
                        calcavec61.chiffre6.Text = chiffre1b
                        calcavec61.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcavec61.chiffre5.Text = chiffre4h
                            calcavec61.chiffre6.Text = chiffre1b
                        Else
                            calcavec61.chiffre5.Text = chiffre1b
                            calcavec61.chiffre6.Text = chiffre4h
                        End If
                        calcavec61.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcavec61.chiffre5.Text = chiffre4h
                            calcavec61.chiffre6.Text = chiffre1b
                        Else
                            calcavec61.chiffre5.Text = chiffre1b
                            calcavec61.chiffre6.Text = chiffre4h
                        End If
                        calcavec61.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcavec61.chiffre5.Text = chiffre4h
                            calcavec61.chiffre6.Text = chiffre1b
                        Else
                            calcavec61.chiffre5.Text = chiffre1b
                            calcavec61.chiffre6.Text = chiffre4h
                        End If
                        calcavec61.signe3.Text = ":"
                    End If
                End If
                ' The same "/" filling and disabling as in the other attempts applies to any row
                ' whose flag is still 0.
                If trd3 = 0 Then
                    calcavec61.chiffre3.Text = "/"
                    calcavec61.chiffre4.Text = "/"
                    calcavec61.resultat2.Text = "/"
                    calcavec61.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcavec61.chiffre5.Text = "/"
                    calcavec61.chiffre6.Text = "/"
                    calcavec61.resultat3.Text = "/"
                    calcavec61.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcavec61.total.Text = "/"
                    calcavec61.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcavec61.m1.Text = nombrechiffre & " x"
                    calcavec61.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcavec61.m3.Text = nombrechiffre & " x"
                        calcavec61.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcavec61.m5.Text = nombrechiffre & " x"
                        calcavec61.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        ' Each release that snapped the piece in any of the three ways adds one to
        ' compteurtriangle, and the new count is shown in the compteur control.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no anchor was found, the piece returns to triangle61_2's position. No snap happened
        ' in this case, so this handler has not changed Enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle61_1.Top = triangle61_2.Top
            triangle61_1.Left = triangle61_2.Left

        End If
    End Sub

End Class
