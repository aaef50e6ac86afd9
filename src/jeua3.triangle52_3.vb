' Handles the mouse release for the piece triangle52_3 among the triangle pictures in Panel1. It
' decides whether the drop lands next to a piece already fixed there and, if so, opens a
' calculseul form holding the calculations to solve. The drop is tried against an anchor in a
' fixed order: first an anchor on the left, then one on the right, then one underneath, and each
' later attempt runs only if the earlier ones matched nothing. Before calling couleur_triangle or
' chiffrage the handler writes a name into couleur1 or chiffre, and afterwards it reads couleur or
' chiffred/chiffreg/chiffreh. Once snapped, the piece looks for exact neighbours on its other side
' and underneath. A drop that overlaps a fixed odd-numbered piece, or that matches no anchor, puts
' triangle52_3 back at triangle52_2's position.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Throughout this handler Enabled = False is what marks a piece as placed, and every loop
    ''' below treats only disabled pieces as fixed.
    ''' </summary>
    Private Sub triangle52_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_3.MouseUpEvent
        ' In the ActiveX mouse convention, 1 is the left button and 2 the right. A right click
        ' hides this piece and shows triangle52_4 in front of it. The rest of the handler does not
        ' run for triangle52_3.
        If (e.button = 2) Then
            triangle52_3.Visible = False
            triangle52_4.Visible = True
            triangle52_4.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears the drag flag. The placement logic below still runs
        ' for any button value other than 2.
        If (e.button = 1) Then
            _mouseDown = False
        End If
        ' All nine flags are reset on every release so a previous drop cannot leak in. trgN
        ' records that anchor attempt N snapped the piece, trdN that a side neighbour was found,
        ' and trhN that a neighbour underneath was found.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are triangle52_3's own edge values: 6 against a piece on its left, 2 against a
        ' piece on its right, and 4 against the piece found 53 px below. Each one is paired with
        ' the value read from a touching piece to build one line of the calculation form.
        chiffre1g = 6
        chiffre1d = 2
        chiffre1b = 4
        ' First attempt looks for a placed anchor on the left whose right edge the dropped piece
        ' sits against. Names run over a = 1..61 with even b only, so triangle52_3, whose suffix 3
        ' is odd, is never tested against itself here.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Each candidate name is found by a linear scan of Panel1.Controls comparing Name,
                ' so one full scan compares 61 x 3 = 183 names against every control in the panel.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed pieces whose Top is above socle1.Top minus one piece height
                        ' can serve as anchors. The neighbour searches further down drop this
                        ' height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) skips the 8-character prefix "triangle" and
                            ' keeps the index part, so triangle7_4 gives coul7_4d. couleur is read
                            ' right after couleur_triangle, so the test below depends on that call
                            ' leaving the value for the name in couleur1.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap test allows 10 px on each axis around the slot 30 px to the
                            ' right of the anchor. For example, an anchor at Top 100, Left 210 and
                            ' a drop at Top 110, Left 245 give differences of 10 and 245 - 240 =
                            ' 5, both in range, so the piece snaps to Top 100, Left 240.
                            If triangle52_3.Top - ctrl.Top <= 10 And triangle52_3.Top - ctrl.Top >= -10 And triangle52_3.Left - (ctrl.Left + 30) <= 10 And triangle52_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only the values 1 and 4 on the anchor's right edge accept a
                                ' piece on that side. Any other value sends the piece back to
                                ' triangle52_2's spot and ends the handler with no calculation.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' The value is copied out at once because chiffre and the
                                    ' chiffred/chiffreg/chiffreh fields are reused for every later
                                    ' edge read in this handler.
                                    chiffre2d = chiffred
                                    triangle52_3.Top = ctrl.Top
                                    triangle52_3.Left = ctrl.Left + 30
                                    ' Disabling the piece makes it count as placed for the Enabled
                                    ' = False tests used below. The scan does not stop at this
                                    ' match, so a later anchor also in range would move the piece
                                    ' again and overwrite chiffre2d.
                                    triangle52_3.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle52_3.Top = triangle52_2.Top
                                    triangle52_3.Left = triangle52_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The right-hand neighbour search runs only after the snap, because it compares exact
        ' coordinates. It wants a placed piece at this piece's Left + 30 and the same Top, and
        ' that piece's left edge (g) must read 1 to 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle52_3.Left + 30 = ctrl2.Left And triangle52_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour with an unaccepted value undoes the
                                        ' placement. The piece returns to triangle52_2's spot and
                                        ' is re-enabled so it can be dragged again.
                                        triangle52_3.Top = triangle52_2.Top
                                        triangle52_3.Left = triangle52_2.Left
                                        triangle52_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The neighbour underneath must match exactly at Top + 53 with the same Left, and its h
        ' edge must be 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' For example, this piece at Top 100, Left 240 matches a placed
                                ' piece at Top 153, Left 240.
                                If triangle52_3.Top + 53 = ctrl3.Top And triangle52_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle52_3.Top = triangle52_2.Top
                                        triangle52_3.Left = triangle52_2.Left
                                        triangle52_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap check covers the odd-numbered pieces (suffixes 1, 3, 5): if a placed one
        ' already sits exactly at the snapped Top and Left, the drop is rejected. The name test
        ' excludes triangle52_3 itself, which is odd-numbered and may just have been disabled at
        ' that spot. Because the check runs after the neighbour searches, the values they gathered
        ' are simply discarded on rejection.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle52_3.Top = ctrl4.Top And triangle52_3.Left = ctrl4.Left And ctrl4.Name <> "triangle52_3" Then
                                ' Re-enabling is needed because the snap disabled the piece.
                                ' Without it the piece would stay marked as placed at
                                ' triangle52_2's spot.
                                triangle52_3.Enabled = True
                                triangle52_3.Top = triangle52_2.Top
                                triangle52_3.Left = triangle52_2.Left
                                triangle52_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul form is created and shown for each accepted drop. Each of its three
        ' lines holds two operands and a sign taken from operation: 1 gives "+", 2 gives "-", 3
        ' gives "x" and 4 gives ":".
        If trg1 = 1 Then
            Dim calcdroit As New calculseul
            calcdroit.Show()
            If operation = 1 Then
                calcdroit.chiffre1.Text = chiffre2d
                calcdroit.chiffre2.Text = chiffre1g
                calcdroit.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the larger of the two by the > test is shown first. For
                ' example, chiffre2d = 5 against chiffre1g = 6 fails the test, so the line shows 6
                ' - 5.
                If chiffre2d > chiffre1g Then
                    calcdroit.chiffre1.Text = chiffre2d
                    calcdroit.chiffre2.Text = chiffre1g
                Else
                    calcdroit.chiffre1.Text = chiffre1g
                    calcdroit.chiffre2.Text = chiffre2d
                End If
                calcdroit.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer and Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is 1 or 2 with even odds. It only decides which operand is
                ' shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcdroit.chiffre1.Text = chiffre2d
                    calcdroit.chiffre2.Text = chiffre1g
                Else
                    calcdroit.chiffre1.Text = chiffre1g
                    calcdroit.chiffre2.Text = chiffre2d
                End If
                calcdroit.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first; for example, an anchor value of 2
                ' against the own value 6 shows 6 : 2.
                If chiffre2d > chiffre1g Then
                    calcdroit.chiffre1.Text = chiffre2d
                    calcdroit.chiffre2.Text = chiffre1g
                Else
                    calcdroit.chiffre1.Text = chiffre1g
                    calcdroit.chiffre2.Text = chiffre2d
                End If
                calcdroit.signe1.Text = ":"
            End If

            If trd1 = 1 Then
                If operation = 1 Then
                    calcdroit.chiffre3.Text = chiffre3g
                    calcdroit.chiffre4.Text = chiffre1d
                    calcdroit.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcdroit.chiffre3.Text = chiffre3g
                        calcdroit.chiffre4.Text = chiffre1d
                    Else
                        calcdroit.chiffre3.Text = chiffre1d
                        calcdroit.chiffre4.Text = chiffre3g
                    End If
                    calcdroit.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication line draws its own random order, so two lines in the
                    ' same form can be ordered differently.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcdroit.chiffre3.Text = chiffre3g
                        calcdroit.chiffre4.Text = chiffre1d
                    Else
                        calcdroit.chiffre3.Text = chiffre1d
                        calcdroit.chiffre4.Text = chiffre3g
                    End If
                    calcdroit.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcdroit.chiffre3.Text = chiffre3g
                        calcdroit.chiffre4.Text = chiffre1d
                    Else
                        calcdroit.chiffre3.Text = chiffre1d
                        calcdroit.chiffre4.Text = chiffre3g
                    End If
                    calcdroit.signe2.Text = ":"
                End If
            End If

            If trh1 = 1 Then
                If operation = 1 Then
                    calcdroit.chiffre5.Text = chiffre4h
                    calcdroit.chiffre6.Text = chiffre1b
                    calcdroit.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcdroit.chiffre5.Text = chiffre4h
                        calcdroit.chiffre6.Text = chiffre1b
                    Else
                        calcdroit.chiffre5.Text = chiffre1b
                        calcdroit.chiffre6.Text = chiffre4h
                    End If
                    calcdroit.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcdroit.chiffre5.Text = chiffre4h
                        calcdroit.chiffre6.Text = chiffre1b
                    Else
                        calcdroit.chiffre5.Text = chiffre1b
                        calcdroit.chiffre6.Text = chiffre4h
                    End If
                    calcdroit.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcdroit.chiffre5.Text = chiffre4h
                        calcdroit.chiffre6.Text = chiffre1b
                    Else
                        calcdroit.chiffre5.Text = chiffre1b
                        calcdroit.chiffre6.Text = chiffre4h
                    End If
                    calcdroit.signe3.Text = ":"
                End If
            End If

            ' Lines with no neighbour are filled with "/" and their result box is disabled, so
            ' only the lines that exist can be answered.
            If trd1 = 0 Then
                calcdroit.chiffre3.Text = "/"
                calcdroit.chiffre4.Text = "/"
                calcdroit.resultat2.Text = "/"
                calcdroit.resultat2.Enabled = False
            End If


            If trh1 = 0 Then
                calcdroit.chiffre5.Text = "/"
                calcdroit.chiffre6.Text = "/"
                calcdroit.resultat3.Text = "/"
                calcdroit.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calcdroit.total.Text = "/"
                calcdroit.total.Enabled = False
            End If
            If chiffremultiple = 1 Then
                calcdroit.m1.Text = nombrechiffre & " x"
                calcdroit.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calcdroit.m3.Text = nombrechiffre & " x"
                    calcdroit.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcdroit.m5.Text = nombrechiffre & " x"
                    calcdroit.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The second attempt runs only when no left anchor was found. Here the anchor is on the
        ' right: the piece snaps 30 px to its left, and the anchor's left edge (g) is the touching
        ' value.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, an anchor at Left 300 puts the target slot at 270,
                                ' and a drop at Left 262 gives 262 - 270 = -8, inside the -10 to
                                ' 10 window.
                                If triangle52_3.Top - ctrl.Top <= 10 And triangle52_3.Top - ctrl.Top >= -10 And triangle52_3.Left - (ctrl.Left - 30) <= 10 And triangle52_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Any left-edge value from 1 to 4 accepts the anchor, a wider
                                    ' set than the 1 or 4 the first attempt requires of a right
                                    ' edge.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle52_3.Top = ctrl.Top
                                        triangle52_3.Left = ctrl.Left - 30
                                        triangle52_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this second attempt, and only
                                        ' when a right-hand anchor snaps the piece.
                                        gauche = 1
                                    Else
                                        triangle52_3.Top = triangle52_2.Top
                                        triangle52_3.Left = triangle52_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the anchor on the right, the side neighbour to find is on the left at Left -
            ' 30. It is read through its d edge, which must be 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle52_3.Left - 30 = ctrl2.Left And triangle52_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle52_3.Top = triangle52_2.Top
                                            triangle52_3.Left = triangle52_2.Left
                                            triangle52_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This uses the same neighbour-underneath rule as the first attempt, recorded in trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle52_3.Top + 53 = ctrl3.Top And triangle52_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle52_3.Top = triangle52_2.Top
                                            triangle52_3.Left = triangle52_2.Left
                                            triangle52_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This applies the same overlap rejection as the first attempt, to the position chosen
            ' by the right-hand anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_3.Top = ctrl4.Top And triangle52_3.Left = ctrl4.Left And ctrl4.Name <> "triangle52_3" Then
                                    triangle52_3.Enabled = True
                                    triangle52_3.Top = triangle52_2.Top
                                    triangle52_3.Left = triangle52_2.Left
                                    triangle52_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then
                Dim calcdroit As New calculseul
                calcdroit.Show()
                If operation = 1 Then
                    calcdroit.chiffre1.Text = chiffre2g
                    calcdroit.chiffre2.Text = chiffre1d
                    calcdroit.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, an anchor value of 3 against the own value 2 shows 3 - 2, while
                    ' an anchor value of 1 shows 2 - 1.
                    If chiffre2g > chiffre1d Then
                        calcdroit.chiffre1.Text = chiffre2g
                        calcdroit.chiffre2.Text = chiffre1d
                    Else
                        calcdroit.chiffre1.Text = chiffre1d
                        calcdroit.chiffre2.Text = chiffre2g
                    End If
                    calcdroit.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcdroit.chiffre1.Text = chiffre2g
                        calcdroit.chiffre2.Text = chiffre1d
                    Else
                        calcdroit.chiffre1.Text = chiffre1d
                        calcdroit.chiffre2.Text = chiffre2g
                    End If
                    calcdroit.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcdroit.chiffre1.Text = chiffre2g
                        calcdroit.chiffre2.Text = chiffre1d
                    Else
                        calcdroit.chiffre1.Text = chiffre1d
                        calcdroit.chiffre2.Text = chiffre2g
                    End If
                    calcdroit.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calcdroit.chiffre3.Text = chiffre3d
                        calcdroit.chiffre4.Text = chiffre1g
                        calcdroit.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcdroit.chiffre3.Text = chiffre3d
                            calcdroit.chiffre4.Text = chiffre1g
                        Else
                            calcdroit.chiffre3.Text = chiffre1g
                            calcdroit.chiffre4.Text = chiffre3d
                        End If
                        calcdroit.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcdroit.chiffre3.Text = chiffre3d
                            calcdroit.chiffre4.Text = chiffre1g
                        Else
                            calcdroit.chiffre3.Text = chiffre1g
                            calcdroit.chiffre4.Text = chiffre3d
                        End If
                        calcdroit.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcdroit.chiffre3.Text = chiffre3d
                            calcdroit.chiffre4.Text = chiffre1g
                        Else
                            calcdroit.chiffre3.Text = chiffre1g
                            calcdroit.chiffre4.Text = chiffre3d
                        End If
                        calcdroit.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcdroit.chiffre5.Text = chiffre4h
                        calcdroit.chiffre6.Text = chiffre1b
                        calcdroit.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcdroit.chiffre5.Text = chiffre4h
                            calcdroit.chiffre6.Text = chiffre1b
                        Else
                            calcdroit.chiffre5.Text = chiffre1b
                            calcdroit.chiffre6.Text = chiffre4h
                        End If
                        calcdroit.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcdroit.chiffre5.Text = chiffre4h
                            calcdroit.chiffre6.Text = chiffre1b
                        Else
                            calcdroit.chiffre5.Text = chiffre1b
                            calcdroit.chiffre6.Text = chiffre4h
                        End If
                        calcdroit.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcdroit.chiffre5.Text = chiffre4h
                            calcdroit.chiffre6.Text = chiffre1b
                        Else
                            calcdroit.chiffre5.Text = chiffre1b
                            calcdroit.chiffre6.Text = chiffre4h
                        End If
                        calcdroit.signe3.Text = ":"
                    End If
                End If


                ' Unfilled lines and the total are blanked from trd2 and trh2 in the same way as
                ' in the first attempt.
                If trd2 = 0 Then
                    calcdroit.chiffre3.Text = "/"
                    calcdroit.chiffre4.Text = "/"
                    calcdroit.resultat2.Text = "/"
                    calcdroit.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcdroit.chiffre5.Text = "/"
                    calcdroit.chiffre6.Text = "/"
                    calcdroit.resultat3.Text = "/"
                    calcdroit.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcdroit.total.Text = "/"
                    calcdroit.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcdroit.m1.Text = nombrechiffre & " x"
                    calcdroit.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calcdroit.m3.Text = nombrechiffre & " x"
                        calcdroit.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcdroit.m5.Text = nombrechiffre & " x"
                        calcdroit.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' The third attempt runs only when neither side anchor matched. The anchor is now a placed
        ' piece underneath, and the piece snaps 53 px above it.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 moves the comparison to the slot 53 px above the
                                ' anchor. For example, an anchor at Top 300 and a drop at Top 250
                                ' give 250 - 300 + 53 = 3, which is in range, so the piece snaps
                                ' to Top 247 at the anchor's Left.
                                If triangle52_3.Top - ctrl.Top + 53 <= 10 And triangle52_3.Top - ctrl.Top + 53 >= -10 And triangle52_3.Left - ctrl.Left <= 10 And triangle52_3.Left - ctrl.Left >= -10 Then
                                    ' The anchor's h edge must be 3 or 4, the same values the
                                    ' neighbour-underneath searches accept.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle52_3.Top = ctrl.Top - 53
                                        triangle52_3.Left = ctrl.Left
                                        triangle52_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle52_3.Top = triangle52_2.Top
                                        triangle52_3.Left = triangle52_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The left neighbour sits at Left - 30 and is read through its d edge, which must be 1
            ' or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle52_3.Left - 30 = ctrl2.Left And triangle52_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle52_3.Top = triangle52_2.Top
                                            triangle52_3.Left = triangle52_2.Left
                                            triangle52_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right neighbour sits at Left + 30 and is read through its g edge. Its value goes
            ' to chiffre3g, and it sets trd3, the same flag the left neighbour sets.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle52_3.Left + 30 = ctrl3.Left And triangle52_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle52_3.Top = triangle52_2.Top
                                            triangle52_3.Left = triangle52_2.Left
                                            triangle52_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This applies the same overlap rejection as before, to the slot above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle52_3.Top = ctrl4.Top And triangle52_3.Left = ctrl4.Left And ctrl4.Name <> "triangle52_3" Then
                                    triangle52_3.Enabled = True
                                    triangle52_3.Top = triangle52_2.Top
                                    triangle52_3.Left = triangle52_2.Left
                                    triangle52_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                Dim calcdroit As New calculseul
                calcdroit.Show()
                If operation = 1 Then
                    calcdroit.chiffre1.Text = chiffre2h
                    calcdroit.chiffre2.Text = chiffre1b
                    calcdroit.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, an anchor value of 7 against 4 shows 7 - 4, while an anchor
                    ' value of 3 shows 4 - 3.
                    If chiffre2h > chiffre1b Then
                        calcdroit.chiffre1.Text = chiffre2h
                        calcdroit.chiffre2.Text = chiffre1b
                    Else
                        calcdroit.chiffre1.Text = chiffre1b
                        calcdroit.chiffre2.Text = chiffre2h
                    End If
                    calcdroit.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcdroit.chiffre1.Text = chiffre2h
                        calcdroit.chiffre2.Text = chiffre1b
                    Else
                        calcdroit.chiffre1.Text = chiffre1b
                        calcdroit.chiffre2.Text = chiffre2h
                    End If
                    calcdroit.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcdroit.chiffre1.Text = chiffre2h
                        calcdroit.chiffre2.Text = chiffre1b
                    Else
                        calcdroit.chiffre1.Text = chiffre1b
                        calcdroit.chiffre2.Text = chiffre2h
                    End If
                    calcdroit.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcdroit.chiffre3.Text = chiffre3d
                        calcdroit.chiffre4.Text = chiffre1g
                        calcdroit.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcdroit.chiffre3.Text = chiffre3d
                            calcdroit.chiffre4.Text = chiffre1g
                        Else
                            calcdroit.chiffre3.Text = chiffre1g
                            calcdroit.chiffre4.Text = chiffre3d
                        End If
                        calcdroit.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcdroit.chiffre3.Text = chiffre3d
                            calcdroit.chiffre4.Text = chiffre1g
                        Else
                            calcdroit.chiffre3.Text = chiffre1g
                            calcdroit.chiffre4.Text = chiffre3d
                        End If
                        calcdroit.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcdroit.chiffre3.Text = chiffre3d
                            calcdroit.chiffre4.Text = chiffre1g
                        Else
                            calcdroit.chiffre3.Text = chiffre1g
                            calcdroit.chiffre4.Text = chiffre3d
                        End If
                        calcdroit.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcdroit.chiffre5.Text = chiffre4h
                        calcdroit.chiffre6.Text = chiffre1b
                        calcdroit.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcdroit.chiffre5.Text = chiffre4h
                            calcdroit.chiffre6.Text = chiffre1b
                        Else
                            calcdroit.chiffre5.Text = chiffre1b
                            calcdroit.chiffre6.Text = chiffre4h
                        End If
                        calcdroit.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcdroit.chiffre5.Text = chiffre4h
                            calcdroit.chiffre6.Text = chiffre1b
                        Else
                            calcdroit.chiffre5.Text = chiffre1b
                            calcdroit.chiffre6.Text = chiffre4h
                        End If
                        calcdroit.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcdroit.chiffre5.Text = chiffre4h
                            calcdroit.chiffre6.Text = chiffre1b
                        Else
                            calcdroit.chiffre5.Text = chiffre1b
                            calcdroit.chiffre6.Text = chiffre4h
                        End If
                        calcdroit.signe3.Text = ":"
                    End If
                End If

                ' Unfilled lines and the total are blanked again, this time from trd3 and trh3.
                If trd3 = 0 Then
                    calcdroit.chiffre3.Text = "/"
                    calcdroit.chiffre4.Text = "/"
                    calcdroit.resultat2.Text = "/"
                    calcdroit.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcdroit.chiffre5.Text = "/"
                    calcdroit.chiffre6.Text = "/"
                    calcdroit.resultat3.Text = "/"
                    calcdroit.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcdroit.total.Text = "/"
                    calcdroit.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcdroit.m1.Text = nombrechiffre & " x"
                    calcdroit.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calcdroit.m3.Text = nombrechiffre & " x"
                        calcdroit.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcdroit.m5.Text = nombrechiffre & " x"
                        calcdroit.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Any accepted anchor, whichever attempt found it, adds one to compteurtriangle and shows
        ' the new count in compteur. Rejected drops have already left through Exit Sub and never
        ' reach this count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no anchor was in range at all, the piece goes back to triangle52_2's position. It was
        ' never disabled on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle52_3.Top = triangle52_2.Top
            triangle52_3.Left = triangle52_2.Left

        End If
    End Sub
End Class
