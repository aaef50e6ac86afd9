' Handles the mouse release of the draggable piece triangle42_1: a right-button release swaps it
' for triangle42_2, and any other release either snaps it next to a piece already locked on Panel1
' or sends it back to triangle42_2's position. Up to three placements are tried in turn: to the
' right of a locked piece, to its left, then 53 pixels above it. The first one that succeeds also
' looks for neighbours at exact 30- and 53-pixel offsets. Side colours and numbers pass through
' the shared fields couleur1/couleur and chiffre/chiffred/chiffreg/chiffreh around calls to
' couleur_triangle and chiffrage. A successful placement opens a new calculseul window filled with
' one to three operand pairs for the current operation, then adds one to the count of filled
' triangles.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle42_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_1.MouseUpEvent

        ' The button values follow the classic VB mouse constants: 1 is the left button, 2 the
        ' right. A right-button release hides this piece and brings triangle42_2 forward, and the
        ' placement checks below do not run.
        If e.button = 2 Then
            triangle42_1.Visible = False
            triangle42_2.Visible = True
            ' BringToFront raises triangle42_2 above the other Panel1 controls, so the swapped-in
            ' piece is drawn on top where the two overlap.
            triangle42_2.BringToFront()
            Exit Sub

        End If


        ' Any release other than the right button reaches the placement logic below; only a
        ' left-button release also clears _mouseDown.
        If e.button = 1 Then


            Me._mouseDown = False

        End If

        ' These nine flags are not declared in this handler, so they keep their values between
        ' releases; zeroing them here keeps an earlier drop from leaking into this one. Suffix 1,
        ' 2 or 3 follows the right, left and above placement paths. The g flag records the main
        ' snap, d a side neighbour and h a lower neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers on this piece's three sides. Each one becomes the piece's half of a pair,
        ' set against the facing side of the touching piece: chiffre1g faces a piece on the left,
        ' chiffre1d a piece on the right, and chiffre1b a piece below.
        chiffre1g = 3
        chiffre1d = 7
        chiffre1b = 7


        ' First placement attempt. It scans the names triangle1_2 to triangle61_6 with even
        ' suffixes only (2, 4, 6), looking for a locked anchor whose right side this piece can sit
        ' against. Each name is compared with every control in Panel1, so one scan costs 61 × 3 ×
        ' the panel's control count.
        For a = 1 To 61

            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Me.Panel1.Controls

                    If (ctrl.Name = triangle) Then

                        ' A disabled control counts as a piece already placed, because this
                        ' handler disables triangle42_1 itself once it snaps. Only anchors whose
                        ' Top lies above socle1.Top minus the height of triangle1_1 are
                        ' considered; pieces at or below that line are ignored by this first
                        ' search.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so triangle12_4 gives couleur1 = "coul12_4d". couleur1 is
                            ' set before couleur_triangle is called, and couleur is tested after
                            ' it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()


                            ' Snap window: the piece must be within 10 pixels of the anchor's Top,
                            ' and within 10 pixels of the spot 30 pixels to the anchor's right.
                            ' Example: an anchor at Left 200, Top 100 and a piece dropped at Left
                            ' 236, Top 95 give 236 - 230 = 6 and 95 - 100 = -5, both inside, so
                            ' the drop is accepted.
                            If triangle42_1.Top - ctrl.Top <= 10 And triangle42_1.Top - ctrl.Top >= -10 And triangle42_1.Left - (ctrl.Left + 30) <= 10 And triangle42_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' The anchor's d side accepts couleur 1 to 4. Any other value
                                ' sends the piece back to triangle42_2's position and ends the
                                ' handler.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    ' chiffre names the same side as couleur1. chiffred is read
                                    ' after chiffrage and kept as chiffre2d, the anchor's operand
                                    ' for the first pair.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The piece snaps to the exact grid spot. The neighbour scans
                                    ' and the overlap check below depend on this, because they
                                    ' compare positions with no tolerance.
                                    triangle42_1.Top = ctrl.Top
                                    triangle42_1.Left = ctrl.Left + 30

                                    ' Disabling the piece marks it as placed, the same test the
                                    ' scans use to recognise locked pieces.
                                    triangle42_1.Enabled = False

                                    ' The scan does not stop after a snap. A later anchor that
                                    ' also falls inside the window would move the piece again and
                                    ' overwrite chiffre2d.
                                    trg1 = 1
                                Else
                                    ' Rejecting the drop exits at once, so the neighbour scans,
                                    ' the calculation window and the counter are all skipped.
                                    ' triangle42_2's position serves as the piece's home.
                                    triangle42_1.Top = triangle42_2.Top
                                    triangle42_1.Left = triangle42_2.Left
                                    Exit Sub

                                End If
                            End If

                        End If


                    End If

                Next


            Next

        Next


        ' Right-neighbour scan, run only after a first-attempt snap. A locked piece exactly 30
        ' pixels further right on the same Top is read on its g side.
        If trg1 = 1 Then


            For c = 1 To 61

                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                ' Unlike the ±10 window above, this needs exact equality. Example:
                                ' a piece snapped to Left 230 only matches a neighbour at Left 260
                                ' with the same Top.
                                If triangle42_1.Left + 30 = ctrl2.Left And triangle42_1.Top = ctrl2.Top Then

                                    ' The g side accepts only couleur 2 or 4. With couleur 3, for
                                    ' example, the whole placement is undone: the piece is sent
                                    ' home, enabled again, and the handler exits.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg


                                        ' trd1 tells the window code below to fill the second pair
                                        ' of operands; without it that row shows "/".
                                        trd1 = 1
                                    Else
                                        triangle42_1.Top = triangle42_2.Top
                                        triangle42_1.Left = triangle42_2.Left
                                        triangle42_1.Enabled = True

                                        Exit Sub
                                    End If


                                End If


                            End If


                        End If

                    Next


                Next

            Next

        End If


        ' Lower-neighbour scan. A locked piece exactly 53 pixels lower at the same Left is read on
        ' its h side, which accepts only couleur 1 or 4.
        If trg1 = 1 Then


            For f = 1 To 61

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()


                                If triangle42_1.Top + 53 = ctrl3.Top And triangle42_1.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' Kept in chiffre4h, the operand set against chiffre1b in
                                        ' the third row of the window.
                                        chiffre4h = chiffreh



                                        trh1 = 1
                                    Else
                                        triangle42_1.Top = triangle42_2.Top
                                        triangle42_1.Left = triangle42_2.Left
                                        triangle42_1.Enabled = True

                                        Exit Sub

                                    End If

                                End If


                            End If


                        End If

                    Next


                Next

            Next

        End If


        ' Overlap check over the odd suffixes (1, 3, 5). If a locked piece other than this one
        ' sits at exactly the same Top and Left, the drop is undone and the piece goes home. This
        ' runs whether or not a snap happened.
        For h = 1 To 61

            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' Exiting here also skips the counter update, so a placement that
                            ' lands on another piece is not counted.
                            If triangle42_1.Top = ctrl4.Top And triangle42_1.Left = ctrl4.Left And ctrl4.Name <> "triangle42_1" Then
                                Me.triangle42_1.Enabled = True
                                triangle42_1.Top = triangle42_2.Top
                                triangle42_1.Left = triangle42_2.Left
                                triangle42_1.Enabled = True
                                Exit Sub

                            End If


                        End If

                    End If

                Next

            Next

        Next

        ' Only a successful right-side placement builds a window. A fresh calculseul is created
        ' and shown each time and is referenced only by this local, so repeated drops open
        ' separate windows.
        If trg1 = 1 Then

            Dim calculseul1 As New calculseul

            calculseul1.Show()


            ' Timer2 is started and valide is set to "1" before the operand boxes are filled.
            Timer2.Enabled = True
            valide.Text = "1"


            ' operation selects the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. Any other
            ' value leaves the first row's operands and sign as they were.
            If operation = 1 Then

                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then


                ' For subtraction the larger operand goes first. With chiffre2d at 9 and chiffre1g
                ' at 3 the row reads 9 - 3; with 2 and 3 it reads 3 - 2. On a tie the Else branch
                ' puts chiffre1g first.
                If chiffre2d > chiffre1g Then

                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g


                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If
                calculseul1.signe1.Text = "-"

            ElseIf operation = 3 Then

                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. This picks at random which operand of the product is shown first.
                ' Randomize reseeds the generator on each call.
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

                ' Division orders its operands the same way as subtraction, larger first, so the
                ' left box never holds the smaller number unless the two are equal.
                If chiffre2d > chiffre1g Then

                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g


                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d


                End If
                calculseul1.signe1.Text = ":"


            End If

            ' The second row pairs the right neighbour's chiffre3g with this piece's chiffre1d,
            ' using the same per-operation ordering rules as the first row.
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

            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b, again larger
            ' first for - and :, and in random order for x.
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

            ' A side with no neighbour shows "/" in both operand boxes and in its result box, and
            ' the result box is disabled so it cannot be filled in.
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


            ' The total box is disabled only when both extra rows are missing, so a single pair is
            ' answered without a total.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' both of its m labels. The m labels of rows shown as "/" are not touched.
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

        ' Second placement attempt, tried only when the first found no anchor. The piece sits 30
        ' pixels to the left of a locked piece and is matched against that piece's g side.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Me.Panel1.Controls

                        If (ctrl.Name = triangle) Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' This window mirrors the first attempt: within 10 pixels of the
                                ' anchor's Top and of ctrl.Left - 30. Example: an anchor at Left
                                ' 200 and a piece at Left 165 give 165 - 170 = -5, which is
                                ' accepted.
                                If triangle42_1.Top - ctrl.Top <= 10 And triangle42_1.Top - ctrl.Top >= -10 And triangle42_1.Left - (ctrl.Left - 30) <= 10 And triangle42_1.Left - (ctrl.Left - 30) >= -10 Then

                                    ' As on every g side in this handler, only couleur 2 or 4 is
                                    ' accepted; anything else sends the piece home and exits.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle42_1.Top = ctrl.Top
                                        triangle42_1.Left = ctrl.Left - 30

                                        triangle42_1.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only on this left-side path.
                                        gauche = 1

                                    Else
                                        triangle42_1.Top = triangle42_2.Top
                                        triangle42_1.Left = triangle42_2.Left

                                        Exit Sub

                                    End If
                                End If

                            End If


                        End If

                    Next


                Next

            Next

            ' Left-neighbour scan. A locked piece exactly 30 pixels to the left on the same Top is
            ' read on its d side, which accepts couleur 1 to 4, and supplies chiffre3d.
            If trg2 = 1 Then


                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle42_1.Left - 30 = ctrl2.Left And triangle42_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred


                                            trd2 = 1
                                        Else
                                            triangle42_1.Top = triangle42_2.Top
                                            triangle42_1.Left = triangle42_2.Left
                                            triangle42_1.Enabled = True

                                            Exit Sub

                                        End If


                                    End If


                                End If


                            End If

                        Next


                    Next

                Next

            End If

            ' Lower-neighbour scan, the same as after the first attempt: 53 pixels down at the
            ' same Left, h side, couleur 1 or 4, storing chiffre4h.
            If trg2 = 1 Then


                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle42_1.Top + 53 = ctrl3.Top And triangle42_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle42_1.Top = triangle42_2.Top
                                            triangle42_1.Left = triangle42_2.Left
                                            triangle42_1.Enabled = True

                                            Exit Sub

                                        End If

                                    End If


                                End If


                            End If

                        Next


                    Next

                Next

            End If


            ' Same overlap check as after the first attempt. The snap is undone if another locked
            ' piece with an odd suffix sits at exactly the same spot.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle42_1.Top = ctrl4.Top And triangle42_1.Left = ctrl4.Left And ctrl4.Name <> "triangle42_1" Then
                                    Me.triangle42_1.Enabled = True
                                    triangle42_1.Top = triangle42_2.Top
                                    triangle42_1.Left = triangle42_2.Left
                                    triangle42_1.Enabled = True
                                    Exit Sub

                                End If


                            End If

                        End If

                    Next

                Next

            Next

            ' Window for a left-side placement. Row one pairs the anchor's chiffre2g with
            ' chiffre1d, row two the left neighbour's chiffre3d with chiffre1g, and row three
            ' chiffre4h with chiffre1b.
            If trg2 = 1 Then

                Dim calculseul2 As New calculseul

                calculseul2.Show()


                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then

                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"

                ElseIf operation = 2 Then


                    ' Larger operand first, as in the first window. Example: with chiffre2g at 4
                    ' and chiffre1d at 7 the row reads 7 - 4.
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
                    ' The same coin flip, giving 1 or 2, chooses the order of the product's
                    ' operands.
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

                ' The second row is filled only if the left-neighbour scan set trd2; otherwise the
                ' "/" block below takes over.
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

                ' The third row uses chiffre4h from this path's lower-neighbour scan, set against
                ' chiffre1b.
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

                ' Rows without a neighbour show "/" and have their result boxes disabled, exactly
                ' as in the first window.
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


                ' The total is disabled only when neither extra row exists.
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If


                ' Multiplier labels are written only for the rows that were filled.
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

            ' Third placement attempt, tried only when neither side placement worked. The piece
            ' goes directly above a locked piece, 53 pixels higher at the same Left, and is
            ' matched against the anchor's h side.
            If trg1 = 0 And trg2 = 0 Then
                For a = 1 To 61

                    For b = 2 To 6 Step 2
                        triangle = "triangle" & a & "_" & b

                        For Each ctrl In Me.Panel1.Controls

                            If (ctrl.Name = triangle) Then

                                If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                    couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                    couleur_triangle()

                                    ' Adding 53 to the Top difference accepts a piece within 10
                                    ' pixels of ctrl.Top - 53. Example: an anchor at Top 300 and a
                                    ' piece at Top 250 give 250 - 300 + 53 = 3, which is accepted,
                                    ' and the piece is then moved to Top 247.
                                    If triangle42_1.Top - ctrl.Top + 53 <= 10 And triangle42_1.Top - ctrl.Top + 53 >= -10 And triangle42_1.Left - ctrl.Left <= 10 And triangle42_1.Left - ctrl.Left >= -10 Then

                                        ' The h side accepts only couleur 1 or 4; anything else
                                        ' sends the piece home and exits.
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                            chiffrage()
                                            chiffre2h = chiffreh

                                            triangle42_1.Top = ctrl.Top - 53
                                            triangle42_1.Left = ctrl.Left


                                            triangle42_1.Enabled = False

                                            trg3 = 1

                                        Else
                                            triangle42_1.Top = triangle42_2.Top
                                            triangle42_1.Left = triangle42_2.Left

                                            Exit Sub

                                        End If
                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

                ' Left-neighbour scan for the third placement, with the same rule as in the
                ' second: exactly 30 pixels left on the same Top, d side, couleur 1 to 4. A match
                ' stores chiffre3d and sets trd3.
                If trg3 = 1 Then

                    For c = 1 To 61

                        For d = 2 To 6 Step 2
                            triangle2 = "triangle" & c & "_" & d
                            For Each ctrl2 In Me.Panel1.Controls

                                If ctrl2.Name = triangle2 Then

                                    If ctrl2.Enabled = False Then

                                        couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                        couleur_triangle()

                                        If triangle42_1.Left - 30 = ctrl2.Left And triangle42_1.Top = ctrl2.Top Then

                                            If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                                chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                                chiffrage()

                                                chiffre3d = chiffred
                                                trd3 = 1

                                            Else
                                                triangle42_1.Top = triangle42_2.Top
                                                triangle42_1.Left = triangle42_2.Left
                                                triangle42_1.Enabled = True
                                                Exit Sub

                                            End If
                                        End If

                                    End If

                                End If

                            Next

                        Next

                    Next

                End If

                ' Right-neighbour scan for the third placement. A locked piece exactly 30 pixels
                ' to the right on the same Top is checked on its g side with couleur 2 or 4; a
                ' match stores chiffre3g.
                If trg3 = 1 Then


                    For f = 1 To 61

                        For g = 2 To 6 Step 2
                            triangle3 = "triangle" & f & "_" & g

                            For Each ctrl3 In Me.Panel1.Controls

                                If ctrl3.Name = triangle3 Then

                                    If ctrl3.Enabled = False Then

                                        couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                        couleur_triangle()

                                        If triangle42_1.Left + 30 = ctrl3.Left And triangle42_1.Top = ctrl3.Top Then

                                            If couleur = 2 Or couleur = 4 Then

                                                chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                                chiffrage()

                                                chiffre3g = chiffreg
                                                trd3 = 1
                                            Else
                                                triangle42_1.Top = triangle42_2.Top
                                                triangle42_1.Left = triangle42_2.Left
                                                triangle42_1.Enabled = True
                                                Exit Sub
                                            End If


                                        End If


                                    End If


                                End If

                            Next


                        Next

                    Next

                End If


                ' Same overlap check as on the other two paths. The snap is undone if another
                ' locked odd-suffixed piece occupies exactly this position.
                For h = 1 To 61

                    For i = 1 To 5 Step 2
                        triangle4 = "triangle" & h & "_" & i


                        For Each ctrl4 In Me.Panel1.Controls

                            If ctrl4.Name = triangle4 Then

                                If ctrl4.Enabled = False Then

                                    If triangle42_1.Top = ctrl4.Top And triangle42_1.Left = ctrl4.Left And ctrl4.Name <> "triangle42_1" Then
                                        Me.triangle42_1.Enabled = True
                                        triangle42_1.Top = triangle42_2.Top
                                        triangle42_1.Left = triangle42_2.Left
                                        triangle42_1.Enabled = True
                                        Exit Sub

                                    End If


                                End If

                            End If

                        Next

                    Next

                Next

                ' Window for a placement above an anchor. Row one pairs the anchor's chiffre2h
                ' with chiffre1b, row two pairs chiffre3d with chiffre1g, and row three is filled
                ' only when trh3 is 1.
                If trg3 = 1 Then

                    Dim calculseul3 As New calculseul

                    calculseul3.Show()


                    Timer2.Enabled = True
                    valide.Text = "1"

                    If operation = 1 Then

                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                        calculseul3.signe1.Text = "+"

                    ElseIf operation = 2 Then


                        ' Larger first again. Example: with chiffre2h at 2 and chiffre1b at 7 the
                        ' row reads 7 - 2.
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

                        If chiffre2h > chiffre1b Then

                            calculseul3.chiffre1.Text = chiffre2h
                            calculseul3.chiffre2.Text = chiffre1b


                        Else
                            calculseul3.chiffre1.Text = chiffre1b
                            calculseul3.chiffre2.Text = chiffre2h


                        End If
                        calculseul3.signe1.Text = ":"


                    End If

                    ' The second row is filled only when trd3 is 1, using chiffre3d set against
                    ' chiffre1g.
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

                    ' The third row reuses chiffre4h and chiffre1b with the same ordering rules.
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

                    ' Rows without a neighbour show "/" and have their result boxes disabled, as
                    ' in the other two windows.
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


                    ' Multiplier labels are written only for the filled rows, prefixed with
                    ' nombrechiffre.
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


        ' This line is reached only when no Exit Sub fired, so rejected drops and drops that land
        ' on another piece are not counted. The three attempts exclude one another, so a release
        ' adds exactly one.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1 'on compte le nombre de triangles remplis.
            compteur.Text = compteurtriangle
        End If

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then 'on remet le triangle de la draggue en place si on ne peut aps l'emmener avec
            triangle42_1.Top = triangle42_2.Top
            triangle42_1.Left = triangle42_2.Left
        End If


    End Sub



End Class
