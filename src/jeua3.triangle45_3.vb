' Handles the release of the draggable piece triangle45_3 on Panel1. It tries to snap the piece
' beside a disabled piece, checks which neighbours touch the new spot, and opens a calculseul form
' with one arithmetic row for the snap and one for each matching neighbour. Three placements are
' tried in order: 30 px right of a disabled piece, 30 px left of one, then 53 px above one. A
' later placement runs only if the earlier ones did not snap. For each candidate the handler
' builds a key from its name, calls couleur_triangle and tests couleur, then calls chiffrage and
' copies chiffred, chiffreg or chiffreh. A rejected match or an overlap sends the piece back to
' triangle45_2's position and leaves at once.
Option Strict Off
Option Explicit On
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over the piece. Apart from sender and e, every variable here is
    ''' declared outside the handler, so values left by earlier drops, couleur_triangle or chiffrage
    ''' persist between calls unless this code resets them.
    ''' </summary>
    Private Sub triangle45_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_3.MouseUpEvent
        ' Button 2 hides this piece and brings triangle45_4 to the front. The rest of the handler
        ' does not run.
        If e.button = 2 Then
            triangle45_3.Visible = False
            triangle45_4.Visible = True
            triangle45_4.BringToFront()
            Exit Sub
        End If

        ' Button 1 only clears the drag flag. The snapping logic below runs for any button other
        ' than 2.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' trg1 to trg3 record which placement snapped, and trd and trh record whether a side or
        ' lower neighbour matched. They are shared fields, so they must be cleared here, or a 1
        ' left from an earlier drop would open the form or fill rows wrongly.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own operands. chiffre1g is paired with a value read from a piece
        ' on its left, chiffre1d with one from a piece on its right, and chiffre1b with one from a
        ' piece below.
        chiffre1g = 2
        chiffre1d = 2
        chiffre1b = 8

        ' Placement 1 scans the names triangle1_2 to triangle61_6, even suffixes 2, 4 and 6 only,
        ' which is 183 names. For each name it walks every Panel1 control to find the control that
        ' carries it.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Me.Panel1.Controls

                    If ctrl.name = triangle Then
                        ' Only disabled pieces whose top lies above socle1.top minus triangle1_1's
                        ' height can be snap targets. The key comes from the name: for
                        ' triangle12_4, Mid(triangle, 9, 12) gives 12_4, so couleur1 becomes
                        ' coul12_4d.
                        If ctrl.enabled = False And ctrl.top < socle1.top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call for the key just built. The
                            ' call runs for every candidate, before the distance test.
                            Call couleur_triangle()
                            ' Snap window: the piece must be within 10 px of the candidate's top
                            ' and within 10 px of a spot 30 px right of the candidate's left. For
                            ' example, with a candidate at left 100 and top 200, a drop at left
                            ' 137 and top 195 gives 137 - 130 = 7 and 195 - 200 = -5. The piece
                            ' then snaps to left 130, top 200.
                            If triangle45_3.top - ctrl.top <= 10 And triangle45_3.top - ctrl.top >= -10 And triangle45_3.left - (ctrl.left + 30) <= 10 And triangle45_3.left - (ctrl.left + 30) >= -10 Then
                                ' Only couleur 1 or 4 is accepted on this side. Any other value
                                ' inside the window rejects the drop at once, even if a later
                                ' candidate would have matched.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is given the same d key through chiffre, and
                                    ' chiffred is copied only after the call returns, so this
                                    ' order must be kept.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping writes exact coordinates, and the neighbour checks
                                    ' below depend on that because they test equality with no
                                    ' tolerance. Disabling the piece gives it the state that
                                    ' candidates are filtered by. The loop does not stop after a
                                    ' snap, so remaining names are compared with the new position.
                                    triangle45_3.Top = ctrl.top
                                    triangle45_3.Left = ctrl.Left + 30
                                    triangle45_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection returns the piece to triangle45_2's position and
                                    ' skips the overlap test, the counter and the form.
                                    triangle45_3.top = triangle45_2.Top
                                    triangle45_3.left = triangle45_2.left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next

            Next

        Next

        ' Placement 1's right neighbour is a disabled even-suffix piece exactly 30 px right of the
        ' snapped position on the same top. Its g key must give couleur 1, 2, 3 or 4, and its
        ' chiffreg becomes chiffre3g.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                Call couleur_triangle()

                                ' The test is exact equality, so it only finds pieces that were
                                ' themselves placed by snapping to exact coordinates.
                                If triangle45_3.Left + 30 = ctrl2.Left And triangle45_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatched neighbour undoes the snap. The piece goes
                                        ' back and is enabled again, because placement 1 had
                                        ' disabled it.
                                        triangle45_3.top = triangle45_2.Top
                                        triangle45_3.left = triangle45_2.left
                                        triangle45_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If

        ' Placement 1's lower neighbour is a disabled piece exactly 53 px below at the same left,
        ' read through its h key. couleur must be 2 or 4, and its chiffreh becomes chiffre4h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                Call couleur_triangle()

                                If triangle45_3.Top + 53 = ctrl3.Top And triangle45_3.left = ctrl3.left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle45_3.top = triangle45_2.Top
                                        triangle45_3.left = triangle45_2.left
                                        triangle45_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next

        End If

        ' Overlap check over odd suffixes 1, 3 and 5: a disabled piece at exactly the same top and
        ' left means the spot is taken. The name test is needed because triangle45_3 itself has an
        ' odd suffix and, once snapped, is disabled at that very position.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle45_3.Top = ctrl4.Top And triangle45_3.left = ctrl4.left _
                            And ctrl4.Name <> "triangle45_3" Then
                                ' The piece is enabled, returned to triangle45_2's position and
                                ' the handler ends, so no form opens and the counter is not
                                ' raised.
                                triangle45_3.Enabled = True
                                triangle45_3.top = triangle45_2.Top
                                triangle45_3.left = triangle45_2.left
                                triangle45_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next

            Next

        Next

        ' A successful placement 1 opens a new calculseul form. Its first row always pairs
        ' chiffre2d, read from the piece on the left, with chiffre1g. Only the operand and sign
        ' texts are set here.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()

            ' operation selects the sign. For + the order is fixed. For - and : the larger value
            ' goes first: chiffre2d 5 and chiffre1g 2 give 5 - 2, while chiffre2d 1 gives 2 - 1.
            If operation = 1 Then
                calcul.chiffre1.text = chiffre2d
                calcul.chiffre2.text = chiffre1g
                calcul.signe1.text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.text = chiffre2d
                    calcul.chiffre2.text = chiffre1g
                Else
                    calcul.chiffre1.text = chiffre1g
                    calcul.chiffre2.text = chiffre2d
                End If
                calcul.signe1.text = "-"
            ElseIf operation = 3 Then
                ' For x the order is random. Rnd() lies in [0, 1), so Int(Rnd() * 2 + 1) is 1 or
                ' 2. A draw of 0.7 gives Int(2.4) = 2 and puts chiffre1g first.
                Randomize()
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    calcul.chiffre1.text = chiffre2d
                    calcul.chiffre2.text = chiffre1g
                Else
                    calcul.chiffre1.text = chiffre1g
                    calcul.chiffre2.text = chiffre2d
                End If
                calcul.signe1.text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first: chiffre2d 6 and chiffre1g 2 show 6 :
                ' 2.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.text = chiffre2d
                    calcul.chiffre2.text = chiffre1g
                Else
                    calcul.chiffre1.text = chiffre1g
                    calcul.chiffre2.text = chiffre2d
                End If
                calcul.signe1.text = ":"
            End If

            ' The second row appears only when the right neighbour matched. It pairs chiffre3g
            ' with chiffre1d under the same ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.text = chiffre3g
                    calcul.chiffre4.text = chiffre1d
                    calcul.signe2.text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.text = chiffre3g
                        calcul.chiffre4.text = chiffre1d
                    Else
                        calcul.chiffre3.text = chiffre1d
                        calcul.chiffre4.text = chiffre3g
                    End If
                    calcul.signe2.text = "-"
                ElseIf operation = 3 Then

                    ' Each row draws its own random order, so the rows of one form can be ordered
                    ' differently.
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul.chiffre3.text = chiffre3g
                        calcul.chiffre4.text = chiffre1d
                    Else
                        calcul.chiffre3.text = chiffre1d
                        calcul.chiffre4.text = chiffre3g
                    End If
                    calcul.signe2.text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.text = chiffre3g
                        calcul.chiffre4.text = chiffre1d
                    Else
                        calcul.chiffre3.text = chiffre1d
                        calcul.chiffre4.text = chiffre3g
                    End If
                    calcul.signe2.text = ":"
                End If
            End If

            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b. With operation
            ' 2, chiffre4h 3 and chiffre1b 8 give 8 - 3.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.text = chiffre4h
                    calcul.chiffre6.text = chiffre1b
                    calcul.signe3.text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.text = chiffre4h
                        calcul.chiffre6.text = chiffre1b
                    Else
                        calcul.chiffre5.text = chiffre1b
                        calcul.chiffre6.text = chiffre4h
                    End If
                    calcul.signe3.text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul.chiffre5.text = chiffre4h
                        calcul.chiffre6.text = chiffre1b
                    Else
                        calcul.chiffre5.text = chiffre1b
                        calcul.chiffre6.text = chiffre4h
                    End If
                    calcul.signe3.text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.text = chiffre4h
                        calcul.chiffre6.text = chiffre1b
                    Else
                        calcul.chiffre5.text = chiffre1b
                        calcul.chiffre6.text = chiffre4h
                    End If
                    calcul.signe3.text = ":"
                End If
            End If

            ' A row with no neighbour is filled with / and its answer box is disabled.
            If trd1 = 0 Then
                calcul.chiffre3.text = "/"
                calcul.chiffre4.text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul.chiffre5.text = "/"
                calcul.chiffre6.text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' When both extra rows are missing, the total box is disabled too, leaving only the
            ' first row's answer.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand label gets nombrechiffre followed by
            ' x. Labels m3 to m6 are filled only for rows that have a neighbour.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Placement 2 runs only when placement 1 did not snap. It uses the same 183-name scan and
        ' the same socle1 height filter.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.name = triangle Then
                            If ctrl.enabled = False And ctrl.top < socle1.top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The window is centred 30 px left of the candidate. A candidate
                                ' at left 100 accepts drops from left 60 to 80 within 10 px of its
                                ' top, and the piece snaps to left 70. The candidate's g key must
                                ' give couleur 1, 2, 3 or 4.
                                If triangle45_3.top - ctrl.top <= 10 And triangle45_3.top - ctrl.top >= -10 And triangle45_3.left - (ctrl.left - 30) <= 10 And triangle45_3.left - (ctrl.left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle45_3.Top = ctrl.top
                                        triangle45_3.Left = ctrl.Left - 30
                                        triangle45_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this placement, and the
                                        ' handler does not read it.
                                        gauche = 1
                                    Else
                                        triangle45_3.top = triangle45_2.Top
                                        triangle45_3.left = triangle45_2.left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next

            ' Placement 2's side neighbour is a disabled piece exactly 30 px left of the snapped
            ' position, on the same top. Its d key must give couleur 1 or 4, and its chiffred
            ' becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    If triangle45_3.Left - 30 = ctrl2.Left And triangle45_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The snap is undone the same way as in placement 1,
                                            ' including re-enabling the piece.
                                            triangle45_3.top = triangle45_2.Top
                                            triangle45_3.left = triangle45_2.left
                                            triangle45_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Placement 2's lower neighbour uses the same 53 px offset, h key and couleur 2 or 4
            ' as placement 1, and sets trh2 and chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    Call couleur_triangle()

                                    If triangle45_3.Top + 53 = ctrl3.Top And triangle45_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle45_3.top = triangle45_2.Top
                                            triangle45_3.left = triangle45_2.left
                                            triangle45_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' This is the same overlap check as after placement 1. It also runs when placement 2
            ' did not snap, and then tests the piece's drop position.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_3.Top = ctrl4.Top And triangle45_3.left = _
                                ctrl4.Left And ctrl4.Name <> "triangle45_3" Then
                                    triangle45_3.Enabled = True
                                    triangle45_3.top = triangle45_2.Top
                                    triangle45_3.left = triangle45_2.left
                                    triangle45_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next

            Next

            ' Placement 2's form: the first row pairs chiffre2g, read from the piece on the right,
            ' with chiffre1d.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.text = chiffre2g
                    calcul.chiffre2.text = chiffre1d
                    calcul.signe1.text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.text = chiffre2g
                        calcul.chiffre2.text = chiffre1d
                    Else
                        calcul.chiffre1.text = chiffre1d
                        calcul.chiffre2.text = chiffre2g
                    End If
                    calcul.signe1.text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul.chiffre1.text = chiffre2g
                        calcul.chiffre2.text = chiffre1d
                    Else
                        calcul.chiffre1.text = chiffre1d
                        calcul.chiffre2.text = chiffre2g
                    End If
                    calcul.signe1.text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.text = chiffre2g
                        calcul.chiffre2.text = chiffre1d
                    Else
                        calcul.chiffre1.text = chiffre1d
                        calcul.chiffre2.text = chiffre2g
                    End If
                    calcul.signe1.text = ":"
                End If

                ' The second row pairs chiffre3d from the left neighbour with chiffre1g. For :
                ' with chiffre3d 6 and chiffre1g 2, the row reads 6 : 2.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.text = chiffre3d
                        calcul.chiffre4.text = chiffre1g
                        calcul.signe2.text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.text = chiffre3d
                            calcul.chiffre4.text = chiffre1g
                        Else
                            calcul.chiffre3.text = chiffre1g
                            calcul.chiffre4.text = chiffre3d
                        End If
                        calcul.signe2.text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul.chiffre3.text = chiffre3d
                            calcul.chiffre4.text = chiffre1g
                        Else
                            calcul.chiffre3.text = chiffre1g
                            calcul.chiffre4.text = chiffre3d
                        End If
                        calcul.signe2.text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.text = chiffre3d
                            calcul.chiffre4.text = chiffre1g
                        Else
                            calcul.chiffre3.text = chiffre1g
                            calcul.chiffre4.text = chiffre3d
                        End If
                        calcul.signe2.text = ":"
                    End If
                End If

                ' The third row is built exactly as for placement 1, from chiffre4h and chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.text = chiffre4h
                        calcul.chiffre6.text = chiffre1b
                        calcul.signe3.text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.text = chiffre4h
                            calcul.chiffre6.text = chiffre1b
                        Else
                            calcul.chiffre5.text = chiffre1b
                            calcul.chiffre6.text = chiffre4h
                        End If
                        calcul.signe3.text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul.chiffre5.text = chiffre4h
                            calcul.chiffre6.text = chiffre1b
                        Else
                            calcul.chiffre5.text = chiffre1b
                            calcul.chiffre6.text = chiffre4h
                        End If
                        calcul.signe3.text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.text = chiffre4h
                            calcul.chiffre6.text = chiffre1b
                        Else
                            calcul.chiffre5.text = chiffre1b
                            calcul.chiffre6.text = chiffre4h
                        End If
                        calcul.signe3.text = ":"
                    End If
                End If

                ' Missing rows are blanked with / and disabled by the same rule as above, keyed on
                ' trd2 and trh2.
                If trd2 = 0 Then
                    calcul.chiffre3.text = "/"
                    calcul.chiffre4.text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul.chiffre5.text = "/"
                    calcul.chiffre6.text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' Multiplier labels are set as in placement 1.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Placement 3 runs only when neither side placement snapped. The piece must land near a
        ' spot 53 px above a disabled piece.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.name = triangle Then
                            If ctrl.enabled = False And ctrl.top < socle1.top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' The test is on top - ctrl.top + 53. A candidate at top 300
                                ' accepts tops from 237 to 257 within 10 px of its left, and the
                                ' piece snaps to top 247 with the candidate's left. The
                                ' candidate's h key must give couleur 2 or 4.
                                If triangle45_3.top - ctrl.top + 53 <= 10 And triangle45_3.top - ctrl.top + 53 >= -10 And triangle45_3.left - ctrl.left <= 10 And triangle45_3.left - ctrl.left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle45_3.Top = ctrl.top - 53
                                        triangle45_3.Left = ctrl.Left
                                        triangle45_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle45_3.top = triangle45_2.Top
                                        triangle45_3.left = triangle45_2.left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next

            ' Placement 3's left neighbour is exactly 30 px left of the snapped position on the
            ' same top. It is read through its d key with couleur 1 or 4 and gives chiffre3d and
            ' trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    If triangle45_3.Left - 30 = ctrl2.Left And triangle45_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle45_3.top = triangle45_2.Top
                                            triangle45_3.left = triangle45_2.left
                                            triangle45_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Placement 3's right neighbour is exactly 30 px right on the same top and is tested
            ' on its g key with couleur 1, 2, 3 or 4. A match also sets trd3 and stores chiffreg
            ' in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    Call couleur_triangle()

                                    If triangle45_3.Left + 30 = ctrl3.Left And triangle45_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle45_3.top = triangle45_2.Top
                                            triangle45_3.left = triangle45_2.left
                                            triangle45_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' This is the same overlap check as in the other placements. A taken spot sends the
            ' piece back and ends the handler.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_3.Top = ctrl4.Top And triangle45_3.left = _
                                ctrl4.Left And ctrl4.Name <> "triangle45_3" Then
                                    triangle45_3.Enabled = True
                                    triangle45_3.top = triangle45_2.Top
                                    triangle45_3.left = triangle45_2.left
                                    triangle45_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next

            Next

            ' Placement 3's form: the first row pairs chiffre2h, read from the piece below, with
            ' chiffre1b.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.text = chiffre2h
                    calcul.chiffre2.text = chiffre1b
                    calcul.signe1.text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.text = chiffre2h
                        calcul.chiffre2.text = chiffre1b
                    Else
                        calcul.chiffre1.text = chiffre1b
                        calcul.chiffre2.text = chiffre2h
                    End If
                    calcul.signe1.text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul.chiffre1.text = chiffre2h
                        calcul.chiffre2.text = chiffre1b
                    Else
                        calcul.chiffre1.text = chiffre1b
                        calcul.chiffre2.text = chiffre2h
                    End If
                    calcul.signe1.text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.text = chiffre2h
                        calcul.chiffre2.text = chiffre1b
                    Else
                        calcul.chiffre1.text = chiffre1b
                        calcul.chiffre2.text = chiffre2h
                    End If
                    calcul.signe1.text = ":"
                End If

                ' The second row pairs chiffre3d with chiffre1g under the usual ordering rules.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.text = chiffre3d
                        calcul.chiffre4.text = chiffre1g
                        calcul.signe2.text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.text = chiffre3d
                            calcul.chiffre4.text = chiffre1g
                        Else
                            calcul.chiffre3.text = chiffre1g
                            calcul.chiffre4.text = chiffre3d
                        End If
                        calcul.signe2.text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul.chiffre3.text = chiffre3d
                            calcul.chiffre4.text = chiffre1g
                        Else
                            calcul.chiffre3.text = chiffre1g
                            calcul.chiffre4.text = chiffre3d
                        End If
                        calcul.signe2.text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.text = chiffre3d
                            calcul.chiffre4.text = chiffre1g
                        Else
                            calcul.chiffre3.text = chiffre1g
                            calcul.chiffre4.text = chiffre3d
                        End If
                        calcul.signe2.text = ":"
                    End If
                End If

                ' The third row is filled only when trh3 is 1. Otherwise the blanking block below
                ' fills it with /.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.text = chiffre4h
                        calcul.chiffre6.text = chiffre1b
                        calcul.signe3.text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.text = chiffre4h
                            calcul.chiffre6.text = chiffre1b
                        Else
                            calcul.chiffre5.text = chiffre1b
                            calcul.chiffre6.text = chiffre4h
                        End If
                        calcul.signe3.text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul.chiffre5.text = chiffre4h
                            calcul.chiffre6.text = chiffre1b
                        Else
                            calcul.chiffre5.text = chiffre1b
                            calcul.chiffre6.text = chiffre4h
                        End If
                        calcul.signe3.text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.text = chiffre4h
                            calcul.chiffre6.text = chiffre1b
                        Else
                            calcul.chiffre5.text = chiffre1b
                            calcul.chiffre6.text = chiffre4h
                        End If
                        calcul.signe3.text = ":"
                    End If
                End If

                ' Missing rows are blanked and disabled by the same rule, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calcul.chiffre3.text = "/"
                    calcul.chiffre4.text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul.chiffre5.text = "/"
                    calcul.chiffre6.text = "/"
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
                        calcul.m3.text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Any snap adds one to the running count of placed pieces and shows it in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No placement snapped, so the piece returns to triangle45_2's position. Drops rejected
        ' earlier have already returned it and left through Exit Sub.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle45_3.Top = triangle45_2.Top
            triangle45_3.Left = triangle45_2.Left
        End If


    End Sub

End Class
