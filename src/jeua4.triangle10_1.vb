' Handles the release of the draggable triangle10_1 piece on Panel1. On release it tries to lock
' the piece beside or above a piece already placed there, then builds one to three arithmetic
' exercises from the numbers on the touching edges. Three placement attempts run in a fixed order:
' the piece to the right of a placed piece, then to its left, then above it. A later attempt runs
' only when the earlier ones found no anchor. A successful attempt also looks for extra neighbours
' and checks that the spot is not already taken, then opens a calculseul window and raises
' compteurtriangle. The handler shares module-level state throughout: the trg/trd/trh flags, the
' chiffre values, operation, chiffremultiple, nombrechiffre and gauche. A rejected drop sends the
' piece back to triangle10_2's position.
Imports System.Media
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Locked pieces are found by rebuilding names of the form "triangle&lt;n&gt;_&lt;k&gt;" and
    ''' matching them against Panel1.Controls. A piece counts as placed when its Enabled is False.
    ''' This handler sets Enabled to False on triangle10_1 to lock it.
    ''' </summary>
    Private Sub triangle10_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_1.MouseUpEvent
        ' Button value 2 is the right button of the ActiveX mouse event, so the piece is swapped
        ' for triangle10_2. The placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle10_1.Visible = False
            triangle10_2.Visible = True
            triangle10_2.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any other button value except 2 skips this step
        ' but still runs the placement checks below.
        If e.button = 1 Then
            _mouseDown = False

        End If


        ' These nine module-level flags must start at zero on every drop, because the later
        ' branches read them to choose which phase ran and which rows of the exercise window to
        ' fill. trgN marks a successful anchor in phase N. trdN and trhN mark an extra side
        ' neighbour or a neighbour below in that phase.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed edge numbers of this piece. Each exercise pairs one of them with the
        ' number on the neighbour edge it touches: chiffre1g with a neighbour's d value, chiffre1d
        ' with a g value, and chiffre1b with an h value.
        chiffre1g = 3
        chiffre1d = 7
        chiffre1b = 2
        ' Phase 1 looks for a locked piece that the drop lands 30 pixels to the right of. Only
        ' names with suffix 2, 4 or 6 are built here, 61 × 3 = 183 names, and each name is
        ' compared against every control in Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                ' For example, a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only locked pieces whose Top lies above socle1 by more than one piece
                        ' height can serve as an anchor. For example, with socle1.Top 400 and a
                        ' height of 50, only pieces with Top < 350 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter "triangle" prefix, so
                            ' "triangle12_4" becomes "coul12_4d". The d suffix names the anchor
                            ' edge that triangle10_1 touches in this phase.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()

                            ' The drop is accepted within ±10 pixels on each axis of the point
                            ' (ctrl.Left + 30, ctrl.Top). For example, an anchor at Left 100, Top
                            ' 200 and a piece at Left 135, Top 195 give differences 5 and -5, so
                            ' the drop passes.
                            If triangle10_1.Top - ctrl.Top <= 10 And triangle10_1.Top - ctrl.Top >= -10 And triangle10_1.Left - (ctrl.Left + 30) <= 10 And triangle10_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' couleur is read right after couleur_triangle() has run with this
                                ' anchor's d edge in couleur1. Only the values 2 and 4 allow the
                                ' piece to attach on this side.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    ' chiffred is read right after chiffrage() has run on the same
                                    ' edge name. It becomes the first operand of row 1.
                                    chiffre2d = chiffred
                                    ' The piece snaps to exact coordinates so that the
                                    ' exact-equality neighbour checks below, at offsets of 30 and
                                    ' 53 pixels, can match. Those checks have no tolerance.
                                    triangle10_1.Top = ctrl.Top
                                    triangle10_1.Left = ctrl.Left + 30
                                    ' Locking the piece makes it look like any other placed piece.
                                    ' That is why the overlap scan further down has to exclude the
                                    ' name triangle10_1.
                                    triangle10_1.Enabled = False
                                    trg1 = 1
                                Else

                                    ' The piece is close to an anchor but the edge does not match,
                                    ' so it goes back to triangle10_2's position. Exit Sub skips
                                    ' the exercise window and the counter.
                                    triangle10_1.Top = triangle10_2.Top
                                    triangle10_1.Left = triangle10_2.Left
                                    Exit Sub


                                End If


                            End If

                        End If

                    End If

                Next

            Next
        Next

        ' Once anchored, phase 1 looks for a second locked piece sitting exactly 30 pixels to the
        ' right of the snapped piece, at the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's g edge is the one that touches the right
                                ' side of triangle10_1.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                If triangle10_1.Left + 30 = ctrl2.Left And triangle10_1.Top = ctrl2.Top Then
                                    ' Only couleur values 3 and 4 accept this edge. These mirror
                                    ' the 2 and 4 required for a d edge.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g becomes the first operand of row 2 in the
                                        ' exercise window.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else

                                        ' The piece was already locked at its anchor, so it is
                                        ' re-enabled here along with the move back. Without this
                                        ' it would stay unmovable at triangle10_2's spot.
                                        triangle10_1.Top = triangle10_2.Top
                                        triangle10_1.Left = triangle10_2.Left
                                        triangle10_1.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If


                        End If

                    Next

                Next
            Next

        End If
        ' Phase 1 also looks for a locked piece exactly 53 pixels below the snapped piece, in the
        ' same column. Its h edge supplies row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()

                                ' The check uses exact equality. For example, a piece snapped at
                                ' Top 200 matches only a neighbour with Top 253 and the same Left.
                                If triangle10_1.Top + 53 = ctrl3.Top And triangle10_1.Left = ctrl3.Left Then
                                    ' Only couleur values 1 and 4 accept an h edge.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre4h is shared by all three phases. The row-3 code
                                        ' of every phase reads this one variable.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else


                                        ' The bad edge below cancels the whole placement. The
                                        ' piece is unlocked and sent back, and no window opens.
                                        triangle10_1.Top = triangle10_2.Top
                                        triangle10_1.Left = triangle10_2.Left
                                        triangle10_1.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next
            Next

        End If

        ' This overlap scan covers names with odd suffixes 1, 3 and 5. If any locked one sits at
        ' exactly the same coordinates, the spot is already taken and the drop is undone. It runs
        ' even when phase 1 found no anchor.
        For h = 1 To 61
            For i = 1 To 5 Step 2


                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            ' triangle10_1 has an odd suffix and is itself locked after snapping,
                            ' so without the name test it would match its own position and always
                            ' be rejected.
                            If triangle10_1.Top = ctrl4.Top And triangle10_1.Left = ctrl4.Left And ctrl4.Name <> "triangle10_1" Then
                                ' The piece is unlocked and returned, and Exit Sub leaves trg1 set
                                ' without opening the window or counting the piece.
                                triangle10_1.Enabled = True
                                triangle10_1.Top = triangle10_2.Top
                                triangle10_1.Left = triangle10_2.Left
                                triangle10_1.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If

                Next

            Next
        Next
        ' A new exercise window opens for each successful phase-1 drop. Row 1 is always filled
        ' here, from the anchor's d number and this piece's chiffre1g.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' The operation code picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":".
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. For example, 5 and 3 show as "5 - 3",
                ' and 2 and 3 show as "3 - 2". Equal values take the Else branch, which displays
                ' the same thing.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication picks the operand order at random. Rnd() is in [0, 1), so Int(2 *
                ' Rnd() + 1) is 1 or 2. For example, Rnd() = 0.7 gives Int(2.4) = 2, which swaps
                ' the order.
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
                ' Division also puts the larger number first, just as subtraction does.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a neighbour was matched on the right of the snapped piece.
            ' It pairs that neighbour's g number with chiffre1d.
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
            ' Row 3 is filled only when a neighbour was matched below. It pairs chiffre4h with
            ' chiffre1b.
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
            ' A missing neighbour's row is shown as "/" and its result box is disabled so nothing
            ' can be typed there.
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
            ' The total box is kept only when at least one extra row exists. A single exercise
            ' needs no total.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of the rows in use is prefixed with
            ' nombrechiffre followed by " x". Labels of blanked rows are left alone.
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
        ' Phase 2 runs only when phase 1 found no anchor. It mirrors phase 1: the drop must land
        ' 30 pixels to the left of a locked piece.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's g edge touches the right side of triangle10_1.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' The tolerance is the same ±10 pixels, now around (ctrl.Left -
                                ' 30, ctrl.Top). For example, an anchor at Left 100 accepts a
                                ' piece Left between 60 and 80.
                                If triangle10_1.Top - ctrl.Top <= 10 And triangle10_1.Top - ctrl.Top >= -10 And triangle10_1.Left - (ctrl.Left - 30) <= 10 And triangle10_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle10_1.Top = ctrl.Top
                                        triangle10_1.Left = ctrl.Left - 30
                                        triangle10_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, which records that the
                                        ' piece was attached by its right side.
                                        gauche = 1

                                    Else

                                        ' The anchor edge is rejected, so the piece returns to
                                        ' triangle10_2 and the handler ends without a window or a
                                        ' count.
                                        triangle10_1.Top = triangle10_2.Top
                                        triangle10_1.Left = triangle10_2.Left
                                        Exit Sub


                                    End If


                                End If

                            End If

                        End If

                    Next

                Next
            Next

            ' Phase 2 looks for a second locked piece exactly 30 pixels to the left of the snapped
            ' piece. Its d edge feeds row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle10_1.Left - 30 = ctrl2.Left And triangle10_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else

                                            ' The piece is unlocked along with the move back,
                                            ' because the phase-2 anchor had already locked it.
                                            triangle10_1.Top = triangle10_2.Top
                                            triangle10_1.Left = triangle10_2.Left
                                            triangle10_1.Enabled = True
                                            Exit Sub


                                        End If


                                    End If

                                End If

                            End If

                        Next

                    Next
                Next
            End If
            ' This is the same 53-pixel check below as in phase 1, writing into the shared
            ' chiffre4h and the trh2 flag.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()

                                    If triangle10_1.Top + 53 = ctrl3.Top And triangle10_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else


                                            ' The bad edge below cancels the placement.
                                            triangle10_1.Top = triangle10_2.Top
                                            triangle10_1.Left = triangle10_2.Left
                                            triangle10_1.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next
            End If
            ' This is the same overlap scan as in phase 1, now checking the phase-2 snapped
            ' position.
            For h = 1 To 61
                For i = 1 To 5 Step 2


                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle10_1.Top = ctrl4.Top And triangle10_1.Left = ctrl4.Left And ctrl4.Name <> "triangle10_1" Then
                                    triangle10_1.Enabled = True
                                    triangle10_1.Top = triangle10_2.Top
                                    triangle10_1.Left = triangle10_2.Left
                                    triangle10_1.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' The phase-2 window pairs the anchor's g number with chiffre1d in row 1, and a left
            ' neighbour's d number with chiffre1g in row 2. The operand order and signs follow the
            ' same rules as phase 1.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                ' Row 2 is filled only when a left neighbour was matched in phase 2.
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
                ' Rows with no neighbour are blanked and their result boxes disabled, the same as
                ' in phase 1.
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

                ' The operand labels get the nombrechiffre prefix only for the rows this phase
                ' actually filled.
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

        ' Phase 3 runs only when neither side anchor was found. The drop must land 53 pixels above
        ' a locked piece, so that piece's h edge touches this piece's bottom.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()

                                ' The test accepts a piece Top within ±10 of ctrl.Top - 53. For
                                ' example, an anchor at Top 300 and a piece at Top 250 give 250 -
                                ' 300 + 53 = 3, which passes, provided the Left values differ by
                                ' at most 10.
                                If triangle10_1.Top - ctrl.Top + 53 <= 10 And triangle10_1.Top - ctrl.Top + 53 >= -10 And triangle10_1.Left - ctrl.Left <= 10 And triangle10_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece snaps exactly 53 pixels above the anchor so
                                        ' the side checks below can use exact offsets.
                                        triangle10_1.Top = ctrl.Top - 53
                                        triangle10_1.Left = ctrl.Left
                                        triangle10_1.Enabled = False
                                        trg3 = 1


                                    Else
                                        ' A mismatched edge below sends the piece back and ends
                                        ' the handler.
                                        triangle10_1.Top = triangle10_2.Top
                                        triangle10_1.Left = triangle10_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next
            Next

            ' Phase 3 looks for a locked piece exactly 30 pixels to the left of the snapped piece.
            ' Its d number becomes chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle10_1.Left - 30 = ctrl2.Left And triangle10_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            ' The piece was locked by the phase-3 anchor, so it is
                                            ' re-enabled as it returns.
                                            triangle10_1.Top = triangle10_2.Top
                                            triangle10_1.Left = triangle10_2.Left
                                            triangle10_1.Enabled = True
                                            Exit Sub

                                        End If

                                    End If


                                End If

                            End If

                        Next

                    Next
                Next
            End If

            ' Phase 3 also looks for a locked piece exactly 30 pixels to the right, at the same
            ' Top. Only couleur values 3 and 4 accept its g edge.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If triangle10_1.Left + 30 = ctrl3.Left And triangle10_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else


                                            ' A mismatched right neighbour cancels the phase-3
                                            ' placement.
                                            triangle10_1.Top = triangle10_2.Top
                                            triangle10_1.Left = triangle10_2.Left
                                            triangle10_1.Enabled = True
                                            Exit Sub

                                        End If

                                    End If


                                End If

                            End If

                        Next

                    Next
                Next
            End If

            ' This is the final overlap scan, against the phase-3 snapped position.
            For h = 1 To 61
                For i = 1 To 5 Step 2


                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle10_1.Top = ctrl4.Top And triangle10_1.Left = ctrl4.Left And ctrl4.Name <> "triangle10_1" Then
                                    triangle10_1.Enabled = True
                                    triangle10_1.Top = triangle10_2.Top
                                    triangle10_1.Left = triangle10_2.Left
                                    triangle10_1.Enabled = True


                                    Exit Sub

                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' The phase-3 window always pairs the anchor's h number with chiffre1b in row 1.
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
                ' Row 2 shows chiffre3d with chiffre1g when trd3 is set.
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
                ' Unused rows are shown as "/" with their result boxes disabled.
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

                ' The nombrechiffre prefix is applied to the row-1 labels and to any other rows in
                ' use.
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
            ' The counter rises once per drop that reaches this point with an anchor, whichever
            ' phase found it. Every early Exit Sub path skips it.
            If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
                compteurtriangle = compteurtriangle + 1
                compteur.Text = compteurtriangle
            End If
            ' No phase found an anchor, so the piece returns to triangle10_2's position. It was
            ' never locked, so it stays movable.
            If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

                triangle10_1.Top = triangle10_2.Top
                triangle10_1.Left = triangle10_2.Left


            End If

    End Sub

End Class
