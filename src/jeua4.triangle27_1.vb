' Handles the release of a draggable triangle piece on a board. It tries to snap triangle27_1 to
' the right of, to the left of, or above a triangle already placed in Panel1, and checks that the
' touching edges carry compatible couleur codes. The three modes are tried in that order. After a
' snap it looks for further exact neighbours, rejects a slot that is already taken, and opens a
' calculseul form with one arithmetic row per touching pair, built from the form-wide operation,
' chiffremultiple and nombrechiffre values. Every rejection moves the piece back to triangle27_2's
' position and leaves at once. Names are passed to couleur_triangle and chiffrage through the
' couleur1 and chiffre fields, and couleur, chiffred, chiffreg and chiffreh are read back after
' each call.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle27_1. The trg, trd and trh flags record which mode
    ''' snapped and which neighbours matched. Each Exit Sub below leaves them as they stand at that
    ''' moment, and skips everything after it, including the calculation form and the counter.
    ''' </summary>
    Private Sub triangle27_1_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_1.MouseUpEvent
        ' Button 2 is the right button: it hides triangle27_1, shows triangle27_2 and brings that
        ' one to the front. The placement checks below do not run.
        If e.button = 2 Then
            triangle27_1.Visible = False
            triangle27_2.Visible = True
            triangle27_2.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' _mouseDown is cleared only for button 1. For a button code other than 1 or 2, the
            ' placement checks still run but _mouseDown is not cleared.
            _mouseDown = 0
        End If

        ' All nine flags are reset on each release. Set 1 belongs to the right-of-anchor mode, set
        ' 2 to the left-of mode and set 3 to the above mode. Within a set, the g flag marks the
        ' anchor snap and the d and h flags mark neighbours found after it.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are fixed numbers on triangle27_1's own edges. chiffre1g is paired with whatever
        ' touches its g side, chiffre1d with its d side, and chiffre1b with a triangle touching it
        ' vertically.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1b = 7

        ' Mode 1 scans the names triangle1_2 through triangle61_6, even suffixes only, which is
        ' 183 names. Each name costs a full pass over Panel1.Controls, and a name with no control
        ' simply finds nothing.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as placed, because a successful snap below
                        ' disables the piece. The anchor must also sit higher than socle1.Top
                        ' minus one triangle height. The neighbour searches later drop this height
                        ' rule.
                        If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - triangle1_1.Height Then ' si le triangle est pas utilisé et situé au dessus du socle



                            ' Mid from character 9 skips the 8-letter prefix "triangle", so
                            ' "triangle12_4" gives couleur1 = "coul12_4d", the d-side key of that
                            ' anchor.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is tested right after this call, so couleur1 must be set
                            ' before it.
                            couleur_triangle()

                            ' Snap window: the piece's corner must lie within 10 px, in both axes,
                            ' of the spot 30 px right of the anchor. Example: an anchor at Left
                            ' 100, Top 200 and a piece at Left 137, Top 195 give differences of 7
                            ' and -5, so the piece snaps to Left 130, Top 200.
                            If triangle27_1.Top - ctrl.Top <= 10 And triangle27_1.Top - ctrl.Top >= -10 And triangle27_1.Left - (ctrl.Left + 30) <= 10 And triangle27_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d side is accepted with code 2 or 4. Code 4 also
                                ' passes the g and h tests further down, while 2 passes only the
                                ' d-side tests.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage is fed through the chiffre field and chiffred is
                                    ' read back, so the key must be set first. The value becomes
                                    ' the partner of chiffre1g in row 1 of the calculation.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle27_1.Top = ctrl.Top
                                    triangle27_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed for the Enabled = 0
                                    ' tests. It also makes the piece match its own name in the
                                    ' occupancy check further down.
                                    triangle27_1.Enabled = False
                                    ' The scan keeps going after a snap. A later anchor whose
                                    ' window also covers the new position is therefore tested as
                                    ' well.
                                    trg1 = 1


                                Else
                                    ' A wrong code on an anchor in range sends the piece back to
                                    ' triangle27_2's position and ends the handler. Modes 2 and 3
                                    ' are then never tried, even if another anchor would fit.
                                    triangle27_1.Top = triangle27_2.Top
                                    triangle27_1.Left = triangle27_2.Left


                                    Exit Sub
                                End If
                            End If
                        End If


                    End If
                Next
            Next
        Next

        ' The right-hand neighbour is searched only when mode 1 snapped. It is any disabled
        ' even-suffixed triangle exactly 30 px right of the piece at the same Top, with no socle1
        ' rule. Its g side must carry 3 or 4, and its number pairs with chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = 0 Then ' si le triangle est pas utilisé



                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' Exact equality is used here rather than a 10 px window. Snapped
                                ' pieces are moved to computed coordinates, so neighbours line up
                                ' exactly.
                                If triangle27_1.Left + 30 = ctrl2.Left And triangle27_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle27_1.Top = triangle27_2.Top
                                        triangle27_1.Left = triangle27_2.Left
                                        ' The snap disabled the piece, so it is re-enabled when
                                        ' sent back. Otherwise it would still count as placed in
                                        ' later searches.
                                        triangle27_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If
                    Next
                Next
            Next
        End If
        ' The neighbour below is a disabled even-suffixed triangle whose Top is exactly 53 px
        ' below the piece at the same Left. Its h side must carry 1 or 4, and its number pairs
        ' with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then ' si le triangle est pas utilisé



                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                If triangle27_1.Top + 53 = ctrl3.Top And triangle27_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle27_1.Top = triangle27_2.Top
                                        triangle27_1.Left = triangle27_2.Left
                                        triangle27_1.Enabled = True


                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If
                    Next
                Next
            Next
        End If

        ' The occupancy check scans the odd-suffixed names triangle1_1 through triangle61_5. A
        ' disabled one at exactly the piece's Top and Left means the slot is taken, so the piece
        ' is sent back. It runs even when mode 1 did not snap, and a hit then also stops modes 2
        ' and 3.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then ' si le triangle est pas utilisé
                            ' After snapping, triangle27_1 is itself disabled and sits at this
                            ' spot, so its own name must be excluded or it would always reject
                            ' itself.
                            If triangle27_1.Top = ctrl4.Top And triangle27_1.Left = ctrl4.Left And ctrl4.Name <> "triangle27_1" Then
                                triangle27_1.Enabled = True
                                triangle27_1.Top = triangle27_2.Top
                                triangle27_1.Left = triangle27_2.Left
                                triangle27_1.Enabled = True


                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' A new calculseul form is created and shown for each successful placement. Each row holds
        ' two numbers and a sign, and the sign comes from operation: 1 is +, 2 is -, 3 is x and 4
        ' is :.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()

            ' Addition shows the anchor's number first, then the piece's.
            If operation = 1 Then


                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the value that compares greater first. Equal values take the
                ' Else branch, which gives the same difference. Example: chiffre2d 3 against
                ' chiffre1g 5 shows 5 then 3.
                If chiffre2d > chiffre1g Then


                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else


                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication picks a random order. Rnd lies in [0, 1), so Int(2 * Rnd + 1) is
                ' either 1 or 2. Example: Rnd 0.7 gives Int(2.4) = 2, which puts the piece's
                ' number first. Randomize reseeds before each draw.
                Randomize()
                Const Min = 1
                Const Max = 2
                mul = Int((Max - Min + 1) * Rnd + Min)
                If mul = 1 Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else


                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first ordering as subtraction.
                If chiffre2d > chiffre1g Then


                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else


                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 appears only when the right-hand neighbour matched. It pairs the neighbour's
            ' chiffre3g with the piece's chiffre1d under the same four rules.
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
                    ' Each row draws its own random order, so rows of one form can be ordered
                    ' differently.
                    Randomize()
                    Const Min = 1
                    Const Max = 2
                    mul = Int((Max - Min + 1) * Rnd + Min)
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
            ' Row 3 appears only when a neighbour below matched. It pairs chiffre4h with chiffre1b
            ' under the same rules.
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
                    Const Min = 1
                    Const Max = 2
                    mul = Int((Max - Min + 1) * Rnd + Min)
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
            ' A row without a neighbour is filled with "/" and its result box is disabled, so
            ' nothing can be entered for it.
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
            ' The total box is disabled only when row 1 is the sole row shown.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each shown number gets a label of nombrechiffre followed
            ' by " x". Example: nombrechiffre 3 gives "3 x". Labels for missing rows are left as
            ' they are.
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

        ' Mode 2 is tried only when mode 1 did not snap. The piece goes 30 px left of the anchor,
        ' so the anchor's g side touches it and must carry 3 or 4.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - triangle1_1.Height Then ' si le triangle est pas utilisé et situé au dessus du socle



                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' Example: an anchor at Left 200, Top 100 and a piece at Left 165,
                                ' Top 104 give 165 - 170 = -5 and 4, so the piece snaps to Left
                                ' 170, Top 100.
                                If triangle27_1.Top - ctrl.Top <= 10 And triangle27_1.Top - ctrl.Top >= -10 And triangle27_1.Left - (ctrl.Left - 30) <= 10 And triangle27_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle27_1.Top = ctrl.Top
                                        triangle27_1.Left = ctrl.Left - 30
                                        triangle27_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here. The reset block at the top of
                                        ' this handler does not clear it.
                                        gauche = 1

                                    Else
                                        ' As in mode 1, a code mismatch ends the handler, so mode
                                        ' 3 is never tried after it.
                                        triangle27_1.Top = triangle27_2.Top
                                        triangle27_1.Left = triangle27_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If
                    Next
                Next
            Next

            ' The left-hand neighbour must sit exactly 30 px left of the piece's new Left, which
            ' is 60 px left of the anchor, at the same Top. Its d side must carry 2 or 4, and its
            ' number pairs with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then ' si le triangle est pas utilisé



                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle27_1.Left - 30 = ctrl2.Left And triangle27_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle27_1.Top = triangle27_2.Top
                                            triangle27_1.Left = triangle27_2.Left
                                            triangle27_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If


                            End If
                        Next
                    Next
                Next
            End If


            ' The neighbour below works as in mode 1: Top + 53, same Left, h side 1 or 4. The
            ' value is stored in chiffre4h and flagged by trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then ' si le triangle est pas utilisé



                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If triangle27_1.Top + 53 = ctrl3.Top And triangle27_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle27_1.Top = triangle27_2.Top
                                            triangle27_1.Left = triangle27_2.Left
                                            triangle27_1.Enabled = True


                                            Exit Sub
                                        End If
                                    End If
                                End If


                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same occupancy check as in mode 1, now run against the mode 2 position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then ' si le triangle est pas utilisé
                                If triangle27_1.Top = ctrl4.Top And triangle27_1.Left = ctrl4.Left And ctrl4.Name <> "triangle27_1" Then
                                    triangle27_1.Enabled = True
                                    triangle27_1.Top = triangle27_2.Top
                                    triangle27_1.Left = triangle27_2.Left
                                    triangle27_1.Enabled = True


                                    Exit Sub
                                End If
                            End If


                        End If
                    Next
                Next
            Next

            ' The mode 2 form follows the same sign and ordering rules as mode 1. Row 1 pairs the
            ' anchor's chiffre2g with the piece's chiffre1d.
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
                    Const Min = 1
                    Const Max = 2
                    mul = Int((Max - Min + 1) * Rnd + Min)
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
                ' Row 2 of mode 2 pairs the left neighbour's chiffre3d with the piece's chiffre1g.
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
                        Const Min = 1
                        Const Max = 2
                        mul = Int((Max - Min + 1) * Rnd + Min)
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
                ' Row 3 of mode 2 pairs chiffre4h from the neighbour below with chiffre1b.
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
                        Const Min = 1
                        Const Max = 2
                        mul = Int((Max - Min + 1) * Rnd + Min)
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
                ' Missing rows are blanked with "/" and their result and total boxes disabled, as
                ' in mode 1.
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
                ' Number prefixes for mode 2 are added only for rows that are shown.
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

        ' Mode 3 is tried only when neither side mode snapped. The piece goes 53 px above the
        ' anchor at the same Left, so the anchor's h side touches it and must carry 1 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - triangle1_1.Height Then ' si le triangle est pas utilisé et situé au dessus du socle



                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' The window tests Top - anchor.Top + 53, so the target Top is
                                ' anchor.Top - 53. Example: an anchor at Top 300, Left 120 and a
                                ' piece at Top 250, Left 125 give 3 and 5, so the piece snaps to
                                ' Top 247, Left 120.
                                If triangle27_1.Top - ctrl.Top + 53 <= 10 And triangle27_1.Top - ctrl.Top + 53 >= -10 And triangle27_1.Left - ctrl.Left <= 10 And triangle27_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle27_1.Top = ctrl.Top - 53
                                        triangle27_1.Left = ctrl.Left
                                        triangle27_1.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle27_1.Top = triangle27_2.Top
                                        triangle27_1.Left = triangle27_2.Left


                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If
                    Next
                Next
            Next

            ' The left-hand neighbour of the raised piece sits exactly 30 px left at the same Top
            ' with a d side of 2 or 4. Its number is stored in chiffre3d and flagged by trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then ' si le triangle est pas utilisé



                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle27_1.Left - 30 = ctrl2.Left And triangle27_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle27_1.Top = triangle27_2.Top
                                            triangle27_1.Left = triangle27_2.Left
                                            triangle27_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If


                            End If
                        Next
                    Next
                Next
            End If
            ' The right-hand neighbour sits exactly 30 px right at the same Top with a g side of 3
            ' or 4. It stores chiffre3g and also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then ' si le triangle est pas utilisé



                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle27_1.Left + 30 = ctrl3.Left And triangle27_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle27_1.Top = triangle27_2.Top
                                            triangle27_1.Left = triangle27_2.Left
                                            triangle27_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If


                            End If
                        Next
                    Next
                Next
            End If
            ' This is the occupancy check against the mode 3 position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then ' si le triangle est pas utilisé
                                If triangle27_1.Top = ctrl4.Top And triangle27_1.Left = ctrl4.Left And ctrl4.Name <> "triangle27_1" Then
                                    triangle27_1.Enabled = True
                                    triangle27_1.Top = triangle27_2.Top
                                    triangle27_1.Left = triangle27_2.Left
                                    triangle27_1.Enabled = True


                                    Exit Sub
                                End If
                            End If


                        End If
                    Next
                Next
            Next

            ' The mode 3 form uses the same rules. Row 1 pairs the anchor's chiffre2h with the
            ' piece's chiffre1b.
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
                    Const Min = 1
                    Const Max = 2
                    mul = Int((Max - Min + 1) * Rnd + Min)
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
                ' When trd3 is set, row 2 of mode 3 pairs chiffre3d with the piece's chiffre1g.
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
                        Const Min = 1
                        Const Max = 2
                        mul = Int((Max - Min + 1) * Rnd + Min)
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
                        Const Min = 1
                        Const Max = 2
                        mul = Int((Max - Min + 1) * Rnd + Min)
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
                ' Missing rows are blanked with "/", and the total is disabled when row 1 stands
                ' alone, as in the other modes.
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
                ' Number prefixes for mode 3 follow the same row flags.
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
        ' The counter grows only for a placement that reached this point, since every rejection
        ' above left through Exit Sub.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor was in range in any mode, so the piece returns to triangle27_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle27_1.Top = triangle27_2.Top
            triangle27_1.Left = triangle27_2.Left


        End If


    End Sub

End Class
