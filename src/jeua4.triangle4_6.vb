' Handles the release of the draggable triangle piece triangle4_6. A right click swaps it for
' triangle4_1. Otherwise the handler tries three placements in order: to the right of a placed
' odd-numbered triangle on Panel1, then to its left, then below it. Each placement is accepted
' only when couleur_triangle reports a compatible colour for the touching sides, and the neighbour
' digits are read through chiffrage. Both helpers communicate only through shared fields: couleur1
' and chiffre go in, couleur and chiffreg, chiffred and chiffreb come out. A successful placement
' opens a calculseul window with up to three arithmetic pairs built from neighbour digits and the
' piece's own digits, and bumps the placed-piece counter.
Option Strict Off
Imports VB = Microsoft.VisualBasic
Imports System.io

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The outcome is carried in shared fields. trg1 to trg3 record which placement succeeded, the
    ''' trd and trh flags record matching extra neighbours, and the chiffre fields hold the digits
    ''' copied into the form. Every rejection path moves the piece to triangle4_1's position and
    ''' leaves through Exit Sub before the counter is touched.
    ''' </summary>
    Private Sub triangle4_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_6.MouseUpEvent

        ' Button 2 is the right button. The piece is swapped for triangle4_1, and the rest of the
        ' handler does not run for triangle4_6.
        If e.button = 2 Then
            triangle4_6.Visible = False
            triangle4_1.Visible = True
            ' BringToFront draws the swapped-in piece above any Panel1 control that overlaps it.
            triangle4_1.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only a left-button release clears _mouseDown. Any other button leaves that shared
            ' flag as it was.
            _mouseDown = False
        End If


        ' These nine flags are not locals, so they would keep the previous drop's values. Every
        ' later If test depends on them starting at 0 on each release.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's fixed digits. 1 is on its left side (g), 8 on its right side (d)
        ' and 6 on its upward side (h), and each is paired with the digit of whichever neighbour
        ' touches that side.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1h = 6

        ' Anchor search for the right-of-anchor placement. a runs 1 to 61 and b takes 1, 3 and 5,
        ' giving names from triangle1_1 to triangle61_5. Each name is found by scanning every
        ' control in Panel1, so only odd-suffixed triangles can act as anchors.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & (a) & "_" & (b)
                ' ctrl and its .name and .Enabled members are late-bound, which Option Strict Off
                ' allows.
                For Each ctrl In Me.Panel1.Controls

                    If ctrl.name = triangle Then

                        ' An anchor must already be placed, which this code marks by disabling it.
                        ' The piece's top must also be more than one triangle height above
                        ' socle1's top, so a drop near the base never snaps.
                        If ctrl.Enabled = False And triangle4_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight-character "triangle" prefix.
                            ' triangle12_3 gives couleur1 = "coul12_3d", the anchor's right-side
                            ' colour, which couleur_triangle turns into the code in couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            Call couleur_triangle()

                            ' The tolerance is 10 pixels each way around the snapped spot, which
                            ' is the anchor's Top and the anchor's Left + 30. For an anchor at
                            ' Left 200, Top 100, a drop with Left 220..240 and Top 90..110 snaps.
                            If triangle4_6.Top - ctrl.Top <= 10 And triangle4_6.Top - ctrl.Top >= -10 And triangle4_6.Left - (ctrl.Left + 30) <= 10 And triangle4_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 3 or 4 are accepted for a right side. Code 4 is accepted
                                ' on every side in this handler (with 1 for g, 2 for b and 3 for
                                ' d), so it matches anything.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the name in chiffre, and the digit is taken
                                    ' from chiffred. It is copied at once into chiffre2d because
                                    ' the neighbour checks below call chiffrage again and
                                    ' overwrite the shared result.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping replaces the drop position with the exact offset.
                                    ' That lets the later neighbour and overlap checks use exact
                                    ' equality instead of a tolerance.
                                    triangle4_6.Top = ctrl.Top
                                    triangle4_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same state the
                                    ' anchor searches look for on other triangles.
                                    triangle4_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch on the anchor sends the piece back to
                                    ' triangle4_1's position and skips every later stage. The
                                    ' piece has not been disabled at this point, so Enabled is not
                                    ' touched.
                                    triangle4_6.Top = triangle4_1.Top
                                    triangle4_6.Left = triangle4_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next ctrl

            Next b
        Next a

        ' The right-hand neighbour is any placed triangle exactly 30 pixels to the right at the
        ' same Top. If none exists, trd1 stays 0 and the form's second row is blanked later.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & (c) & "_" & (d)
                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' The "g" suffix selects the neighbour's left side, which faces
                                ' the piece's right digit 8.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                Call couleur_triangle()

                                If triangle4_6.Left + 30 = ctrl2.Left And triangle4_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A neighbour mismatch undoes the snap. The piece goes
                                        ' back to triangle4_1's position and is re-enabled, so it
                                        ' no longer counts as placed.
                                        triangle4_6.Top = triangle4_1.Top
                                        triangle4_6.Left = triangle4_1.Left
                                        triangle4_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next ctrl2

                Next d
            Next c
        End If


        ' The upper neighbour is a placed triangle with the same Left and a Top exactly 53
        ' smaller. That is the vertical step used by every up/down test in this handler. Its
        ' bottom (b) side meets the piece's upward digit 6.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & (f) & "_" & (g)
                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                Call couleur_triangle()

                                If triangle4_6.Top - 53 = ctrl3.Top And triangle4_6.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle4_6.Top = triangle4_1.Top
                                        triangle4_6.Left = triangle4_1.Left
                                        triangle4_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next ctrl3

                Next g
            Next f
        End If
        ' Overlap check over the even-suffixed triangles (2, 4 and 6). If another placed one sits
        ' exactly at the piece's position, the piece is sent home and re-enabled. triangle4_6
        ' belongs to this set, so it is excluded by name. The check runs whether or not a snap
        ' happened.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & (h) & "_" & (i)
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle4_6.Top = ctrl4.Top And triangle4_6.Left = ctrl4.Left And ctrl4.name <> "triangle4_6" Then
                                triangle4_6.Enabled = True
                                triangle4_6.Top = triangle4_1.Top
                                triangle4_6.Left = triangle4_1.Left
                                triangle4_6.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h


        'par_2
        '*******************************************************************
        If trg1 = 1 Then
            '++++++++++++++++++++++++++++++++++++++++++++
            Dim des2 As New calculseul
            ' Each successful placement opens a new calculseul window. Row 1 always pairs the
            ' anchor's digit with the piece's digit on the touching side, here chiffre2d with the
            ' left digit 1.
            des2.Show()
            '++++++++++++++++++++++++++++++++++++++++++++
            If operation = 1 Then

                ' The operation codes are 1 for addition, 2 for subtraction, 3 for multiplication
                ' and 4 for division, matching the sign text written below. The digits are
                ' assigned to Text through implicit conversion.
                des2.chiffre1.Text = chiffre2d
                des2.chiffre2.Text = chiffre1g
                des2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger digit first, so the difference is not negative. A
                ' neighbour digit of 4 against chiffre1g = 1 shows "4 - 1". On a tie the Else
                ' branch puts the piece's digit first.
                If chiffre2d > chiffre1g Then
                    des2.chiffre1.Text = chiffre2d
                    des2.chiffre2.Text = chiffre1g

                Else
                    des2.chiffre1.Text = chiffre1g
                    des2.chiffre2.Text = chiffre2d

                End If

                des2.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. That picks one
                ' of the two operand orders at random, and Randomize reseeds from the timer before
                ' each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    des2.chiffre1.Text = chiffre2d
                    des2.chiffre2.Text = chiffre1g
                Else
                    des2.chiffre1.Text = chiffre1g
                    des2.chiffre2.Text = chiffre2d

                End If
                des2.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction. Because chiffre1g is
                ' fixed at 1, a neighbour digit of 6 shows "6 : 1".
                If chiffre2d > chiffre1g Then
                    des2.chiffre1.Text = chiffre2d
                    des2.chiffre2.Text = chiffre1g

                Else
                    des2.chiffre1.Text = chiffre1g
                    des2.chiffre2.Text = chiffre2d
                End If
                des2.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's left digit chiffre3g with the piece's right digit 8, using the same
            ' ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    des2.chiffre3.Text = chiffre3g
                    des2.chiffre4.Text = chiffre1d

                    des2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre1d at 8, a neighbour digit below 8 puts 8 first, for example "8
                    ' - 3".
                    If chiffre3g > chiffre1d Then
                        des2.chiffre3.Text = chiffre3g
                        des2.chiffre4.Text = chiffre1d

                    Else
                        des2.chiffre3.Text = chiffre1d
                        des2.chiffre4.Text = chiffre3g

                    End If
                    des2.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        des2.chiffre3.Text = chiffre3g
                        des2.chiffre4.Text = chiffre1d

                    Else
                        des2.chiffre3.Text = chiffre1d
                        des2.chiffre4.Text = chiffre3g

                    End If

                    des2.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        des2.chiffre3.Text = chiffre3g
                        des2.chiffre4.Text = chiffre1d

                    Else
                        des2.chiffre3.Text = chiffre1d
                        des2.chiffre4.Text = chiffre3g

                    End If
                    des2.signe2.Text = ":"
                End If

            End If

            ' Row 3 is filled only when the upper neighbour matched. It pairs its bottom digit
            ' chiffre4b with the piece's upward digit 6.
            If trh1 = 1 Then
                If operation = 1 Then
                    des2.chiffre5.Text = chiffre4b
                    des2.chiffre6.Text = chiffre1h

                    des2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        des2.chiffre5.Text = chiffre4b
                        des2.chiffre6.Text = chiffre1h

                    Else
                        des2.chiffre5.Text = chiffre1h
                        des2.chiffre6.Text = chiffre4b

                    End If

                    des2.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        des2.chiffre5.Text = chiffre4b
                        des2.chiffre6.Text = chiffre1h

                    Else
                        des2.chiffre5.Text = chiffre1h
                        des2.chiffre6.Text = chiffre4b

                    End If

                    des2.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        des2.chiffre5.Text = chiffre4b
                        des2.chiffre6.Text = chiffre1h

                    Else
                        des2.chiffre5.Text = chiffre1h
                        des2.chiffre6.Text = chiffre4b

                    End If
                    des2.signe3.Text = ":"
                End If

            End If


            ' An unused row shows "/" in both operands and its result box, and that result box is
            ' disabled. Rows 2 and 3 are independent, so either can be blank while the other is
            ' filled.
            If trd1 = 0 Then

                des2.chiffre3.Text = "/"
                des2.chiffre4.Text = "/"
                des2.resultat2.Text = "/"
                des2.resultat2.Enabled = False
            End If
            If trh1 = 0 Then

                des2.chiffre5.Text = "/"
                des2.chiffre6.Text = "/"
                des2.resultat3.Text = "/"
                des2.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are unused, which leaves the
            ' single pair in row 1 with nothing to add up.
            If trd1 = 0 And trh1 = 0 Then

                des2.total.Text = "/"
                des2.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand gets a prefix. nombrechiffre 3 gives
            ' "3 x". The labels for rows 2 and 3 follow the same trd1 and trh1 flags as the rows
            ' themselves, so blank rows get no prefix.
            If chiffremultiple = 1 Then
                des2.m1.Text = nombrechiffre & " x"
                des2.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    des2.m3.Text = nombrechiffre & " x"
                    des2.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    des2.m5.Text = nombrechiffre & " x"
                    des2.m6.Text = nombrechiffre & " x"

                End If
            End If
        End If

        'PAR_3
        '*********************************************************************************************
        If trg1 = 0 Then

            ' The left-of-anchor placement runs only when the right-of-anchor snap did not happen.
            ' It uses the same odd-suffixed anchor scan, but reads the anchor's left side because
            ' the piece will sit on that side.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & (a) & "_" & (b)
                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.name = triangle Then

                            If ctrl.Enabled = False And triangle4_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                Call couleur_triangle()

                                ' Here the snapped spot is the anchor's Left - 30. For an anchor
                                ' at Left 200, Top 100, a drop with Left 160..180 and Top 90..110
                                ' snaps.
                                If triangle4_6.Top - ctrl.Top <= 10 And triangle4_6.Top - ctrl.Top >= -10 And triangle4_6.Left - (ctrl.Left - 30) <= 10 And triangle4_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 1 or 4 are accepted for the anchor's left side. The
                                    ' digit read is stored in chiffre2g and paired with the
                                    ' piece's right digit 8.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg


                                        triangle4_6.Top = ctrl.Top
                                        triangle4_6.Left = ctrl.Left - 30
                                        triangle4_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path. This handler does not
                                        ' read it.
                                        gauche = 1
                                    Else
                                        triangle4_6.Top = triangle4_1.Top
                                        triangle4_6.Left = triangle4_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next ctrl

                Next b
            Next a

            'triangle2       SUPÉRIEUR
            '-----------------------
            If trg2 = 1 Then
                ' In this placement the extra side neighbour is the triangle exactly 30 pixels to
                ' the left. Its right side (d, codes 3 or 4) faces the piece's left digit 1.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & (c) & "_" & (d)
                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    If triangle4_6.Left - 30 = ctrl2.Left And triangle4_6.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle4_6.Top = triangle4_1.Top
                                            triangle4_6.Left = triangle4_1.Left
                                            triangle4_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next ctrl2

                    Next d
                Next c
            End If
            '-----------------------------------------
            'triangle3       INFÉRIEUR
            If trg2 = 1 Then
                ' The upper-neighbour check is the same as in the first placement and writes the
                ' same chiffre4b field. Only one of the two checks can run per release, because
                ' this block requires trg1 = 0.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & (f) & "_" & (g)
                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    Call couleur_triangle()

                                    If triangle4_6.Top - 53 = ctrl3.Top And triangle4_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle4_6.Top = triangle4_1.Top
                                            triangle4_6.Left = triangle4_1.Left
                                            triangle4_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next ctrl3

                    Next g
                Next f
            End If

            ' The same exact-position overlap check against even-suffixed triangles is repeated
            ' for this placement before any form is shown.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & (h) & "_" & (i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle4_6.Top = ctrl4.Top And triangle4_6.Left = ctrl4.Left And ctrl4.name <> "triangle4_6" Then
                                    triangle4_6.Enabled = True
                                    triangle4_6.Top = triangle4_1.Top
                                    triangle4_6.Left = triangle4_1.Left
                                    triangle4_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h


            ' Row 1 pairs the anchor's left digit chiffre2g with the piece's right digit 8. Row 2
            ' pairs chiffre3d with 1, and row 3 pairs chiffre4b with 6.
            If trg2 = 1 Then
                '++++++++++++++++++++++++++++++++++++++++++++
                Dim des3 As New calculseul
                des3.Show()
                '++++++++++++++++++++++++++++++++++++++++++++
                If operation = 1 Then

                    des3.chiffre1.Text = chiffre2g
                    des3.chiffre2.Text = chiffre1d
                    des3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first for subtraction, as in the first form. With chiffre1d at 8 the
                    ' piece's digit leads unless the anchor's digit exceeds 8.
                    If chiffre2g > chiffre1d Then
                        des3.chiffre1.Text = chiffre2g
                        des3.chiffre2.Text = chiffre1d

                    Else
                        des3.chiffre1.Text = chiffre1d
                        des3.chiffre2.Text = chiffre2g

                    End If

                    des3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order, as in the first form.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        des3.chiffre1.Text = chiffre2g
                        des3.chiffre2.Text = chiffre1d

                    Else
                        des3.chiffre1.Text = chiffre1d
                        des3.chiffre2.Text = chiffre2g

                    End If
                    des3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        des3.chiffre1.Text = chiffre2g
                        des3.chiffre2.Text = chiffre1d

                    Else
                        des3.chiffre1.Text = chiffre1d
                        des3.chiffre2.Text = chiffre2g
                    End If

                    des3.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the left-hand neighbour matched. It pairs its right
                ' digit chiffre3d with the piece's left digit 1.
                If trd2 = 1 Then
                    If operation = 1 Then
                        des3.chiffre3.Text = chiffre3d
                        des3.chiffre4.Text = chiffre1g

                        des3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' A tie goes to the Else branch, which puts chiffre1g first.
                        If chiffre3d > chiffre1g Then
                            des3.chiffre3.Text = chiffre3d
                            des3.chiffre4.Text = chiffre1g

                        Else
                            des3.chiffre3.Text = chiffre1g
                            des3.chiffre4.Text = chiffre3d

                        End If

                        des3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            des3.chiffre3.Text = chiffre3d
                            des3.chiffre4.Text = chiffre1g

                        Else
                            des3.chiffre3.Text = chiffre1g
                            des3.chiffre4.Text = chiffre3d

                        End If
                        des3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            des3.chiffre3.Text = chiffre3d
                            des3.chiffre4.Text = chiffre1g

                        Else
                            des3.chiffre3.Text = chiffre1g
                            des3.chiffre4.Text = chiffre3d
                        End If

                        des3.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is filled only when the upper neighbour matched, with the same pairing as
                ' in the first form.
                If trh2 = 1 Then
                    If operation = 1 Then
                        des3.chiffre5.Text = chiffre4b
                        des3.chiffre6.Text = chiffre1h

                        des3.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            des3.chiffre5.Text = chiffre4b
                            des3.chiffre6.Text = chiffre1h

                        Else
                            des3.chiffre5.Text = chiffre1h
                            des3.chiffre6.Text = chiffre4b
                        End If

                        des3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            des3.chiffre5.Text = chiffre4b
                            des3.chiffre6.Text = chiffre1h

                        Else
                            des3.chiffre5.Text = chiffre1h
                            des3.chiffre6.Text = chiffre4b

                        End If
                        des3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            des3.chiffre5.Text = chiffre4b
                            des3.chiffre6.Text = chiffre1h

                        Else
                            des3.chiffre5.Text = chiffre1h
                            des3.chiffre6.Text = chiffre4b
                        End If
                        des3.signe3.Text = ":"
                    End If
                End If
                ' Unused rows are blanked, and the total is disabled only when both extra rows are
                ' blank.
                If trd2 = 0 Then

                    des3.chiffre3.Text = "/"
                    des3.chiffre4.Text = "/"
                    des3.resultat2.Text = "/"
                    des3.resultat2.Enabled = False
                End If
                If trh2 = 0 Then

                    des3.chiffre5.Text = "/"
                    des3.chiffre6.Text = "/"
                    des3.resultat3.Text = "/"
                    des3.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then

                    des3.total.Text = "/"
                    des3.total.Enabled = False
                End If
                ' The "nombrechiffre x" prefixes go only on the rows actually filled for this
                ' placement.
                If chiffremultiple = 1 Then
                    des3.m1.Text = nombrechiffre & " x"
                    des3.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        des3.m3.Text = nombrechiffre & " x"
                        des3.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        des3.m5.Text = nombrechiffre & " x"
                        des3.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If


        End If

        'PAR_4
        '**********************************************************************************************
        If trg1 = 0 And trg2 = 0 Then
            ' The below-anchor placement runs only when neither side placement snapped. It looks
            ' for an anchor directly above the drop and reads that anchor's bottom-side colour.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & (a) & "_" & (b)
                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.name = triangle Then

                            If ctrl.Enabled = False And triangle4_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                Call couleur_triangle()

                                ' The snapped spot is the anchor's Top + 53 at the same Left. For
                                ' an anchor at Top 100, Left 200, a drop with Top 143..163 and
                                ' Left 190..210 snaps.
                                If triangle4_6.Top - ctrl.Top - 53 <= 10 And triangle4_6.Top - ctrl.Top - 53 >= -10 And triangle4_6.Left - ctrl.Left <= 10 And triangle4_6.Left - ctrl.Left >= -10 Then
                                    ' Codes 2 or 4 are accepted for the anchor's bottom side. The
                                    ' digit goes to chiffre2b, which pairs with the piece's upward
                                    ' digit 6.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb


                                        ' The piece is placed exactly one 53-pixel step below the
                                        ' anchor, so the side checks that follow can compare Top
                                        ' values exactly.
                                        triangle4_6.Top = ctrl.Top + 53
                                        triangle4_6.Left = ctrl.Left
                                        triangle4_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle4_6.Top = triangle4_1.Top
                                        triangle4_6.Left = triangle4_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next ctrl

                Next b
            Next a
            '***************************************************
            'triangle2_______________SUPÉRIEUR
            '****************************************************
            If trg3 = 1 Then
                ' The side neighbour checked here sits 30 pixels to the left. Its right side faces
                ' the piece's left digit 1, and a match sets trd3.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & (c) & "_" & (d)
                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    ' The same offsets as the left-neighbour test of the second
                                    ' placement, because the piece has already been snapped onto
                                    ' the grid.
                                    If triangle4_6.Left - 30 = ctrl2.Left And triangle4_6.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1


                                        Else
                                            triangle4_6.Top = triangle4_1.Top
                                            triangle4_6.Left = triangle4_1.Left
                                            triangle4_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If

                        Next ctrl2

                    Next d
                Next c
            End If
            'triangle3______ INFÉRIEUR gauche triangle
            '****************************************************************
            If trg3 = 1 Then
                ' The triangle 30 pixels to the right is checked on its left side. A match sets
                ' trh3 and stores chiffre4g. Row 3 of this form therefore pairs with the piece's
                ' right digit 8 rather than the upward digit, which the anchor already uses.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & (f) & "_" & (g)
                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    Call couleur_triangle()

                                    If triangle4_6.Left + 30 = ctrl3.Left And triangle4_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle4_6.Top = triangle4_1.Top
                                            triangle4_6.Left = triangle4_1.Left
                                            triangle4_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If

                        Next ctrl3

                    Next g
                Next f
            End If

            ' The exact-position overlap check runs once more for the below-anchor placement.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & (h) & "_" & (i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle4_6.Top = ctrl4.Top And triangle4_6.Left = ctrl4.Left And ctrl4.name <> "triangle4_6" Then
                                    triangle4_6.Enabled = True
                                    triangle4_6.Top = triangle4_1.Top
                                    triangle4_6.Left = triangle4_1.Left
                                    triangle4_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Row 1 pairs the anchor's bottom digit chiffre2b with the piece's upward digit 6.
            If trg3 = 1 Then
                '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                Dim des4 As New calculseul
                des4.Show()
                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++=
                If operation = 1 Then

                    des4.chiffre1.Text = chiffre2b
                    des4.chiffre2.Text = chiffre1h

                    des4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first for subtraction. A tie puts chiffre1h, the piece's digit 6,
                    ' first.
                    If chiffre2b > chiffre1h Then
                        des4.chiffre1.Text = chiffre2b
                        des4.chiffre2.Text = chiffre1h

                    Else
                        des4.chiffre1.Text = chiffre1h
                        des4.chiffre2.Text = chiffre2b

                    End If

                    des4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order, as in the other forms.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        des4.chiffre1.Text = chiffre2b
                        des4.chiffre2.Text = chiffre1h


                    Else
                        des4.chiffre1.Text = chiffre1h
                        des4.chiffre2.Text = chiffre2b

                    End If
                    des4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        des4.chiffre1.Text = chiffre2b
                        des4.chiffre2.Text = chiffre1h

                    Else
                        des4.chiffre1.Text = chiffre1h
                        des4.chiffre2.Text = chiffre2b
                    End If

                    des4.signe1.Text = ":"
                End If

                ' Row 2 is filled when the left neighbour matched. It pairs chiffre3d with the
                ' piece's left digit 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        des4.chiffre3.Text = chiffre3d
                        des4.chiffre4.Text = chiffre1g

                        des4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            des4.chiffre3.Text = chiffre3d
                            des4.chiffre4.Text = chiffre1g

                        Else
                            des4.chiffre3.Text = chiffre1g
                            des4.chiffre4.Text = chiffre3d

                        End If

                        des4.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            des4.chiffre3.Text = chiffre3d
                            des4.chiffre4.Text = chiffre1g

                        Else
                            des4.chiffre3.Text = chiffre1g
                            des4.chiffre4.Text = chiffre3d

                        End If
                        des4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            des4.chiffre3.Text = chiffre3d
                            des4.chiffre4.Text = chiffre1g

                        Else
                            des4.chiffre3.Text = chiffre1g
                            des4.chiffre4.Text = chiffre3d
                        End If

                        des4.signe2.Text = ":"
                    End If


                End If

                ' Row 3 is filled when the right neighbour matched. It pairs chiffre4g with the
                ' piece's right digit 8, unlike the other two forms, where row 3 uses the upward
                ' digit 6.
                If trh3 = 1 Then
                    If operation = 1 Then
                        des4.chiffre5.Text = chiffre4g
                        des4.chiffre6.Text = chiffre1d

                        des4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' With chiffre1d at 8, the neighbour digit leads only when it is greater
                        ' than 8.
                        If chiffre4g > chiffre1d Then
                            des4.chiffre5.Text = chiffre4g
                            des4.chiffre6.Text = chiffre1d

                        Else
                            des4.chiffre5.Text = chiffre1d
                            des4.chiffre6.Text = chiffre4g

                        End If

                        des4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            des4.chiffre5.Text = chiffre4g
                            des4.chiffre6.Text = chiffre1d

                        Else
                            des4.chiffre5.Text = chiffre1d
                            des4.chiffre6.Text = chiffre4g

                        End If
                        des4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            des4.chiffre5.Text = chiffre4g
                            des4.chiffre6.Text = chiffre1d

                        Else
                            des4.chiffre5.Text = chiffre1d
                            des4.chiffre6.Text = chiffre4g

                        End If
                        des4.signe3.Text = ":"
                    End If
                End If
                ' Blanking follows trd3 and trh3. For example, a piece with only a left neighbour
                ' shows rows 1 and 2 and keeps the total box enabled.
                If trd3 = 0 Then

                    des4.chiffre3.Text = "/"
                    des4.chiffre4.Text = "/"
                    des4.resultat2.Text = "/"
                    des4.resultat2.Enabled = False
                End If
                If trh3 = 0 Then

                    des4.chiffre5.Text = "/"
                    des4.chiffre6.Text = "/"
                    des4.resultat3.Text = "/"
                    des4.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then

                    des4.total.Text = "/"
                    des4.total.Enabled = False
                End If
                ' The prefixes follow the same trd3 and trh3 flags as the rows.
                If chiffremultiple = 1 Then
                    des4.m1.Text = nombrechiffre & " x"
                    des4.m2.Text = nombrechiffre & " x"


                    If trd3 = 1 Then
                        des4.m3.Text = nombrechiffre & " x"
                        des4.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        des4.m5.Text = nombrechiffre & " x"
                        des4.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        '------------------------------------
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No placement snapped, so the piece goes back to triangle4_1's position. Nothing in
            ' this call disabled it, so Enabled is left alone.
            triangle4_6.Top = triangle4_1.Top
            triangle4_6.Left = triangle4_1.Left
        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter grows only for drops that reach this point with a placement flag set.
            ' Drops rejected by an Exit Sub path are never counted. The number reaches
            ' compteur.Text through implicit conversion.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
