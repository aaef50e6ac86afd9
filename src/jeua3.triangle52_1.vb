' Handles the release of the draggable piece triangle52_1 on Panel1. A right-button release swaps
' it for triangle52_2; any other release tries to snap it against a piece already fixed on the
' board. Three placements are tried in order, each only if the earlier ones failed: 30 px right of
' a fixed piece, 30 px left of one, then 53 px above one. Each test compares couleur, read after
' couleur1 is set and couleur_triangle runs, and collects edge numbers through chiffre and
' chiffrage. After a snap, nearby fixed pieces are checked the same way, and a successful
' placement opens a calculseul window and bumps compteurtriangle. Every rejection sends
' triangle52_1 back to where triangle52_2 sits.
Option Explicit On

Imports System.Media
Imports System.Drawing.Printing
Imports Microsoft.Win32

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs after the mouse is released over triangle52_1. Each stage below either accepts a
    ''' position and raises a flag, or puts the piece back and returns at once. So after any
    ''' rejection no calculseul window opens and compteurtriangle is left unchanged.
    ''' </summary>
    Private Sub triangle52_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_1.MouseUpEvent

        ' A right-button release shows triangle52_2 in front instead. The handler leaves here, so
        ' the placement checks below do not run for triangle52_1.
        If e.button = 2 Then
            triangle52_1.Visible = False
            triangle52_2.Visible = True
            triangle52_2.BringToFront()
            Exit Sub

        End If


        ' A left-button release clears the shared _mouseDown flag. Other non-right buttons reach
        ' the placement checks without changing it.
        If e.button = 1 Then

            _mouseDown = False

        End If



        ' Every flag starts at 0 on each release, because later stages read them to decide which
        ' checks run and which rows of the calculseul window are filled. trgN records which of the
        ' three snaps succeeded; trdN and trhN record the side and lower neighbours found after
        ' it.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are the numbers fixed to triangle52_1's own edges. chiffre1g is paired with a
        ' neighbour on its left, chiffre1d with one on its right, and chiffre1b with a piece 53 px
        ' below it.
        chiffre1g = 2 : chiffre1d = 4 : chiffre1b = 6
        ' First attempt: look for a fixed piece that triangle52_1 can sit 30 px to the right of.
        ' Only names ending in _2, _4 or _6 for indices 1 to 61 are tried. Each name is found by
        ' walking all of Panel1's controls, so up to 183 full scans happen here.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only disabled pieces count as fixed, and only those whose Top is above
                        ' socle1.Top minus one piece height. The later neighbour scans omit this
                        ' height test.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from position 9 drops the 8 letters of "triangle", so a name
                            ' such as triangle7_4 yields coul7_4d. couleur_triangle is called with
                            ' that value in couleur1, and couleur is tested afterwards.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()

                            ' The drop is accepted within 10 px either way of the spot 30 px right
                            ' of ctrl on the same row. Example: ctrl at Left 100, Top 200 and a
                            ' drop at Left 135, Top 195 give offsets 5 and -5, so the piece snaps
                            ' to Left 130, Top 200.
                            If ((triangle52_1.Top) - ctrl.Top <= 10) And ((triangle52_1.Top) - ctrl.Top >= -10) And ((triangle52_1.Left) - (ctrl.Left + 30) <= 10) And ((triangle52_1.Left) - (ctrl.Left + 30) >= -10) Then

                                ' Any couleur from 1 to 4 accepts this pairing; any other value
                                ' rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffre gets the same coul name, and chiffred is read right
                                    ' after chiffrage runs on it. That value is kept as chiffre2d
                                    ' for the first operand pair.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is placed exactly on the snap target, so the later
                                    ' neighbour scans can compare coordinates with plain equality.
                                    triangle52_1.Top = ctrl.Top

                                    triangle52_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as fixed, the same Enabled =
                                    ' False test these scans apply to other pieces. trg1 then lets
                                    ' the following stages run.
                                    triangle52_1.Enabled = False


                                    trg1 = 1


                                Else

                                    ' A mismatched colour sends the piece back to triangle52_2's
                                    ' position and stops at once. This skips the remaining scans,
                                    ' the counter and the calculation window.
                                    triangle52_1.Top = triangle52_2.Top
                                    triangle52_1.Left = triangle52_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                    ' Continue For is the last statement of the loop body, so it only moves to the
                    ' next control. The scan does not stop at the first match.
                    Continue For
                Next
            Next

        Next

        ' After a right-side snap, look for a fixed piece exactly 30 px further right on the same
        ' row. Exact equality is enough here because the snap just put triangle52_1 on an exact
        ' offset from a fixed piece.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1

                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The neighbour's g colour is read here. Only 3 or 4 is accepted,
                                ' which is narrower than the 1 to 4 allowed for the first snap.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()


                                If ((triangle52_1.Left + 30) = ctrl2.Left) And ((triangle52_1.Top) = ctrl2.Top) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' The neighbour's chiffreg becomes chiffre3g, the first
                                        ' operand of the second pair, and trd1 enables that row.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        ' Unlike the first rejection, this one also re-enables
                                        ' triangle52_1, because the snap above had already
                                        ' disabled it.
                                        triangle52_1.Top = triangle52_2.Top
                                        triangle52_1.Left = triangle52_2.Left
                                        triangle52_1.Enabled = True


                                        Exit Sub
                                    End If

                                End If


                            End If
                        End If
                        Continue For
                    Next
                Next
            Next

        End If

        ' Next, look for a fixed piece directly below: same Left and a Top exactly 53 px greater.
        ' Its h colour is accepted only when couleur is 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()


                                If ((triangle52_1.Top + 53) = ctrl3.Top) And ((triangle52_1.Left) = ctrl3.Left) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffreh from the piece below becomes chiffre4h for the
                                        ' third pair, and trh1 enables that row.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else

                                        triangle52_1.Top = triangle52_2.Top
                                        triangle52_1.Left = triangle52_2.Left
                                        triangle52_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                        Continue For
                    Next
                Next
            Next

        End If

        ' Whatever the result so far, the spot counts as taken if a fixed piece with an odd suffix
        ' (_1, _3 or _5) sits at exactly the same Top and Left. The piece is then re-enabled and
        ' returned, and the handler ends.
        For h = 1 To 61 Step 1
            ' Step 2 from 1 gives 1, 3 and 5, the suffixes the earlier scans skip.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps triangle52_1, which may now be disabled at this
                            ' very spot, from matching itself.
                            If (triangle52_1.Top = ctrl4.Top) And (triangle52_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle52_1" Then

                                triangle52_1.Enabled = True
                                triangle52_1.Top = triangle52_2.Top
                                triangle52_1.Left = triangle52_2.Left
                                triangle52_1.Enabled = True
                                Exit Sub
                            End If

                        End If

                    End If
                    Continue For
                Next
            Next

        Next

        ' A right-side snap opens one new calculseul window. Its fields are filled after Show, so
        ' they change on a form that is already visible.
        If trg1 = 1 Then

            Dim calcul As New calculseul
            calcul.Show()
            ' operation picks the sign. Case 1 adds, writing the neighbour's value first and this
            ' piece's value second.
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
                ' Randomize reseeds the generator. Rnd returns a value from 0 up to but not
                ' including 1, so Int(2 * Rnd() + 1) is 1 or 2 and picks the order of the two
                ' factors at random.
                Randomize()
                mul = Int((2 - 1 + 1) * Rnd() + 1)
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
            ' The second row repeats the same four cases, with the right neighbour's chiffre3g
            ' against chiffre1d.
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
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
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
            ' The third row does the same with chiffre4h from the piece below against chiffre1b.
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
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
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
            ' A row with no flagged neighbour shows "/" in both operands and its result, and its
            ' result box is disabled.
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
            ' total is struck out only when both extra rows are missing. A single neighbour keeps
            ' it enabled.
            If (trd1 = 0) And (trh1 = 0) Then
                calcul.total.Text = "/"

                calcul.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each operand of a filled row gets a label of
            ' nombrechiffre followed by " x". Rows without a neighbour keep their m labels
            ' unchanged.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " " & "x"
                calcul.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " " & "x"
                    calcul.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " " & "x"
                    calcul.m6.Text = nombrechiffre & " " & "x"
                End If
            End If

        End If



        ' Second attempt, only when no right-side snap happened: triangle52_1 may sit 30 px to the
        ' left of a fixed piece. This mirrors the first attempt and matches ctrl's g colour with 3
        ' or 4 only.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()



                                ' The same ±10 px window applies, now around ctrl.Left - 30.
                                ' Example: ctrl at Left 100 and a drop at Left 62 give 62 - 70 =
                                ' -8, so the piece snaps to Left 70.
                                If ((triangle52_1.Top) - ctrl.Top <= 10) And ((triangle52_1.Top) - ctrl.Top >= -10) And ((triangle52_1.Left) - (ctrl.Left - 30) <= 10) And ((triangle52_1.Left) - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle52_1.Top = ctrl.Top

                                        triangle52_1.Left = ctrl.Left - 30
                                        triangle52_1.Enabled = False
                                        ' trg2 enables the neighbour scans and the window below.
                                        ' gauche is set to 1 on this path alone among the three
                                        ' snaps.
                                        trg2 = 1
                                        gauche = 1

                                    Else

                                        triangle52_1.Top = triangle52_2.Top
                                        triangle52_1.Left = triangle52_2.Left

                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If
                        Continue For
                    Next
                Next

            Next

            ' For this placement the side neighbour lies 30 px to the left, read through its d
            ' colour with any of 1 to 4 accepted. Its value becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    ' ctrl2.Left equal to triangle52_1.Left - 30 means the
                                    ' neighbour sits directly left on the same row.
                                    If ((triangle52_1.Left - 30) = ctrl2.Left) And ((triangle52_1.Top) = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle52_1.Top = triangle52_2.Top
                                            triangle52_1.Left = triangle52_2.Left

                                            triangle52_1.Enabled = True


                                            Exit Sub
                                        End If

                                    End If


                                End If
                            End If
                            Continue For
                        Next
                    Next
                Next
            End If
            ' The piece below is checked exactly as after the first snap, reusing chiffre4h and
            ' recording trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()

                                    If ((triangle52_1.Top + 53) = ctrl3.Top) And ((triangle52_1.Left) = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle52_1.Top = triangle52_2.Top
                                            triangle52_1.Left = triangle52_2.Left

                                            triangle52_1.Enabled = True


                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                            Continue For
                        Next
                    Next
                Next

            End If


            ' The occupied-spot test runs again for this branch, before any window is built.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle52_1.Top = ctrl4.Top) And (triangle52_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle52_1" Then
                                    triangle52_1.Enabled = True
                                    triangle52_1.Top = triangle52_2.Top
                                    triangle52_1.Left = triangle52_2.Left
                                    triangle52_1.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                        Continue For
                    Next
                Next

            Next
            ' This window is built like the first one, except the first row pairs chiffre2g with
            ' chiffre1d, because the fixed piece is on the right. The second row pairs chiffre3d
            ' with chiffre1g.
            If trg2 = 1 Then
                Dim calcul1 As New calculseul
                calcul1.Show()
                If operation = 1 Then

                    calcul1.chiffre1.Text = chiffre2g
                    calcul1.chiffre2.Text = chiffre1d
                    calcul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d

                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre3.Text = chiffre3d
                        calcul1.chiffre4.Text = chiffre1g
                        calcul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g

                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                        calcul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b

                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = ":"
                    End If
                End If

                ' Rows with no neighbour show "/" as in the first window, and total is disabled
                ' only when both extra rows are missing.
                If trd2 = 0 Then
                    calcul1.chiffre3.Text = "/"
                    calcul1.chiffre4.Text = "/"
                    calcul1.resultat2.Text = "/"
                    calcul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul1.chiffre5.Text = "/"
                    calcul1.chiffre6.Text = "/"
                    calcul1.resultat3.Text = "/"
                    calcul1.resultat3.Enabled = False
                End If
                If (trd2 = 0) And (trh2 = 0) Then
                    calcul1.total.Text = "/"
                    calcul1.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul1.m1.Text = nombrechiffre & " " & "x"
                    calcul1.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calcul1.m3.Text = nombrechiffre & " " & "x"
                        calcul1.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calcul1.m5.Text = nombrechiffre & " " & "x"
                        calcul1.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If


        End If


        ' Third attempt, only when neither side snap happened: triangle52_1 may rest 53 px above a
        ' fixed piece, matched through ctrl's h colour with 1 or 4.
        If (trg1 = 0) And (trg2 = 0) Then



            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()


                                ' (Top - ctrl.Top) + 53 within ±10 means the drop lies near
                                ' ctrl.Top - 53 in the same column. Example: ctrl at Top 300 and a
                                ' drop at Top 250 give -50 + 53 = 3, so the piece snaps to Top
                                ' 247.
                                If ((triangle52_1.Top - ctrl.Top) + 53 <= 10) And ((triangle52_1.Top - ctrl.Top) + 53 >= -10) And ((triangle52_1.Left) - (ctrl.Left) <= 10) And ((triangle52_1.Left) - (ctrl.Left) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffreh of the piece underneath becomes chiffre2h,
                                        ' later paired with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle52_1.Top = ctrl.Top - 53
                                        triangle52_1.Left = ctrl.Left
                                        triangle52_1.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle52_1.Top = triangle52_2.Top
                                        triangle52_1.Left = triangle52_2.Left

                                        Exit Sub
                                    End If


                                End If

                            End If
                        End If
                        Continue For
                    Next

                Next

            Next
            ' After resting on a piece, both side neighbours on the new row are checked. The left
            ' one is read through its d colour (1 to 4), then the right one through its g colour
            ' (3 or 4); both set the shared trd3 flag.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If ((triangle52_1.Left - 30) = ctrl2.Left) And ((triangle52_1.Top) = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle52_1.Top = triangle52_2.Top
                                            triangle52_1.Left = triangle52_2.Left
                                            triangle52_1.Enabled = True

                                            Exit Sub
                                        End If

                                    End If


                                End If
                            End If
                            Continue For
                        Next
                    Next
                Next
            End If

            ' A right-side piece whose couleur is not 3 or 4 rejects the placement, even when a
            ' left neighbour was already accepted.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If ((triangle52_1.Left + 30) = ctrl3.Left) And ((triangle52_1.Top) = ctrl3.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle52_1.Top = triangle52_2.Top
                                            triangle52_1.Left = triangle52_2.Left
                                            triangle52_1.Enabled = True

                                            Exit Sub
                                        End If

                                    End If


                                End If
                            End If
                            Continue For
                        Next
                    Next
                Next
            End If


            ' The occupied-spot test again ends the handler if an odd-suffixed fixed piece already
            ' holds this exact position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle52_1.Top = ctrl4.Top) And (triangle52_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle52_1" Then

                                    triangle52_1.Enabled = True
                                    triangle52_1.Top = triangle52_2.Top
                                    triangle52_1.Left = triangle52_2.Left
                                    triangle52_1.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                        Continue For
                    Next
                Next

            Next
            ' The window for this case puts chiffre2h against chiffre1b in the first row and
            ' chiffre3d against chiffre1g in the second.
            If trg3 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()

                If operation = 1 Then

                    calcul2.chiffre1.Text = chiffre2h
                    calcul2.chiffre2.Text = chiffre1b
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b

                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g

                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If

                End If
                ' Rows without a flagged neighbour are struck out with "/", and their result boxes
                ' disabled, as in the other windows.
                If trd3 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If (trd3 = 0) And (trh3 = 0) Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " " & "x"
                    calcul2.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " " & "x"
                        calcul2.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " " & "x"
                        calcul2.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If

        End If


        ' Any of the three snaps counts one more placed piece, and the running total is shown in
        ' compteur.
        If (trg1 = 1) Or (trg2 = 1) Or (trg3 = 1) Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' With no snap and no earlier return, the drop is undone by moving triangle52_1 onto
        ' triangle52_2's position. Enabled is left as is, since no snap disabled the piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle52_1.Top = triangle52_2.Top
            triangle52_1.Left = triangle52_2.Left
        End If



    End Sub
End Class
