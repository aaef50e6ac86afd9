' Handles the release of the draggable piece triangle16_1 on Panel1: it tries to snap the piece
' next to a piece already placed and, when one snap succeeds, opens a calculseul window filled
' with up to three arithmetic rows. Snapping is tried in a fixed order. First the piece is placed
' to the right of a neighbour, then to its left, then above a neighbour below it. The trg1, trg2
' and trg3 flags make sure only the first successful attempt runs. After a snap, neighbours at
' exact offsets fill the second and third rows, and an occupancy check can still send the piece
' back. Each neighbour's value comes from building a name into couleur1 or chiffre, then calling
' couleur_triangle or chiffrage and reading couleur or chiffred, chiffreg or chiffreh. A rejected
' or unsnapped piece is moved back onto triangle16_2's position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A left release runs the placement logic. Every exit path leaves triangle16_1 either snapped
    ''' and disabled, or moved back onto triangle16_2's Top and Left. The snap offsets are 30 pixels
    ''' sideways and 53 pixels vertically, with a tolerance of 10 pixels on the first snap only.
    ''' </summary>
    Private Sub triangle16_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_1.MouseUpEvent
        ' e.button uses the VB6 codes, 1 for the left button and 2 for the right. A right release
        ' swaps in triangle16_2 and ends the handler before the placement checks below.
        If e.button = 2 Then
            Me.triangle16_1.Visible = False
            Me.triangle16_2.Visible = True
            ' Bringing triangle16_2 to the front keeps the newly shown control above the other
            ' controls in the panel's z-order, so it can be grabbed on the next press.
            Me.triangle16_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A release with any other button code besides 2
        ' (a middle click, for example) still goes through the placement checks below, but the
        ' flag is left unchanged.
        If e.button = 1 Then _mouseDown = False
        ' The trg, trd and trh flags are not declared in this handler, so they keep their values
        ' from the previous release. They must be zeroed here, or a stale 1 would skip a snap
        ' branch or fill a calculator row with old numbers.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own operands. Row operands pair one of them with the value read
        ' from a neighbour: chiffre1g with a neighbour's d value, chiffre1d with a g value, and
        ' chiffre1b with an h value. They are rewritten on every release so they hold this piece's
        ' numbers when the rows are built.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1b = 5
        '****************************CODE DE BASE GAUCHE ET**********************'

        For a = 1 To 61
            ' Only names ending in _2, _4 or _6 are tested here, for 61 x 3 = 183 candidate names.
            ' triangle16_1 itself ends in _1 and so can never be its own neighbour in these
            ' passes.
            For b = 2 To 6 Step 2
                ' Mid starting at position 9 skips the eight letters of "triangle" and keeps the
                ' rest. For triangle7_4, Mid gives "7_4", so couleur1 becomes "coul7_4d".
                triangle = "triangle" & a & "_" & b

                ' Each candidate name walks the whole Panel1 control list, so a name that matches
                ' no control is silently skipped. Matching controls are not removed after a hit,
                ' so later matches in the same loop compare against the already snapped position.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. It must also sit above
                        ' socle1.Top minus triangle1_1.Height. With a socle1.Top of 500 and a
                        ' height of 50, only neighbours with Top below 450 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The test that follows reads couleur, which is filled after couleur1
                            ' has been set to the neighbour's d name.
                            couleur_triangle()
                            ' The snap target is the neighbour's position shifted 30 pixels right,
                            ' with 10 pixels of slack each way on both axes. For a neighbour at
                            ' Left 100, Top 200 and a drop at Left 135, Top 195, the differences
                            ' are 5 and -5, so the piece snaps to Left 130, Top 200.
                            If triangle16_1.Top - ctrl.Top <= 10 And triangle16_1.Top - ctrl.Top >= -10 And triangle16_1.Left - (ctrl.Left + 30) <= 10 And triangle16_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 accepts a piece on this side. Any other
                                ' value counts as a mismatch, and the drop is refused.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage is given the same d name and yields chiffred. That
                                    ' value becomes the first operand of calculator row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" : chiffrage()
                                    chiffre2d = chiffred
                                    triangle16_1.Top = ctrl.Top
                                    triangle16_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, so other handlers'
                                    ' scans treat it as a neighbour. This is also why the
                                    ' occupancy check below excludes triangle16_1 by name.
                                    triangle16_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch, the piece jumps back onto
                                    ' triangle16_2's position and the handler stops. No counter is
                                    ' incremented and no calculator window opens.
                                    triangle16_1.Top = triangle16_2.Top
                                    triangle16_1.Left = triangle16_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' The extra neighbour passes run only after a successful snap, because they compare
        ' against the snapped coordinates.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then


                            ' This pass looks for a placed piece exactly 30 pixels to the right at
                            ' the same Top. The comparison uses strict equality with no tolerance,
                            ' so only pieces already snapped on the same grid match.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                ' Here the neighbour's g name is looked up, because it touches
                                ' triangle16_1 from the other side.
                                couleur_triangle()
                                If triangle16_1.Left + 30 = ctrl2.Left And triangle16_1.Top = ctrl2.Top Then

                                    ' couleur 3 or 4 accepts the right-hand contact. The value
                                    ' read into chiffre3g becomes row 2's operand against
                                    ' chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" : chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the snap. The piece is moved back, and
                                        ' Enabled is restored because the first pass set it to
                                        ' False. trg1 stays 1, but the handler exits before the
                                        ' counter and the calculator.
                                        triangle16_1.Top = triangle16_2.Top
                                        triangle16_1.Left = triangle16_2.Left
                                        triangle16_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' This pass looks for a placed piece exactly 53 pixels lower at
                                ' the same Left. For a snapped Top of 200, only a piece at Top 253
                                ' qualifies.
                                If triangle16_1.Top + 53 = ctrl3.Top And triangle16_1.Left = ctrl3.Left Then

                                    ' couleur 1 or 4 accepts the contact from below. chiffre4h
                                    ' then feeds row 3 against chiffre1b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h" : chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle16_1.Top = triangle16_2.Top
                                        triangle16_1.Left = triangle16_2.Left
                                        triangle16_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        '****************************CODE DE BASE****************%**********************'
        For h = 1 To 61
            ' The occupancy check scans names ending in _1, _3 and _5. If any disabled one sits at
            ' exactly the same Top and Left as the piece, that cell is taken.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle16_1 is excluded by name because it is itself disabled after
                            ' a snap and would otherwise always match its own position.
                            If triangle16_1.Top = ctrl4.Top And triangle16_1.Left = ctrl4.Left And ctrl4.Name <> "triangle16_1" Then
                                ' Enabled is restored before and after the move, so the piece can
                                ' be dragged again once it is back on triangle16_2's position.
                                triangle16_1.Enabled = True
                                triangle16_1.Top = triangle16_2.Top
                                triangle16_1.Left = triangle16_2.Left
                                triangle16_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next


            Next

        Next
        If trg1 = 1 Then
            ' A new calculseul window is created and shown for each successful snap. The fields
            ' are written after Show, so the window is already visible while it is being filled.
            Dim fergcal As New calculseul
            fergcal.Show()
            ' operation selects the exercise type: 1 for addition, 2 for subtraction, 3 for
            ' multiplication and 4 for division, each with its own sign character. Any other value
            ' leaves the signs and operands unset.
            If operation = 1 Then
                fergcal.chiffre1.Text = chiffre2d : fergcal.chiffre2.Text = chiffre1g : fergcal.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. With chiffre2d at 7 and chiffre1g
                ' at 2, the row reads 7 - 2, and with chiffre2d at 1 it reads 2 - 1.
                If chiffre2d > chiffre1g Then
                    fergcal.chiffre1.Text = chiffre2d : fergcal.chiffre2.Text = chiffre1g
                Else
                    fergcal.chiffre1.Text = chiffre1g : fergcal.chiffre2.Text = chiffre2d
                End If
                fergcal.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Int((2 * Rnd()) + 1) yields 1 or 2 with roughly equal chance, because Rnd
                ' returns a value from 0 up to but not including 1. Randomize reseeds from the
                ' system timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fergcal.chiffre1.Text = chiffre2d : fergcal.chiffre2.Text = chiffre1g
                Else
                    fergcal.chiffre1.Text = chiffre1g : fergcal.chiffre2.Text = chiffre2d
                End If
                fergcal.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger operand first, as subtraction does, so the row
                ' never divides the smaller value by the larger.
                If chiffre2d > chiffre1g Then
                    fergcal.chiffre1.Text = chiffre2d : fergcal.chiffre2.Text = chiffre1g
                Else
                    fergcal.chiffre1.Text = chiffre1g : fergcal.chiffre2.Text = chiffre2d
                End If
                fergcal.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour pass accepted a contact. It pairs
            ' that neighbour's value with chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    fergcal.chiffre3.Text = chiffre3g : fergcal.chiffre4.Text = chiffre1d : fergcal.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fergcal.chiffre3.Text = chiffre3g : fergcal.chiffre4.Text = chiffre1d
                    Else
                        fergcal.chiffre3.Text = chiffre1d : fergcal.chiffre4.Text = chiffre3g
                    End If
                    fergcal.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fergcal.chiffre3.Text = chiffre3g : fergcal.chiffre4.Text = chiffre1d
                    Else
                        fergcal.chiffre3.Text = chiffre1d : fergcal.chiffre4.Text = chiffre3g
                    End If
                    fergcal.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fergcal.chiffre3.Text = chiffre3g : fergcal.chiffre4.Text = chiffre1d
                    Else
                        fergcal.chiffre3.Text = chiffre1d : fergcal.chiffre4.Text = chiffre3g
                    End If
                    fergcal.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when a piece was found directly below. It pairs that piece's
            ' value with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    fergcal.chiffre5.Text = chiffre4h : fergcal.chiffre6.Text = chiffre1b : fergcal.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        fergcal.chiffre5.Text = chiffre4h : fergcal.chiffre6.Text = chiffre1b
                    Else
                        fergcal.chiffre5.Text = chiffre1b : fergcal.chiffre6.Text = chiffre4h
                    End If
                    fergcal.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fergcal.chiffre5.Text = chiffre4h : fergcal.chiffre6.Text = chiffre1b
                    Else
                        fergcal.chiffre5.Text = chiffre1b : fergcal.chiffre6.Text = chiffre4h
                    End If
                    fergcal.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        fergcal.chiffre5.Text = chiffre4h : fergcal.chiffre6.Text = chiffre1b
                    Else
                        fergcal.chiffre5.Text = chiffre1b : fergcal.chiffre6.Text = chiffre4h
                    End If
                    fergcal.signe3.Text = ":"
                End If
            End If
            ' Rows without a neighbour show "/" in their operands and result, and the result field
            ' is disabled so nothing can be typed there.
            If trd1 = 0 Then
                fergcal.chiffre3.Text = "/" : fergcal.chiffre4.Text = "/" : fergcal.resultat2.Text = "/" : fergcal.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fergcal.chiffre5.Text = "/" : fergcal.chiffre6.Text = "/" : fergcal.resultat3.Text = "/" : fergcal.resultat3.Enabled = False
            End If
            ' The total field is disabled only when both extra rows are missing. With one row
            ' present it stays active alongside row 1.
            If trd1 = 0 And trh1 = 0 Then
                fergcal.total.Text = "/" : fergcal.total.Enabled = False
            End If

            ' When chiffremultiple is 1, every filled row also shows nombrechiffre followed by "
            ' x" before both operands. Blanked rows keep their labels untouched.
            If chiffremultiple = 1 Then
                fergcal.m1.Text = nombrechiffre & " x"
                fergcal.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fergcal.m3.Text = nombrechiffre & " x"
                    fergcal.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fergcal.m5.Text = nombrechiffre & " x"
                    fergcal.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' This branch is reached only if no right-side snap happened. It repeats the placement
        ' with the piece to the left of a neighbour, so the neighbour's g name and couleur 3 or 4
        ' are used.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is now the neighbour's Left minus 30. A neighbour at
                                ' Left 100, Top 200 catches drops with Left from 60 to 80 and Top
                                ' from 190 to 210.
                                If triangle16_1.Top - ctrl.Top <= 10 And triangle16_1.Top - ctrl.Top >= -10 And triangle16_1.Left - (ctrl.Left - 30) <= 10 And triangle16_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" : chiffrage()
                                        chiffre2g = chiffreg
                                        triangle16_1.Top = ctrl.Top
                                        triangle16_1.Left = ctrl.Left - 30
                                        triangle16_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle16_1.Top = triangle16_2.Top
                                        triangle16_1.Left = triangle16_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' After a left-side snap, a second neighbour is sought exactly
                                    ' 30 pixels further left. Its d name must have couleur 2 or 4.
                                    If triangle16_1.Left - 30 = ctrl2.Left And triangle16_1.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" : chiffrage()
                                            ' chiffre3d feeds row 2 of this branch against
                                            ' chiffre1g, the mirror image of the first branch's
                                            ' pairing.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else

                                            triangle16_1.Top = triangle16_2.Top
                                            triangle16_1.Left = triangle16_2.Left
                                            triangle16_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' The check for a piece below is the same as in the first
                                    ' branch: exactly 53 pixels lower, same Left, couleur 1 or 4.
                                    If triangle16_1.Top + 53 = ctrl3.Top And triangle16_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h" : chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle16_1.Top = triangle16_2.Top
                                            triangle16_1.Left = triangle16_2.Left
                                            triangle16_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '****************************CODE DE BASE****************%**********************'
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The same occupancy rule applies here. It runs even when trg2
                                ' stayed 0, but without a snap the piece almost never sits exactly
                                ' on a placed piece's coordinates.
                                If triangle16_1.Top = ctrl4.Top And triangle16_1.Left = ctrl4.Left And ctrl4.Name <> "triangle16_1" Then
                                    triangle16_1.Enabled = True
                                    triangle16_1.Top = triangle16_2.Top
                                    triangle16_1.Left = triangle16_2.Left
                                    triangle16_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Row 1 of this branch pairs the neighbour's chiffre2g with chiffre1d. The ordering
            ' rules for each operation match the first branch.
            If trg2 = 1 Then
                Dim fergcal As New calculseul
                fergcal.Show()
                If operation = 1 Then
                    fergcal.chiffre1.Text = chiffre2g : fergcal.chiffre2.Text = chiffre1d : fergcal.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        fergcal.chiffre1.Text = chiffre2g : fergcal.chiffre2.Text = chiffre1d
                    Else
                        fergcal.chiffre1.Text = chiffre1d : fergcal.chiffre2.Text = chiffre2g
                    End If
                    fergcal.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fergcal.chiffre1.Text = chiffre2g : fergcal.chiffre2.Text = chiffre1d
                    Else
                        fergcal.chiffre1.Text = chiffre1d : fergcal.chiffre2.Text = chiffre2g
                    End If
                    fergcal.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fergcal.chiffre1.Text = chiffre2g : fergcal.chiffre2.Text = chiffre1d
                    Else
                        fergcal.chiffre1.Text = chiffre1d : fergcal.chiffre2.Text = chiffre2g
                    End If
                    fergcal.signe1.Text = ":"
                End If
                ' Row 2 appears only when the far-left neighbour was accepted.
                If trd2 = 1 Then
                    If operation = 1 Then
                        fergcal.chiffre3.Text = chiffre3d : fergcal.chiffre4.Text = chiffre1g : fergcal.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fergcal.chiffre3.Text = chiffre3d : fergcal.chiffre4.Text = chiffre1g
                        Else
                            fergcal.chiffre3.Text = chiffre1g : fergcal.chiffre4.Text = chiffre3d
                        End If
                        fergcal.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fergcal.chiffre3.Text = chiffre3d : fergcal.chiffre4.Text = chiffre1g
                        Else
                            fergcal.chiffre3.Text = chiffre1g : fergcal.chiffre4.Text = chiffre3d
                        End If
                        fergcal.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fergcal.chiffre3.Text = chiffre3d : fergcal.chiffre4.Text = chiffre1g
                        Else
                            fergcal.chiffre3.Text = chiffre1g : fergcal.chiffre4.Text = chiffre3d
                        End If
                        fergcal.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses the same chiffre4h and chiffre1b pairing as the first branch, gated
                ' by trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        fergcal.chiffre5.Text = chiffre4h : fergcal.chiffre6.Text = chiffre1b : fergcal.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fergcal.chiffre5.Text = chiffre4h : fergcal.chiffre6.Text = chiffre1b
                        Else
                            fergcal.chiffre5.Text = chiffre1b : fergcal.chiffre6.Text = chiffre4h
                        End If
                        fergcal.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fergcal.chiffre5.Text = chiffre4h : fergcal.chiffre6.Text = chiffre1b
                        Else
                            fergcal.chiffre5.Text = chiffre1b : fergcal.chiffre6.Text = chiffre4h
                        End If
                        fergcal.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            fergcal.chiffre5.Text = chiffre4h : fergcal.chiffre6.Text = chiffre1b
                        Else
                            fergcal.chiffre5.Text = chiffre1b : fergcal.chiffre6.Text = chiffre4h
                        End If
                        fergcal.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    fergcal.chiffre3.Text = "/" : fergcal.chiffre4.Text = "/" : fergcal.resultat2.Text = "/" : fergcal.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fergcal.chiffre5.Text = "/" : fergcal.chiffre6.Text = "/" : fergcal.resultat3.Text = "/" : fergcal.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fergcal.total.Text = "/" : fergcal.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    fergcal.m1.Text = nombrechiffre & " x"
                    fergcal.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fergcal.m3.Text = nombrechiffre & " x"
                        fergcal.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fergcal.m5.Text = nombrechiffre & " x"
                        fergcal.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Only when neither side snap worked is the piece tried above a placed neighbour, using
        ' that neighbour's h name and couleur 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 compares the piece's Top against a point 53 pixels
                                ' above the neighbour. With the neighbour at Top 300 and the piece
                                ' at 250, 250 - 300 + 53 = 3 lies within ±10, so the piece snaps
                                ' to Top 247.
                                If triangle16_1.Top - ctrl.Top + 53 <= 10 And triangle16_1.Top - ctrl.Top + 53 >= -10 And triangle16_1.Left - ctrl.Left <= 10 And triangle16_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h" : chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece is placed exactly 53 pixels above the
                                        ' neighbour at the same Left, which the later exact-offset
                                        ' passes rely on.
                                        triangle16_1.Top = ctrl.Top - 53
                                        triangle16_1.Left = ctrl.Left
                                        triangle16_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle16_1.Top = triangle16_2.Top
                                        triangle16_1.Left = triangle16_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' From the vertical position, pieces exactly 30 pixels to the
                                    ' left (d name, couleur 2 or 4) and 30 pixels to the right (g
                                    ' name, couleur 3 or 4) are checked. Either one sets trd3.
                                    If triangle16_1.Left - 30 = ctrl2.Left And triangle16_1.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" : chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle16_1.Top = triangle16_2.Top
                                            triangle16_1.Left = triangle16_2.Left
                                            triangle16_1.Enabled = True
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

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' A mismatch on the right-hand side sends the piece back even
                                    ' if the left-hand contact was already accepted.
                                    If triangle16_1.Left + 30 = ctrl3.Left And triangle16_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g" : chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle16_1.Top = triangle16_2.Top
                                            triangle16_1.Left = triangle16_2.Left
                                            triangle16_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '****************************CODE DE BASE****************%**********************'
            For h = 1 To 61
                ' The occupancy check runs again after the vertical snap, with the same exclusion
                ' of triangle16_1 by name.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle16_1.Top = ctrl4.Top And triangle16_1.Left = ctrl4.Left And ctrl4.Name <> "triangle16_1" Then
                                    triangle16_1.Enabled = True
                                    triangle16_1.Top = triangle16_2.Top
                                    triangle16_1.Left = triangle16_2.Left
                                    triangle16_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Row 1 of the vertical branch pairs the lower neighbour's chiffre2h with chiffre1b.
            If trg3 = 1 Then
                Dim fergcal As New calculseul
                fergcal.Show()
                If operation = 1 Then
                    fergcal.chiffre1.Text = chiffre2h : fergcal.chiffre2.Text = chiffre1b : fergcal.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        fergcal.chiffre1.Text = chiffre2h : fergcal.chiffre2.Text = chiffre1b
                    Else
                        fergcal.chiffre1.Text = chiffre1b : fergcal.chiffre2.Text = chiffre2h
                    End If
                    fergcal.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fergcal.chiffre1.Text = chiffre2h : fergcal.chiffre2.Text = chiffre1b
                    Else
                        fergcal.chiffre1.Text = chiffre1b : fergcal.chiffre2.Text = chiffre2h
                    End If
                    fergcal.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        fergcal.chiffre1.Text = chiffre2h : fergcal.chiffre2.Text = chiffre1b
                    Else
                        fergcal.chiffre1.Text = chiffre1b : fergcal.chiffre2.Text = chiffre2h
                    End If
                    fergcal.signe1.Text = ":"
                End If
                ' Row 2 here is built from chiffre3d and chiffre1g whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        fergcal.chiffre3.Text = chiffre3d : fergcal.chiffre4.Text = chiffre1g : fergcal.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fergcal.chiffre3.Text = chiffre3d : fergcal.chiffre4.Text = chiffre1g
                        Else
                            fergcal.chiffre3.Text = chiffre1g : fergcal.chiffre4.Text = chiffre3d
                        End If
                        fergcal.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fergcal.chiffre3.Text = chiffre3d : fergcal.chiffre4.Text = chiffre1g
                        Else
                            fergcal.chiffre3.Text = chiffre1g : fergcal.chiffre4.Text = chiffre3d
                        End If
                        fergcal.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fergcal.chiffre3.Text = chiffre3d : fergcal.chiffre4.Text = chiffre1g
                        Else
                            fergcal.chiffre3.Text = chiffre1g : fergcal.chiffre4.Text = chiffre3d
                        End If
                        fergcal.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        fergcal.chiffre5.Text = chiffre4h : fergcal.chiffre6.Text = chiffre1b : fergcal.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fergcal.chiffre5.Text = chiffre4h : fergcal.chiffre6.Text = chiffre1b
                        Else
                            fergcal.chiffre5.Text = chiffre1b : fergcal.chiffre6.Text = chiffre4h
                        End If
                        fergcal.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fergcal.chiffre5.Text = chiffre4h : fergcal.chiffre6.Text = chiffre1b
                        Else
                            fergcal.chiffre5.Text = chiffre1b : fergcal.chiffre6.Text = chiffre4h
                        End If
                        fergcal.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            fergcal.chiffre5.Text = chiffre4h : fergcal.chiffre6.Text = chiffre1b
                        Else
                            fergcal.chiffre5.Text = chiffre1b : fergcal.chiffre6.Text = chiffre4h
                        End If
                        fergcal.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    fergcal.chiffre3.Text = "/" : fergcal.chiffre4.Text = "/" : fergcal.resultat2.Text = "/" : fergcal.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fergcal.chiffre5.Text = "/" : fergcal.chiffre6.Text = "/" : fergcal.resultat3.Text = "/" : fergcal.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fergcal.total.Text = "/" : fergcal.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    fergcal.m1.Text = nombrechiffre & " x"
                    fergcal.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fergcal.m3.Text = nombrechiffre & " x"
                        fergcal.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fergcal.m5.Text = nombrechiffre & " x"
                        fergcal.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Any one of the three snap flags counts as one placed triangle. The counter is shown in
        ' compteur after Integer-to-text conversion.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' When no branch snapped and none exited early, the piece returns to triangle16_2's
        ' position and stays enabled for another drag.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle16_1.Top = triangle16_2.Top
            triangle16_1.Left = triangle16_2.Left
        End If

    End Sub

End Class
