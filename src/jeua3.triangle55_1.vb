' Handles the release of the draggable piece triangle55_1 inside Panel1: a right click swaps it
' for triangle55_2, and any other release tries to snap it against a triangle already fixed in
' place. Placement is tried in a fixed order, first to the right of an anchor, then to its left,
' then above it, and each later try runs only if the earlier ones found no anchor. After a snap,
' exact-position scans look for further neighbours, and every contact is checked through
' couleur_triangle and chiffrage. Those calls take no arguments, so values pass through couleur1,
' couleur, chiffre and chiffreg/chiffred/chiffreh. A rejected contact sends the piece back to
' triangle55_2's coordinates. A placement that stands opens a calculseul window with up to three
' number pairs and raises compteurtriangle.
Imports System.Media
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The steps run in order: button handling, anchor search, neighbour scans, overlap check,
    ''' building the exercise window, then counting. Any Exit Sub along the way skips every later
    ''' step, including the counter update at the end, so a rejected drop never counts as a placed
    ''' triangle.
    ''' </summary>
    Private Sub triangle55_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_1.MouseUpEvent
        ' A right click swaps in triangle55_2 and brings it to the front. The snap logic below does
        ' not run on the same event.
        If e.button = 2 Then
            triangle55_1.Visible = False
            triangle55_2.Visible = True
            triangle55_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A middle or other button release keeps the flag
        ' as it was, but it still falls through to the snapping logic below.
        If e.button = 1 Then
            _mouseDown = False

        End If

        '##############################################################################################
        'détection des triangles
        '##############################################################################################

        trg1 = 0
        ' The nine flags are reset on every release: trg*, trd* and trh* record an anchor, a side
        ' neighbour and a lower neighbour for each of the three placement modes. Later branches
        ' test them against 0, so a value left over from an earlier drop could open a second
        ' exercise window or skip a mode.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own fixed numbers. chiffre1g is paired with the piece on its left,
        ' chiffre1d with the piece on its right, and chiffre1b with the piece below it.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1b = 5

        ' Anchor search for mode 1 (piece dropped to the right of a placed triangle). Names
        ' triangle1_2 up to triangle61_6 with even suffixes give 183 candidates, and each one
        ' triggers a full pass over Panel1.Controls, so the cost grows with the number of controls
        ' on the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' For a = 7 and b = 4 this builds "triangle7_4", which is matched by exact name
                ' against each control.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A disabled control is treated as a placed piece, and this handler
                        ' disables triangle55_1 the same way when it snaps. The Top limit keeps
                        ' only pieces whose Top lies more than one triangle1_1 height above
                        ' socle1's Top. For example, with socle1.Top 400 and a height of 53, a
                        ' piece must have Top below 347 to serve as an anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" has eight letters, so Mid from position 9 keeps the
                            ' suffix: "triangle12_4" gives "12_4" and couleur1 becomes
                            ' "coul12_4d". The length 12 is longer than any suffix here, so Mid
                            ' simply returns the rest of the string.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be built before this call, because couleur is tested
                            ' right after it. The call runs for every placed candidate, even ones
                            ' too far away to match.
                            couleur_triangle()
                            ' This is a ±10 pixel window around the spot 30 pixels right of the
                            ' anchor. With an anchor at Left 100, Top 200, the drop is accepted
                            ' when Left is between 120 and 140 and Top is between 190 and 210.
                            If triangle55_1.Top - ctrl.Top <= 10 And triangle55_1.Top - ctrl.Top >= -10 And triangle55_1.Left - (ctrl.Left + 30) <= 10 And triangle55_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' On the anchor's d side, any couleur from 1 to 4 is accepted. Any
                                ' other value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is fed the same "coul…d" key through chiffre, and
                                    ' its chiffred result is saved before the next call overwrites
                                    ' it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters because the neighbour
                                    ' scans below compare positions with plain equality, not with
                                    ' a tolerance. The outer loops keep running after a snap, so
                                    ' later candidates are tested against this new position.
                                    triangle55_1.Top = ctrl.Top
                                    triangle55_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. It also makes
                                    ' triangle55_1 a match for itself in the overlap check below,
                                    ' which is why that check excludes its name.
                                    triangle55_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' When a near anchor has an unaccepted couleur, the piece is
                                    ' moved back to triangle55_2's spot and the handler ends
                                    ' before the exercise window or the counter are reached.
                                    triangle55_1.Top = triangle55_2.Top
                                    triangle55_1.Left = triangle55_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Looks for a placed piece sitting exactly 30 pixels to the right of the snapped piece,
        ' and reads that piece's g side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is used here. If the snap left triangle55_1 at
                                ' Left 130, Top 200, only a piece at Left 160, Top 200 qualifies.
                                If (triangle55_1.Left + 30) = ctrl2.Left And triangle55_1.Top = ctrl2.Top Then
                                    ' On a neighbour's g side, only couleur 3 or 4 is accepted.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Unlike the anchor rejection, this branch also re-enables
                                        ' the piece, because the snap above had already disabled
                                        ' it.
                                        triangle55_1.Top = triangle55_2.Top
                                        triangle55_1.Left = triangle55_2.Left
                                        triangle55_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a placed piece directly below, exactly 53 pixels lower with the same Left, and
        ' reads its h side.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' With triangle55_1 at Top 200, Left 130, only a piece at Top 253,
                                ' Left 130 matches.
                                If (triangle55_1.Top + 53) = ctrl3.Top And triangle55_1.Left = ctrl3.Left Then
                                    ' On the h side, only couleur 2 or 4 is accepted.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is shared by all three modes for the lower
                                        ' pair, and it is written only when a lower neighbour is
                                        ' accepted.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle55_1.Top = triangle55_2.Top
                                        triangle55_1.Left = triangle55_2.Left
                                        triangle55_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' pour mettre le triangle 55_1 au même niveau que les autres triangles
        For h = 1 To 61
            ' This overlap check uses the odd suffixes 1, 3 and 5. If a placed piece already sits
            ' exactly on the snapped spot, the drop is undone. By then the neighbour values are
            ' already read, but nothing is shown or counted.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle55_1 itself falls in this range (h = 55, i = 1) and was just
                            ' disabled at this very position, so without the name test every
                            ' successful snap would undo itself.
                            If triangle55_1.Top = ctrl4.Top And triangle55_1.Left = ctrl4.Left And Not (ctrl4.Name = "triangle55_1") Then
                                triangle55_1.Enabled = True
                                triangle55_1.Top = triangle55_2.Top
                                triangle55_1.Left = triangle55_2.Left
                                triangle55_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        '##############################################################################################
        'CREATION de calcul pour un triangle seulement
        '##############################################################################################

        If trg1 = 1 Then
            ' A new calculseul window opens for each accepted drop. Its fields are filled after
            ' Show, so it appears first and then fills in.
            Dim calculeun As New calculseul
            calculeun.Show()
            ' The shared operation setting selects the exercise type. Row 1 always pairs the
            ' anchor's number (chiffre2d) with the piece's left number (chiffre1g). A value
            ' outside 1 to 4 leaves row 1 and its sign untouched.
            If operation = 1 Then
                calculeun.chiffre1.Text = chiffre2d
                calculeun.chiffre2.Text = chiffre1g
                calculeun.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. If chiffre2d is 6 and chiffre1g is 1,
                ' the row reads 6 - 1. If chiffre2d is 0, it reads 1 - 0. Equal values take the
                ' Else order, which shows the same thing.
                If chiffre2d > chiffre1g Then
                    calculeun.chiffre1.Text = chiffre2d
                    calculeun.chiffre2.Text = chiffre1g

                Else
                    calculeun.chiffre1.Text = chiffre1g
                    calculeun.chiffre2.Text = chiffre2d

                End If
                calculeun.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int gives 1 or
                ' 2. Each order is therefore about equally likely. The product is the same either
                ' way.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If (mul = 1) Then
                    calculeun.chiffre1.Text = chiffre2d
                    calculeun.chiffre2.Text = chiffre1g
                Else
                    calculeun.chiffre1.Text = chiffre1g
                    calculeun.chiffre2.Text = chiffre2d
                End If
                calculeun.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, so the first number is never the
                ' smaller one of the pair.
                If chiffre2d > chiffre1g Then
                    calculeun.chiffre1.Text = chiffre2d
                    calculeun.chiffre2.Text = chiffre1g

                Else
                    calculeun.chiffre1.Text = chiffre1g
                    calculeun.chiffre2.Text = chiffre2d

                End If
                calculeun.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right-hand neighbour was accepted. It pairs that
            ' neighbour's g number (chiffre3g) with the piece's right number (chiffre1d), using
            ' the same four operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculeun.chiffre3.Text = chiffre3g
                    calculeun.chiffre4.Text = chiffre1d
                    calculeun.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculeun.chiffre3.Text = chiffre3g
                        calculeun.chiffre4.Text = chiffre1d

                    Else
                        calculeun.chiffre3.Text = chiffre1d
                        calculeun.chiffre4.Text = chiffre3g

                    End If
                    calculeun.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If (mul = 1) Then
                        calculeun.chiffre3.Text = chiffre3g
                        calculeun.chiffre4.Text = chiffre1d
                    Else
                        calculeun.chiffre3.Text = chiffre1d
                        calculeun.chiffre4.Text = chiffre3g
                    End If
                    calculeun.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculeun.chiffre3.Text = chiffre3g
                        calculeun.chiffre4.Text = chiffre1d

                    Else
                        calculeun.chiffre3.Text = chiffre1d
                        calculeun.chiffre4.Text = chiffre3g

                    End If
                    calculeun.signe2.Text = ":"
                End If
                End If
            ' Row 3 is filled only when a lower neighbour was accepted. It pairs chiffre4h with
            ' the piece's bottom number chiffre1b, using the same operation rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculeun.chiffre5.Text = chiffre4h
                    calculeun.chiffre6.Text = chiffre1b
                    calculeun.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculeun.chiffre5.Text = chiffre4h
                        calculeun.chiffre6.Text = chiffre1b

                    Else
                        calculeun.chiffre5.Text = chiffre1b
                        calculeun.chiffre6.Text = chiffre4h

                    End If
                    calculeun.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If (mul = 1) Then
                        calculeun.chiffre5.Text = chiffre4h
                        calculeun.chiffre6.Text = chiffre1b
                    Else
                        calculeun.chiffre5.Text = chiffre1b
                        calculeun.chiffre6.Text = chiffre4h
                    End If
                    calculeun.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculeun.chiffre5.Text = chiffre4h
                        calculeun.chiffre6.Text = chiffre1b

                    Else
                        calculeun.chiffre5.Text = chiffre1b
                        calculeun.chiffre6.Text = chiffre4h

                    End If
                    calculeun.signe3.Text = ":"
                End If
                End If
            ' Rows with no neighbour show "/" in every field, and their result box is disabled so
            ' nothing can be typed for a pair that does not exist.
            If trd1 = 0 Then
                calculeun.chiffre3.Text = "/"
                calculeun.chiffre4.Text = "/"
                calculeun.resultat2.Text = "/"
                calculeun.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                calculeun.chiffre5.Text = "/"
                calculeun.chiffre6.Text = "/"
                calculeun.resultat3.Text = "/"
                calculeun.resultat3.Enabled = False
            End If
            ' The total is blanked only when row 1 is the only row. With at least one neighbour
            ' row, it stays open.
            If trd1 = 0 And trh1 = 0 Then
                calculeun.total.Text = "/"
                calculeun.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every shown number gets a "nombrechiffre x" prefix label.
            ' Row 2 and row 3 labels are set only for rows that exist, so "/" rows get no prefix.
            ' With nombrechiffre 3, m1 reads "3 x".
            If chiffremultiple = 1 Then
                calculeun.m1.Text = nombrechiffre & " x"
                calculeun.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculeun.m3.Text = nombrechiffre & " x"
                    calculeun.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculeun.m5.Text = nombrechiffre & " x"
                    calculeun.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Mode 2 is tried only when mode 1 found no anchor: the piece was dropped to the left of a
        ' placed triangle, so the anchor's g side is read instead of its d side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is now centred 30 pixels left of the anchor. With an
                                ' anchor at Left 100, Top 200, Left must fall between 60 and 80
                                ' and Top between 190 and 210.
                                If triangle55_1.Top - ctrl.Top <= 10 And triangle55_1.Top - ctrl.Top >= -10 And triangle55_1.Left - (ctrl.Left - 30) <= 10 And triangle55_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's g side accepts only couleur 3 or 4, the same
                                    ' rule as the g-side neighbour check in mode 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle55_1.Top = ctrl.Top
                                        triangle55_1.Left = ctrl.Left - 30
                                        triangle55_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch, and nothing in
                                        ' this handler resets it.
                                        gauche = 1
                                    Else
                                        triangle55_1.Top = triangle55_2.Top
                                        triangle55_1.Left = triangle55_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The anchor now lies to the right, so this scan looks 30 pixels to the left, reads
            ' that piece's d side and accepts couleur 1 to 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' With triangle55_1 snapped at Left 70, Top 200, only a piece
                                    ' at Left 40, Top 200 matches.
                                    If (triangle55_1.Left - 30) = ctrl2.Left And triangle55_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle55_1.Top = triangle55_2.Top
                                            triangle55_1.Left = triangle55_2.Left

                                            triangle55_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour scan matches the one in mode 1 and fills the same chiffre4h, but
            ' it sets the mode-2 flag trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle55_1.Top + 53) = ctrl3.Top And triangle55_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle55_1.Top = triangle55_2.Top
                                            triangle55_1.Left = triangle55_2.Left

                                            triangle55_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' pour mettre le triangle 55_1 au même niveau que les autres triangles
            For h = 1 To 61
                ' This is the same overlap check as in mode 1, run against the mode-2 snap
                ' position, with the self-exclusion for triangle55_1's own name.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_1.Top = ctrl4.Top And triangle55_1.Left = ctrl4.Left And Not (ctrl4.Name = "triangle55_1") Then
                                    triangle55_1.Enabled = True
                                    triangle55_1.Top = triangle55_2.Top
                                    triangle55_1.Left = triangle55_2.Left

                                    triangle55_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' In the mode-2 exercise, row 1 pairs the right-hand anchor's g number (chiffre2g)
            ' with the piece's right number (chiffre1d), and row 2 pairs the left neighbour's d
            ' number (chiffre3d) with chiffre1g. The operation rules match mode 1.
            If trg2 = 1 Then
                Dim calculeun As New calculseul
                calculeun.Show()
                If operation = 1 Then
                    calculeun.chiffre1.Text = chiffre2g
                    calculeun.chiffre2.Text = chiffre1d
                    calculeun.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculeun.chiffre1.Text = chiffre2g
                        calculeun.chiffre2.Text = chiffre1d

                    Else
                        calculeun.chiffre1.Text = chiffre1d
                        calculeun.chiffre2.Text = chiffre2g

                    End If
                    calculeun.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If (mul = 1) Then
                        calculeun.chiffre1.Text = chiffre2g
                        calculeun.chiffre2.Text = chiffre1d
                    Else
                        calculeun.chiffre1.Text = chiffre1d
                        calculeun.chiffre2.Text = chiffre2g
                    End If
                    calculeun.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculeun.chiffre1.Text = chiffre2g
                        calculeun.chiffre2.Text = chiffre1d

                    Else
                        calculeun.chiffre1.Text = chiffre1d
                        calculeun.chiffre2.Text = chiffre2g

                    End If
                    calculeun.signe1.Text = ":"
                End If

                ' Row 2 uses the mode-2 flag. In mode 2 that flag comes from the left-side scan.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculeun.chiffre3.Text = chiffre3d
                        calculeun.chiffre4.Text = chiffre1g
                        calculeun.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculeun.chiffre3.Text = chiffre3d
                            calculeun.chiffre4.Text = chiffre1g

                        Else
                            calculeun.chiffre3.Text = chiffre1g
                            calculeun.chiffre4.Text = chiffre3d

                        End If
                        calculeun.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If (mul = 1) Then
                            calculeun.chiffre3.Text = chiffre3d
                            calculeun.chiffre4.Text = chiffre1g
                        Else
                            calculeun.chiffre3.Text = chiffre1g
                            calculeun.chiffre4.Text = chiffre3d
                        End If
                        calculeun.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculeun.chiffre3.Text = chiffre3d
                            calculeun.chiffre4.Text = chiffre1g

                        Else
                            calculeun.chiffre3.Text = chiffre1g
                            calculeun.chiffre4.Text = chiffre3d

                        End If
                        calculeun.signe2.Text = ":"
                    End If
                    End If
                ' Row 3 is filled from the lower neighbour whenever trh2 was set by the scan
                ' above.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculeun.chiffre5.Text = chiffre4h
                        calculeun.chiffre6.Text = chiffre1b
                        calculeun.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculeun.chiffre5.Text = chiffre4h
                            calculeun.chiffre6.Text = chiffre1b

                        Else
                            calculeun.chiffre5.Text = chiffre1b
                            calculeun.chiffre6.Text = chiffre4h

                        End If
                        calculeun.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If (mul = 1) Then
                            calculeun.chiffre5.Text = chiffre4h
                            calculeun.chiffre6.Text = chiffre1b
                        Else
                            calculeun.chiffre5.Text = chiffre1b
                            calculeun.chiffre6.Text = chiffre4h
                        End If
                        calculeun.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculeun.chiffre5.Text = chiffre4h
                            calculeun.chiffre6.Text = chiffre1b

                        Else
                            calculeun.chiffre5.Text = chiffre1b
                            calculeun.chiffre6.Text = chiffre4h

                        End If
                        calculeun.signe3.Text = ":"
                    End If
                    End If
                ' Rows without a neighbour are blanked exactly as in mode 1.
                If trd2 = 0 Then
                    calculeun.chiffre3.Text = "/"
                    calculeun.chiffre4.Text = "/"
                    calculeun.resultat2.Text = "/"
                    calculeun.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calculeun.chiffre5.Text = "/"
                    calculeun.chiffre6.Text = "/"
                    calculeun.resultat3.Text = "/"
                    calculeun.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculeun.total.Text = "/"
                    calculeun.total.Enabled = False
                End If
                ' The multiplier prefixes follow the mode-2 row flags.
                If chiffremultiple = 1 Then
                    calculeun.m1.Text = nombrechiffre & " x"
                    calculeun.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculeun.m3.Text = nombrechiffre & " x"
                        calculeun.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculeun.m5.Text = nombrechiffre & " x"
                        calculeun.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Mode 3 runs only when neither side placement found an anchor: the piece was dropped on
        ' top of a placed triangle, and that piece's h side is read.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top - ctrl.Top + 53 equals Top - (ctrl.Top - 53), so the window
                                ' is centred 53 pixels above the anchor. With an anchor at Top
                                ' 300, Left 100, Top must be between 237 and 257 and Left between
                                ' 90 and 110.
                                If triangle55_1.Top - ctrl.Top + 53 <= 10 And triangle55_1.Top - ctrl.Top + 53 >= -10 And triangle55_1.Left - ctrl.Left <= 10 And triangle55_1.Left - ctrl.Left >= -10 Then
                                    ' The h side accepts only couleur 2 or 4, the same as in the
                                    ' lower-neighbour scans.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' This places the piece exactly one row height above the
                                        ' anchor, the same 53-pixel spacing the lower-neighbour
                                        ' scans expect.
                                        triangle55_1.Top = ctrl.Top - 53
                                        triangle55_1.Left = ctrl.Left 'pour positionner le triangle_1 au milieu du triangle_2
                                        triangle55_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle55_1.Top = triangle55_2.Top
                                        triangle55_1.Left = triangle55_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a piece 30 pixels to the left and reads its d side into chiffre3d. Couleur
            ' 1 to 4 is accepted.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle55_1.Left - 30) = ctrl2.Left And triangle55_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle55_1.Top = triangle55_2.Top
                                            triangle55_1.Left = triangle55_2.Left

                                            triangle55_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Looks for a piece 30 pixels to the right and reads its g side into chiffre3g,
            ' accepting only couleur 3 or 4. It sets the same trd3 flag as the left-side scan.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle55_1.Left + 30) = ctrl3.Left And triangle55_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle55_1.Top = triangle55_2.Top
                                            triangle55_1.Left = triangle55_2.Left

                                            triangle55_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' pour mettre le triangle 55_1 au même niveau que les autres triangles
            For h = 1 To 61
                ' This is the same overlap check, run against the position above the anchor.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_1.Top = ctrl4.Top And triangle55_1.Left = ctrl4.Left And Not (ctrl4.Name = "triangle55_1") Then
                                    triangle55_1.Enabled = True
                                    triangle55_1.Top = triangle55_2.Top
                                    triangle55_1.Left = triangle55_2.Left

                                    triangle55_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In the mode-3 exercise, row 1 pairs the anchor's h number (chiffre2h) with the
            ' piece's bottom number (chiffre1b). Row 2, when trd3 is set, pairs chiffre3d with
            ' chiffre1g.
            If trg3 = 1 Then
                Dim calculeun As New calculseul
                calculeun.Show()
                If operation = 1 Then
                    calculeun.chiffre1.Text = chiffre2h
                    calculeun.chiffre2.Text = chiffre1b
                    calculeun.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculeun.chiffre1.Text = chiffre2h
                        calculeun.chiffre2.Text = chiffre1b

                    Else
                        calculeun.chiffre1.Text = chiffre1b
                        calculeun.chiffre2.Text = chiffre2h

                    End If
                    calculeun.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If (mul = 1) Then
                        calculeun.chiffre1.Text = chiffre2h
                        calculeun.chiffre2.Text = chiffre1b
                    Else
                        calculeun.chiffre1.Text = chiffre1b
                        calculeun.chiffre2.Text = chiffre2h
                    End If
                    calculeun.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculeun.chiffre1.Text = chiffre2h
                        calculeun.chiffre2.Text = chiffre1b

                    Else
                        calculeun.chiffre1.Text = chiffre1b
                        calculeun.chiffre2.Text = chiffre2h

                    End If
                    calculeun.signe1.Text = ":"
                End If

                ' Row 2 is built from chiffre3d. A value is left there only by the left-side scan
                ' of this drop, or by an earlier drop.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculeun.chiffre3.Text = chiffre3d
                        calculeun.chiffre4.Text = chiffre1g
                        calculeun.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculeun.chiffre3.Text = chiffre3d
                            calculeun.chiffre4.Text = chiffre1g

                        Else
                            calculeun.chiffre3.Text = chiffre1g
                            calculeun.chiffre4.Text = chiffre3d

                        End If
                        calculeun.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If (mul = 1) Then
                            calculeun.chiffre3.Text = chiffre3d
                            calculeun.chiffre4.Text = chiffre1g
                        Else
                            calculeun.chiffre3.Text = chiffre1g
                            calculeun.chiffre4.Text = chiffre3d
                        End If
                        calculeun.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculeun.chiffre3.Text = chiffre3d
                            calculeun.chiffre4.Text = chiffre1g

                        Else
                            calculeun.chiffre3.Text = chiffre1g
                            calculeun.chiffre4.Text = chiffre3d

                        End If
                        calculeun.signe2.Text = ":"
                    End If
                    End If
                ' Row 3 follows the same four-operation pattern with chiffre4h and chiffre1b, and
                ' it is controlled by trh3.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculeun.chiffre5.Text = chiffre4h
                        calculeun.chiffre6.Text = chiffre1b
                        calculeun.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculeun.chiffre5.Text = chiffre4h
                            calculeun.chiffre6.Text = chiffre1b

                        Else
                            calculeun.chiffre5.Text = chiffre1b
                            calculeun.chiffre6.Text = chiffre4h

                        End If
                        calculeun.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If (mul = 1) Then
                            calculeun.chiffre5.Text = chiffre4h
                            calculeun.chiffre6.Text = chiffre1b
                        Else
                            calculeun.chiffre5.Text = chiffre1b
                            calculeun.chiffre6.Text = chiffre4h
                        End If
                        calculeun.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculeun.chiffre5.Text = chiffre4h
                            calculeun.chiffre6.Text = chiffre1b

                        Else
                            calculeun.chiffre5.Text = chiffre1b
                            calculeun.chiffre6.Text = chiffre4h

                        End If
                        calculeun.signe3.Text = ":"
                    End If
                    End If
                ' Any row whose flag is 0 gets "/" placeholders and a disabled result box.
                If trd3 = 0 Then
                    calculeun.chiffre3.Text = "/"
                    calculeun.chiffre4.Text = "/"
                    calculeun.resultat2.Text = "/"
                    calculeun.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calculeun.chiffre5.Text = "/"
                    calculeun.chiffre6.Text = "/"
                    calculeun.resultat3.Text = "/"
                    calculeun.resultat3.Enabled = False
                End If
                ' The total is blanked only when both neighbour rows are absent.
                If trd3 = 0 And trh3 = 0 Then
                    calculeun.total.Text = "/"
                    calculeun.total.Enabled = False
                End If
                ' The multiplier prefixes are set as in the other modes, following trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculeun.m1.Text = nombrechiffre & " x"
                    calculeun.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculeun.m3.Text = nombrechiffre & " x"
                        calculeun.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculeun.m5.Text = nombrechiffre & " x"
                        calculeun.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        ' At most one of the three modes can set its anchor flag, so each accepted drop adds
        ' exactly one to compteurtriangle, and the new value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no anchor in any mode, the piece returns to triangle55_2's coordinates. It was
        ' never disabled on this path, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle55_1.Top = triangle55_2.Top
            triangle55_1.Left = triangle55_2.Left
        End If
    End Sub


End Class
