' Handles the mouse release on the triangle45_5 piece. It tries to snap the piece next to a piece
' already placed on Panel1 and checks the colour codes on the touching sides. When a fit is found
' it opens a calculseul window with up to three exercises built from the numbers on those sides.
' Three anchor attempts run in order: to the right of a placed piece, to its left, then on top of
' it, and each runs only if the earlier ones did not snap. Placed pieces are found by rebuilding
' names of the form triangleN_M and matching them against Panel1.Controls, with Enabled = False
' marking a placed piece. Colours and numbers pass through shared fields: a key goes into couleur1
' or chiffre, couleur_triangle or chiffrage is called, then couleur or chiffred, chiffreg or
' chiffreh is read back.
Imports System
Imports System.Runtime.InteropServices
Imports System.Media
Imports AxTransPicture.__TransPictureCtl_MouseUpEvent
Imports AxTransPicture.__TransPictureCtl_MouseDownEvent
Imports AxTransPicture.__TransPictureCtl_MouseMoveEvent
Imports System.Threading.Thread

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle45_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_5.MouseUpEvent

        ' A right-button release hides this piece and shows triangle45_6 in its place.
        ' BringToFront keeps triangle45_6 from being drawn under pieces that overlap it. The fit
        ' tests below do not run.
        If e.button = 2 Then
            triangle45_5.Visible = False
            triangle45_6.Visible = True
            triangle45_6.BringToFront()
            Exit Sub
        End If

        ' For every button other than 2, the fit tests below run. A left release also clears the
        ' shared _mouseDown flag.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine shared flags record what this release found. trg1, trg2 and trg3 tell which
        ' anchor attempt snapped, and trdN and trhN tell whether attempt N also matched a side
        ' neighbour or a piece below. They are cleared first because the exercise rows are built
        ' from them later, and stale values from an earlier release would add rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers this piece brings to the exercises. chiffre1g is paired with a
        ' piece on its left, chiffre1d with a piece on its right, and chiffre1b with a piece below
        ' it.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1b = 2

        ' First attempt: look for a placed piece that this piece was dropped just to the right of.
        ' Names are built only with suffix 2, 4 or 6, for the numbers 1 to 61.
        For a = 1 To 61

            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                ' The whole of Panel1.Controls is walked for every built name. One scan therefore
                ' makes 61 x 3 = 183 passes over all the panel's controls.
                For Each ctrl In Me.Panel1.Controls


                    If ctrl.Name = triangle Then
                        ' Enabled = False is what marks a piece as already placed. The height test
                        ' keeps only anchors lying above a line one triangle1_1 height over
                        ' socle1. For example, if socle1.Top were 500 and triangle1_1 were 53
                        ' high, only pieces with Top under 447 would count.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid starting at the 9th character drops the 8-letter prefix
                            ' "triangle", so triangle45_2 gives the key coul45_2d. The trailing
                            ' letter picks which side of that piece is looked up, and couleur is
                            ' read right after couleur_triangle runs.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' A drop is accepted within 10 pixels, in each direction, of the slot
                            ' 30 pixels right of the placed piece. Example: placed at Left 300,
                            ' Top 100, released at Left 335, Top 95. Then 335 - 330 = 5 and 95 -
                            ' 100 = -5, so it fits.
                            If triangle45_5.Top - ctrl.Top <= 10 And triangle45_5.Top - ctrl.Top >= -10 And triangle45_5.Left - (ctrl.Left + 30) <= 10 And triangle45_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 2 and 4 are accepted on this side. Any other
                                ' code sends the piece back to triangle45_2's position and ends
                                ' the handler with no exercise.
                                If couleur = 2 Or couleur = 4 Then
                                    ' This uses the same key as the colour lookup. chiffrage fills
                                    ' chiffred, which is kept as the neighbour's number for the
                                    ' first exercise row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact offsets from the anchor is what lets the
                                    ' later neighbour and overlap checks use plain equality
                                    ' instead of a tolerance. In the example above the piece lands
                                    ' at Left 330, Top 100.
                                    triangle45_5.Top = ctrl.Top
                                    triangle45_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed for every later scan.
                                    ' The loops are not left here, so a later control at the same
                                    ' slot is still tested and can still reject the drop.
                                    triangle45_5.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle45_5.Top = triangle45_2.Top
                                    triangle45_5.Left = triangle45_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' With the piece snapped, its own right side is checked next. A placed piece exactly 30
        ' pixels to the right on the same Top must show colour 1 or 4 on its g key.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                If triangle45_5.Left + 30 = ctrl2.Left And triangle45_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is the neighbour operand of the second
                                        ' exercise row, where it is paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' The piece is re-enabled because the snap above disabled
                                        ' it. Otherwise it would sit at triangle45_2's spot still
                                        ' looking like a placed piece to every scan.
                                        triangle45_5.Top = triangle45_2.Top
                                        triangle45_5.Left = triangle45_2.Left
                                        triangle45_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next

            Next
        End If


        ' Next comes the piece below: a placed piece whose Top is exactly 53 greater and whose
        ' Left is the same. All codes from 1 to 4 pass on its h key, and any other code rejects
        ' the drop in the same way.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle45_5.Top + 53 = ctrl3.Top And triangle45_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is the neighbour operand of the third row,
                                        ' where it is paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle45_5.Top = triangle45_2.Top
                                        triangle45_5.Left = triangle45_2.Left
                                        triangle45_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next

            Next
        End If


        ' Overlap check, run whether or not a snap happened. If a placed piece with suffix 1, 3 or
        ' 5 sits at exactly the same Top and Left, the drop is undone. The name test skips this
        ' piece itself: it carries suffix 5 and, once snapped and disabled, would always match its
        ' own spot.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            If triangle45_5.Top = ctrl4.Top And triangle45_5.Left = ctrl4.Left And ctrl4.Name <> "triangle45_5" Then

                                ' Enabled is set back because a snap earlier in this call may have
                                ' disabled the piece before the overlap was found.
                                triangle45_5.Enabled = True
                                triangle45_5.Top = triangle45_2.Top
                                triangle45_5.Left = triangle45_2.Left
                                triangle45_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A fresh calculseul window is created and shown for each successful fit. Row 1 is always
        ' filled, row 2 only if trd1 is set and row 3 only if trh1 is set, each with the sign
        ' chosen by operation.
        If trg1 = 1 Then
            Dim calculseul As New calculseul()
            calculseul.Show()

            ' operation 1 is addition, with the anchor's number written first in fixed order.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd + 1) is 1 or 2, each about half the time. Randomize reseeds from the
                ' system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If


            ' The second row pairs the right-hand neighbour's chiffre3g with this piece's
            ' chiffre1d, using the same four rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the number of the piece below, chiffre4h, with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4h
                    calculseul.chiffre6.Text = chiffre1b
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If

            ' A row with no matching neighbour gets "/" in its operands and its answer box. The
            ' answer box is also disabled, so only real exercises can be typed into.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If

            ' When only the first row is active, the total box is blanked and disabled as well.
            If (trd1 = 0) And (trh1 = 0) Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row's operand labels are prefixed with
            ' nombrechiffre and " x". Labels of blanked rows are left as they are.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second attempt, made only when the first did not snap. The same scan looks for the slot
        ' 30 pixels left of a placed piece and reads that piece's g key, accepting codes 1 or 4.
        ' Example: placed at Left 300, released at Left 265. Then 265 - 270 = -5, so the piece
        ' snaps to Left 270.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls


                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                If triangle45_5.Top - ctrl.Top <= 10 And triangle45_5.Top - ctrl.Top >= -10 And triangle45_5.Left - (ctrl.Left - 30) <= 10 And triangle45_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle45_5.Top = ctrl.Top
                                        triangle45_5.Left = ctrl.Left - 30
                                        triangle45_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        triangle45_5.Top = triangle45_2.Top
                                        triangle45_5.Left = triangle45_2.Left
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The snapped piece's left side is then checked against a placed piece exactly 30
            ' pixels to its left. That piece's d key must show 2 or 4, and its number becomes
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle45_5.Left - 30 = ctrl2.Left And triangle45_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle45_5.Top = triangle45_2.Top
                                            triangle45_5.Left = triangle45_2.Left
                                            triangle45_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next

                Next
            End If

            ' The check for a piece below is the same as in the first attempt and refills
            ' chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle45_5.Top + 53 = ctrl3.Top And triangle45_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle45_5.Top = triangle45_2.Top
                                            triangle45_5.Left = triangle45_2.Left
                                            triangle45_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next

                Next
            End If


            ' The same overlap check is repeated after this attempt's snap. It again resets the
            ' position and enabled state before leaving.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle45_5.Top = ctrl4.Top And triangle45_5.Left = ctrl4.Left And ctrl4.Name <> "triangle45_5" Then

                                    triangle45_5.Enabled = True
                                    triangle45_5.Top = triangle45_2.Top
                                    triangle45_5.Left = triangle45_2.Left
                                    triangle45_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Exercises for the second attempt. Row 1 pairs chiffre2g with chiffre1d, since this
            ' piece's right side touches the anchor. Row 2 pairs chiffre3d with chiffre1g, and row
            ' 3 pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calculseul As New calculseul()
                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If


                ' The second row is shown only when a left-hand neighbour was matched, and uses
                ' the same ordering rules per operation.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                ' The third row uses the piece below, exactly as in the first attempt.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If

                ' Empty rows are blanked with "/" as in the first attempt, this time driven by
                ' trd2 and trh2.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If

                ' With neither extra row active, the total box is blanked and disabled.
                If (trd2 = 0) And (trh2 = 0) Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                ' The nombrechiffre prefixes follow the same rule as in the first attempt, for
                ' rows 1 to 3 as active.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If


        ' Third attempt, made only when neither side fit: the piece is stacked on top of a placed
        ' piece, 53 pixels higher at the same Left.
        If (trg1 = 0) And (trg2 = 0) Then
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The test adds 53 to the Top difference. For example, anchor Top
                                ' 200 and release Top 150 give 150 - 200 + 53 = 3, which is within
                                ' 10, so Top snaps to 147.
                                If triangle45_5.Top - ctrl.Top + 53 <= 10 And triangle45_5.Top - ctrl.Top + 53 >= -10 And triangle45_5.Left - ctrl.Left <= 10 And triangle45_5.Left - ctrl.Left >= -10 Then
                                    ' Every code from 1 to 4 passes on the lower piece's h key.
                                    ' Only other codes reject the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle45_5.Top = ctrl.Top - 53
                                        triangle45_5.Left = ctrl.Left
                                        triangle45_5.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle45_5.Top = triangle45_2.Top
                                        triangle45_5.Left = triangle45_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next

            Next

            ' Side checks after stacking begin here. A placed piece 30 pixels to the left must
            ' show 2 or 4 on its d key, and its number becomes chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle45_5.Left - 30 = ctrl2.Left And triangle45_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle45_5.Top = triangle45_2.Top
                                            triangle45_5.Left = triangle45_2.Left
                                            triangle45_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next

                Next
            End If

            ' A placed piece 30 pixels to the right is checked too. It must show 1 or 4 on its g
            ' key, stores chiffre3g and sets the same trd3 flag as the left-hand check.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle45_5.Left + 30 = ctrl3.Left And triangle45_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle45_5.Top = triangle45_2.Top
                                            triangle45_5.Left = triangle45_2.Left
                                            triangle45_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check for the stacked position, identical to the two above.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle45_5.Top = ctrl4.Top And triangle45_5.Left = ctrl4.Left And ctrl4.Name <> "triangle45_5" Then

                                    triangle45_5.Enabled = True
                                    triangle45_5.Top = triangle45_2.Top
                                    triangle45_5.Left = triangle45_2.Left
                                    triangle45_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Exercises for a stacked piece. Row 1 pairs the lower piece's chiffre2h with
            ' chiffre1b.
            If trg3 = 1 Then
                Dim calculseul As New calculseul()
                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2h
                    calculseul.chiffre2.Text = chiffre1b
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = ":"
                End If


                ' The second row is built from chiffre3d and chiffre1g whenever trd3 is set.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                ' The third row is gated on trh3 and uses chiffre4h and chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If

                ' Blanking of empty rows works as before, driven by trd3 and trh3.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If

                ' The total box is disabled when neither trd3 nor trh3 is set.
                If (trd3 = 0) And (trh3 = 0) Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                ' The nombrechiffre prefixes are applied only to the rows flagged in this attempt.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If


        ' Each successful snap adds one to the shared compteurtriangle count, which compteur then
        ' displays. At most one of the three flags can be set per release, so the count grows by
        ' one at most.
        If (trg1 = 1) Or (trg2 = 1) Or (trg3 = 1) Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' A drop that fit nowhere sends the piece back to triangle45_2's position. This call did
        ' not disable it, so it can be picked up again.
        If (trg1 = 0) And (trg2 = 0) And (trg3 = 0) Then
            triangle45_5.Top = triangle45_2.Top
            triangle45_5.Left = triangle45_2.Left
        End If


    End Sub

End Class
