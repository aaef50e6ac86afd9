' Handles the mouse release on one puzzle piece, triangle7_5, and decides whether it can stay
' where it was dropped next to a piece already on the board. Three anchoring tries run in a fixed
' order: the piece sits to the right of a placed piece, then to its left, then above it. Each try
' snaps to an anchor within 10 pixels whose side passes a couleur check, then looks for exact
' neighbours on the other sides. couleur_triangle and chiffrage take their input from couleur1 and
' chiffre and are read back through couleur, chiffreg, chiffred and chiffreh, so every call must
' be set up just before it and read just after. A successful drop opens a calculseul window with
' one arithmetic row per touching pair and raises the placement counter; otherwise the piece
' returns to where triangle7_2 sits.
Imports System.Threading.Thread
Imports Microsoft.VisualBasic.FileIO
Imports System.Media
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' trg1, trg2 and trg3 record which anchoring try succeeded. The second try runs only when trg1
    ''' is 0 and the third only when both are 0, so at most one of them ends up 1. trd1-3 and trh1-3
    ''' record whether a second or third row was found for that try. Any Exit Sub leaves the piece
    ''' at triangle7_2's position, and the window and the counter are skipped.
    ''' </summary>
    Private Sub triangle7_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_5.MouseUpEvent
        ' The right button hides this piece and shows triangle7_6 on top in its place. The placement
        ' checks below do not run for triangle7_5.
        If e.button = 2 Then
            triangle7_5.Visible = False
            triangle7_6.Visible = True
            triangle7_6.BringToFront()
            Exit Sub
        End If
        ' A button value other than 1 or 2 skips this line but still runs the placement checks
        ' below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All flags are cleared on every release. Without this, a 1 left over from an earlier drop
        ' would skip the later tries or add rows to the window that this drop never matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These fixed numbers belong to this piece. chiffre1g is paired with an anchor's d number,
        ' chiffre1d with a g number, and chiffre1b with an h number.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1b = 3
        ' First try: the name is built for every piece from triangle1_2 to triangle61_6 with an
        ' even suffix, which gives 183 names. Each name is then matched by walking all of Panel1's
        ' controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count here, and a disabled piece is one already
                        ' placed. The piece's Top must also be above socle1.Top minus one piece
                        ' height, and later neighbour scans do not apply this limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters "triangle" and keeps the
                            ' rest. For example, "triangle12_4" gives "12_4", so couleur1 becomes
                            ' "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop must land within 10 pixels of the spot 30 pixels right of
                            ' the anchor. For example, an anchor at Left 100, Top 200 and a drop
                            ' at Left 137, Top 195 give 7 and -5, so the piece snaps to Left 130,
                            ' Top 200.
                            If (triangle7_5.Top - ctrl.Top <= 10) And (triangle7_5.Top - ctrl.Top >= -10) And (triangle7_5.Left - (ctrl.Left + 30) <= 10) And (triangle7_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' The anchor's d couleur must be 3 or 4. The scan does not stop at
                                ' a match, so a later anchor in range can move the piece again or
                                ' send it back.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffred is read straight after chiffrage, before the next
                                    ' lookup can overwrite it.
                                    chiffre2d = chiffred
                                    triangle7_5.Top = ctrl.Top
                                    triangle7_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The overlap checks
                                    ' below compare against disabled pieces, and each undo path
                                    ' sets Enabled back to True.
                                    triangle7_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A couleur mismatch on the anchor sends the piece back to
                                    ' triangle7_2's position and ends the handler, so no window
                                    ' opens and the counter does not change.
                                    triangle7_5.Top = triangle7_2.Top
                                    triangle7_5.Left = triangle7_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The piece has now snapped, so neighbours are found by exact coordinates instead of the
        ' 10 pixel tolerance.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour on the right touches this piece with its g side,
                                ' so its g couleur is the one looked up.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' An exact match means the other piece sits 30 pixels to the right
                                ' on the same row.
                                If (triangle7_5.Left + 30 = ctrl2.Left) And triangle7_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatching neighbour undoes the whole placement. The
                                        ' piece is re-enabled and moved back, even though the
                                        ' anchor itself matched.
                                        triangle7_5.Top = triangle7_2.Top
                                        triangle7_5.Left = triangle7_2.Left
                                        triangle7_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' Third side: a piece exactly 53 pixels lower at the same Left is checked with its h
        ' couleur, which must be 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle7_5.Top + 53 = ctrl3.Top And triangle7_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle7_5.Top = triangle7_2.Top
                                        triangle7_5.Left = triangle7_2.Left
                                        triangle7_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check against the odd-suffix pieces (triangle1_1 to triangle61_5). It runs
        ' whether or not an anchor was found, and undoes the drop if a placed piece already holds
        ' exactly this position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle7_5 has an odd suffix itself and is now disabled at this
                            ' very spot, so it is excluded by name. Without this it would always
                            ' collide with itself.
                            If triangle7_5.Top = ctrl4.Top And triangle7_5.Left = ctrl4.Left And ctrl4.Name <> "triangle7_5" Then
                                triangle7_5.Enabled = True
                                triangle7_5.Top = triangle7_2.Top
                                triangle7_5.Left = triangle7_2.Left
                                triangle7_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' A new calculseul window is created and shown on every successful drop, so several
            ' can be open at once. Its fields are filled after Show.
            Dim calcul72 As New calculseul
            calcul72.Show()
            ' operation picks the operator: 1 for "+", 2 for "-", 3 for "x", 4 for ":". Any other
            ' value leaves row one as the window starts.
            If operation = 1 Then
                calcul72.chiffre1.Text = chiffre2d
                calcul72.chiffre2.Text = chiffre1g
                calcul72.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. With chiffre2d 3 and chiffre1g 5,
                ' the row reads 5 - 3. A tie takes the Else branch, which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    calcul72.chiffre1.Text = chiffre2d
                    calcul72.chiffre2.Text = chiffre1g
                Else
                    calcul72.chiffre1.Text = chiffre1g
                    calcul72.chiffre2.Text = chiffre2d
                End If

                calcul72.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds before each draw. Rnd is in [0, 1), so Int(Rnd() * 2 + 1) is 1
                ' or 2; for example, 0.73 gives Int(2.46) = 2, which puts chiffre1g first.
                Randomize()
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    calcul72.chiffre1.Text = chiffre2d
                    calcul72.chiffre2.Text = chiffre1g
                Else
                    calcul72.chiffre1.Text = chiffre1g
                    calcul72.chiffre2.Text = chiffre2d
                End If
                calcul72.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first. For example, 8 and 2 give 8 : 2.
                If chiffre2d > chiffre1g Then
                    calcul72.chiffre1.Text = chiffre2d
                    calcul72.chiffre2.Text = chiffre1g
                Else
                    calcul72.chiffre1.Text = chiffre1g
                    calcul72.chiffre2.Text = chiffre2d
                End If
                calcul72.signe1.Text = ":"
            End If
            ' Row two appears only when the right-hand neighbour was found. It pairs that
            ' neighbour's g number with this piece's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul72.chiffre3.Text = chiffre3g
                    calcul72.chiffre4.Text = chiffre1d
                    calcul72.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul72.chiffre3.Text = chiffre3g
                        calcul72.chiffre4.Text = chiffre1d
                    Else
                        calcul72.chiffre3.Text = chiffre1d
                        calcul72.chiffre4.Text = chiffre3g
                    End If
                    calcul72.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul72.chiffre3.Text = chiffre3g
                        calcul72.chiffre4.Text = chiffre1d
                    Else
                        calcul72.chiffre3.Text = chiffre1d
                        calcul72.chiffre4.Text = chiffre3g
                    End If
                    calcul72.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul72.chiffre3.Text = chiffre3g
                        calcul72.chiffre4.Text = chiffre1d
                    Else
                        calcul72.chiffre3.Text = chiffre1d
                        calcul72.chiffre4.Text = chiffre3g
                    End If
                    calcul72.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the lower neighbour's h number with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul72.chiffre5.Text = chiffre4h
                    calcul72.chiffre6.Text = chiffre1b
                    calcul72.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul72.chiffre5.Text = chiffre4h
                        calcul72.chiffre6.Text = chiffre1b
                    Else
                        calcul72.chiffre5.Text = chiffre1b
                        calcul72.chiffre6.Text = chiffre4h
                    End If
                    calcul72.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul72.chiffre5.Text = chiffre4h
                        calcul72.chiffre6.Text = chiffre1b
                    Else
                        calcul72.chiffre5.Text = chiffre1b
                        calcul72.chiffre6.Text = chiffre4h
                    End If
                    calcul72.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul72.chiffre5.Text = chiffre4h
                        calcul72.chiffre6.Text = chiffre1b
                    Else
                        calcul72.chiffre5.Text = chiffre1b
                        calcul72.chiffre6.Text = chiffre4h
                    End If
                    calcul72.signe3.Text = ":"
                End If
            End If
            ' Missing rows are shown as "/" and their result boxes are disabled, so only the
            ' matched pairs can be answered.
            If trd1 = 0 Then
                calcul72.chiffre3.Text = "/"
                calcul72.chiffre4.Text = "/"
                calcul72.resultat2.Text = "/"
                calcul72.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul72.chiffre5.Text = "/"
                calcul72.chiffre6.Text = "/"
                calcul72.resultat3.Text = "/"
                calcul72.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing. With one extra row it stays
            ' open.
            If trd1 = 0 And trh1 = 0 Then
                calcul72.total.Text = "/"
                calcul72.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the nombrechiffre prefix is set on the two labels of row
            ' one in every case, and on rows two and three only when they exist.
            If chiffremultiple = 1 Then
                calcul72.m1.Text = nombrechiffre & " x"
                calcul72.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul72.m3.Text = nombrechiffre & " x"
                    calcul72.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul72.m5.Text = nombrechiffre & " x"
                    calcul72.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second try: the piece is placed to the left of an anchor. It is reached only when the
        ' first try found nothing, because any undo in the first try would already have exited.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Here the target is 30 pixels left of the anchor, and the
                                ' anchor's g couleur must be 1 or 4. For example, an anchor at
                                ' Left 200 and a drop at Left 165 give 165 - 170 = -5, so the
                                ' piece snaps to 170.
                                If (triangle7_5.Top - ctrl.Top <= 10) And (triangle7_5.Top - ctrl.Top >= -10) And (triangle7_5.Left - (ctrl.Left - 30) <= 10) And (triangle7_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle7_5.Top = ctrl.Top
                                        triangle7_5.Left = ctrl.Left - 30
                                        triangle7_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 on this path only and is not cleared
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle7_5.Top = triangle7_2.Top
                                        triangle7_5.Left = triangle7_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The neighbour 30 pixels to the left touches this piece with its d side, so its d
            ' couleur is checked against 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle7_5.Left - 30 = ctrl2.Left) And triangle7_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle7_5.Top = triangle7_2.Top
                                            triangle7_5.Left = triangle7_2.Left
                                            triangle7_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A piece exactly 53 pixels below is checked the same way as in the first try, and the
            ' result goes into chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle7_5.Top + 53 = ctrl3.Top And triangle7_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle7_5.Top = triangle7_2.Top
                                            triangle7_5.Left = triangle7_2.Left
                                            triangle7_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as before, applied to the position reached by the second try.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_5.Top = ctrl4.Top And triangle7_5.Left = ctrl4.Left And ctrl4.Name <> "triangle7_5" Then
                                    triangle7_5.Enabled = True
                                    triangle7_5.Top = triangle7_2.Top
                                    triangle7_5.Left = triangle7_2.Left
                                    triangle7_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the anchor's g number with this piece's chiffre1d. Row two pairs the
            ' left neighbour's d number with chiffre1g.
            If trg2 = 1 Then
                Dim calcul72 As New calculseul
                calcul72.Show()
                If operation = 1 Then
                    calcul72.chiffre1.Text = chiffre2g
                    calcul72.chiffre2.Text = chiffre1d
                    calcul72.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' As in the first try, subtraction and division put the larger value first,
                    ' and multiplication draws a random order.
                    If chiffre2g > chiffre1d Then
                        calcul72.chiffre1.Text = chiffre2g
                        calcul72.chiffre2.Text = chiffre1d
                    Else
                        calcul72.chiffre1.Text = chiffre1d
                        calcul72.chiffre2.Text = chiffre2g
                    End If

                    calcul72.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul72.chiffre1.Text = chiffre2g
                        calcul72.chiffre2.Text = chiffre1d
                    Else
                        calcul72.chiffre1.Text = chiffre1d
                        calcul72.chiffre2.Text = chiffre2g
                    End If
                    calcul72.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul72.chiffre1.Text = chiffre2g
                        calcul72.chiffre2.Text = chiffre1d
                    Else
                        calcul72.chiffre1.Text = chiffre1d
                        calcul72.chiffre2.Text = chiffre2g
                    End If
                    calcul72.signe1.Text = ":"
                End If
                ' Row two is filled only when the left neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul72.chiffre3.Text = chiffre3d
                        calcul72.chiffre4.Text = chiffre1g
                        calcul72.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul72.chiffre3.Text = chiffre3d
                            calcul72.chiffre4.Text = chiffre1g
                        Else
                            calcul72.chiffre3.Text = chiffre1g
                            calcul72.chiffre4.Text = chiffre3d
                        End If
                        calcul72.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul72.chiffre3.Text = chiffre3d
                            calcul72.chiffre4.Text = chiffre1g
                        Else
                            calcul72.chiffre3.Text = chiffre1g
                            calcul72.chiffre4.Text = chiffre3d
                        End If
                        calcul72.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul72.chiffre3.Text = chiffre3d
                            calcul72.chiffre4.Text = chiffre1g
                        Else
                            calcul72.chiffre3.Text = chiffre1g
                            calcul72.chiffre4.Text = chiffre3d
                        End If
                        calcul72.signe2.Text = ":"
                    End If
                End If
                ' Row three is filled only when the piece below matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul72.chiffre5.Text = chiffre4h
                        calcul72.chiffre6.Text = chiffre1b
                        calcul72.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul72.chiffre5.Text = chiffre4h
                            calcul72.chiffre6.Text = chiffre1b
                        Else
                            calcul72.chiffre5.Text = chiffre1b
                            calcul72.chiffre6.Text = chiffre4h
                        End If
                        calcul72.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul72.chiffre5.Text = chiffre4h
                            calcul72.chiffre6.Text = chiffre1b
                        Else
                            calcul72.chiffre5.Text = chiffre1b
                            calcul72.chiffre6.Text = chiffre4h
                        End If
                        calcul72.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul72.chiffre5.Text = chiffre4h
                            calcul72.chiffre6.Text = chiffre1b
                        Else
                            calcul72.chiffre5.Text = chiffre1b
                            calcul72.chiffre6.Text = chiffre4h
                        End If
                        calcul72.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows get "/" and disabled result boxes, as in the first try.
                If trd2 = 0 Then
                    calcul72.chiffre3.Text = "/"
                    calcul72.chiffre4.Text = "/"
                    calcul72.resultat2.Text = "/"
                    calcul72.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul72.chiffre5.Text = "/"
                    calcul72.chiffre6.Text = "/"
                    calcul72.resultat3.Text = "/"
                    calcul72.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul72.total.Text = "/"
                    calcul72.total.Enabled = False
                End If
                ' The prefix labels follow the same rule as in the first try: row one always, rows
                ' two and three only when present.
                If chiffremultiple = 1 Then
                    calcul72.m1.Text = nombrechiffre & " x"
                    calcul72.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul72.m3.Text = nombrechiffre & " x"
                        calcul72.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul72.m5.Text = nombrechiffre & " x"
                        calcul72.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third try: the piece sits above an anchor. It runs only when neither side try found an
        ' anchor.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The target Top is 53 pixels above the anchor. With the anchor at
                                ' Top 300 and a drop at Top 250, 250 - 300 + 53 = 3 is within 10,
                                ' so Top becomes 247.
                                If (triangle7_5.Top - ctrl.Top + 53 <= 10) And (triangle7_5.Top - ctrl.Top + 53 >= -10) And (triangle7_5.Left - ctrl.Left <= 10) And (triangle7_5.Left - ctrl.Left >= -10) Then
                                    ' The anchor's h couleur must be 2 or 4. The number it gives
                                    ' is stored in chiffre2h and later paired with chiffre1b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle7_5.Top = ctrl.Top - 53
                                        triangle7_5.Left = ctrl.Left
                                        triangle7_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle7_5.Top = triangle7_2.Top
                                        triangle7_5.Left = triangle7_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The left neighbour at exactly 30 pixels left is checked with its d couleur, which
            ' must be 3 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle7_5.Left - 30 = ctrl2.Left) And triangle7_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle7_5.Top = triangle7_2.Top
                                            triangle7_5.Left = triangle7_2.Left
                                            triangle7_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbour at exactly 30 pixels right is checked with its g couleur, which
            ' must be 1 or 4. A mismatch undoes the placement like the other checks.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle7_5.Left + 30 = ctrl3.Left) And triangle7_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle7_5.Top = triangle7_2.Top
                                            triangle7_5.Left = triangle7_2.Left
                                            triangle7_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap check for the position reached by the third try.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_5.Top = ctrl4.Top And triangle7_5.Left = ctrl4.Left And ctrl4.Name <> "triangle7_5" Then
                                    triangle7_5.Enabled = True
                                    triangle7_5.Top = triangle7_2.Top
                                    triangle7_5.Left = triangle7_2.Left
                                    triangle7_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs chiffre2h from the anchor below with this piece's chiffre1b. Row two
            ' uses chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim calcul72 As New calculseul
                calcul72.Show()
                If operation = 1 Then
                    calcul72.chiffre1.Text = chiffre2h
                    calcul72.chiffre2.Text = chiffre1b
                    calcul72.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The ordering rules match the other tries: larger value first for "-" and
                    ' ":", random order for "x".
                    If chiffre2h > chiffre1b Then
                        calcul72.chiffre1.Text = chiffre2h
                        calcul72.chiffre2.Text = chiffre1b
                    Else
                        calcul72.chiffre1.Text = chiffre1b
                        calcul72.chiffre2.Text = chiffre2h
                    End If

                    calcul72.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul72.chiffre1.Text = chiffre2h
                        calcul72.chiffre2.Text = chiffre1b
                    Else
                        calcul72.chiffre1.Text = chiffre1b
                        calcul72.chiffre2.Text = chiffre2h
                    End If
                    calcul72.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul72.chiffre1.Text = chiffre2h
                        calcul72.chiffre2.Text = chiffre1b
                    Else
                        calcul72.chiffre1.Text = chiffre1b
                        calcul72.chiffre2.Text = chiffre2h
                    End If
                    calcul72.signe1.Text = ":"
                End If
                ' Row two depends on trd3, which either neighbour check of this try can set.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul72.chiffre3.Text = chiffre3d
                        calcul72.chiffre4.Text = chiffre1g
                        calcul72.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul72.chiffre3.Text = chiffre3d
                            calcul72.chiffre4.Text = chiffre1g
                        Else
                            calcul72.chiffre3.Text = chiffre1g
                            calcul72.chiffre4.Text = chiffre3d
                        End If
                        calcul72.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul72.chiffre3.Text = chiffre3d
                            calcul72.chiffre4.Text = chiffre1g
                        Else
                            calcul72.chiffre3.Text = chiffre1g
                            calcul72.chiffre4.Text = chiffre3d
                        End If
                        calcul72.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul72.chiffre3.Text = chiffre3d
                            calcul72.chiffre4.Text = chiffre1g
                        Else
                            calcul72.chiffre3.Text = chiffre1g
                            calcul72.chiffre4.Text = chiffre3d
                        End If
                        calcul72.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul72.chiffre5.Text = chiffre4h
                        calcul72.chiffre6.Text = chiffre1b
                        calcul72.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul72.chiffre5.Text = chiffre4h
                            calcul72.chiffre6.Text = chiffre1b
                        Else
                            calcul72.chiffre5.Text = chiffre1b
                            calcul72.chiffre6.Text = chiffre4h
                        End If
                        calcul72.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul72.chiffre5.Text = chiffre4h
                            calcul72.chiffre6.Text = chiffre1b
                        Else
                            calcul72.chiffre5.Text = chiffre1b
                            calcul72.chiffre6.Text = chiffre4h
                        End If
                        calcul72.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul72.chiffre5.Text = chiffre4h
                            calcul72.chiffre6.Text = chiffre1b
                        Else
                            calcul72.chiffre5.Text = chiffre1b
                            calcul72.chiffre6.Text = chiffre4h
                        End If
                        calcul72.signe3.Text = ":"
                    End If
                End If
                ' Missing rows again get "/" and disabled result boxes, and total is disabled only
                ' when both extra rows are missing.
                If trd3 = 0 Then
                    calcul72.chiffre3.Text = "/"
                    calcul72.chiffre4.Text = "/"
                    calcul72.resultat2.Text = "/"
                    calcul72.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul72.chiffre5.Text = "/"
                    calcul72.chiffre6.Text = "/"
                    calcul72.resultat3.Text = "/"
                    calcul72.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul72.total.Text = "/"
                    calcul72.total.Enabled = False
                End If
                ' When chiffremultiple is 1, the prefix labels are set for row one and for each
                ' row that is present.
                If chiffremultiple = 1 Then
                    calcul72.m1.Text = nombrechiffre & " x"
                    calcul72.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul72.m3.Text = nombrechiffre & " x"
                        calcul72.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul72.m5.Text = nombrechiffre & " x"
                        calcul72.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter goes up once per successful drop, whichever try succeeded, and compteur
        ' shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no try found an anchor, the piece returns to triangle7_2's position. It stays
        ' enabled because it was never disabled on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle7_5.Top = triangle7_2.Top
            triangle7_5.Left = triangle7_2.Left
        End If
    End Sub

End Class
