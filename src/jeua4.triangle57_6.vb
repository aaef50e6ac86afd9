' Handles the release of the draggable triangle57_6 piece on Panel1 by trying to snap it against a
' piece already placed, checking any other pieces that touch it, and, when it fits, opening a
' calculseul form with one arithmetic row per touching side. Placed pieces are recognised as
' disabled controls named triangleN_M: suffixes 1, 3 and 5 are scanned as neighbours, and suffixes
' 2, 4 and 6 are scanned for overlap. Three placements are tried in order, and each is tried only
' when the earlier ones found no snap. Each builds keys as "coul" plus the name suffix plus a side
' letter, passes them through couleur_triangle and chiffrage, and reads the shared couleur and
' chiffre* fields those calls leave set. A rejected drop puts the piece back at triangle57_1's
' position and leaves the handler, while an accepted one raises the counter shown in compteur.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Only button values 2 and 1 are tested, and any other button value skips both branches and
    ''' still runs the whole snap logic below.
    ''' </summary>
    Private Sub triangle57_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_6.MouseUpEvent
        ' Right button: the handler swaps which of the two controls is visible and returns at
        ' once, so no snapping, form or counter change happens on this release. BringToFront keeps
        ' triangle57_1 above the other controls in the panel.
        If e.button = 2 Then
            triangle57_6.Visible = False
            triangle57_1.Visible = True
            triangle57_1.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' The shared _mouseDown flag is cleared only on a left-button release, and other
            ' buttons leave it as it was.
            _mouseDown = False
        End If

        ' Every release starts with no matched sides, because later stages read these flags to
        ' decide which placement succeeded and which form rows to fill. A stale 1 from an earlier
        ' drop would fill rows for sides that no longer touch anything.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own three numbers. Each form row pairs one of them with the number
        ' read from a touching neighbour, for example in the first placement row 1 pairs chiffre2d
        ' with chiffre1g = 1 and row 2 pairs chiffre3g with chiffre1d = 3.
        chiffre1g = 1
        chiffre1d = 3
        chiffre1h = 6

        ' First placement. The loop builds names triangle1_1 to triangle61_5 with odd suffixes
        ' only, which is 61 × 3 = 183 names, and for each name it walks every control in Panel1 to
        ' find the match by name.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                Triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = Triangle Then
                        ' Only disabled controls are treated as placed pieces. The height test
                        ' allows snapping only when the piece's Top is more than one triangle1_1
                        ' height above socle1's Top, so with socle1.Top 500 and a height of 53,
                        ' Top 446 passes and 447 does not.
                        If Not ctrl.Enabled And triangle57_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter "triangle" prefix and
                            ' keeps the rest, so "triangle12_3" gives "coul12_3d".
                            ' couleur_triangle runs for every disabled candidate, even those far
                            ' from the drop, and couleur is read only after it returns.
                            couleur1 = "coul" & Mid(Triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: the piece must be within 10 px, both vertically and
                            ' horizontally, of a point 30 px right of the candidate. With the
                            ' candidate at Left 100 and Top 200, a drop at Left 137 and Top 195
                            ' passes (differences 7 and -5), but Left 141 fails (difference 11).
                            If triangle57_6.Top - ctrl.Top <= 10 And triangle57_6.Top - ctrl.Top >= -10 And triangle57_6.Left - (ctrl.Left + 30) <= 10 And triangle57_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side any couleur from 1 to 4 is accepted, and any other
                                ' value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffre must be set before chiffrage runs, and chiffred is
                                    ' read right after it, so chiffre2d ends up holding the number
                                    ' tied to this candidate's key.
                                    chiffre = "coul" & Mid(Triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is aligned exactly 30 px right of the candidate at
                                    ' the same Top, because the later neighbour and overlap scans
                                    ' compare positions with exact equality. Disabling it makes
                                    ' the scans treat it as placed. The loop keeps running, so a
                                    ' later candidate whose window now contains the snapped
                                    ' position can move it again.
                                    triangle57_6.Top = ctrl.Top
                                    triangle57_6.Left = ctrl.Left + 30
                                    triangle57_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch returns the piece to triangle57_1's
                                    ' position and leaves before any form or counter update.
                                    triangle57_6.Top = triangle57_1.Top
                                    triangle57_6.Left = triangle57_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After a snap, this scan looks for a placed piece exactly 30 px right of the snapped
        ' piece at the same Top. Its "g" key must give couleur 2 or 4, otherwise the whole drop is
        ' undone.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    Triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = Triangle2 Then
                            If Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(Triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' No tolerance is used here, because the piece was already aligned
                                ' to the grid of placed pieces by the snap above.
                                If triangle57_6.Left + 30 = ctrl2.Left And triangle57_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(Triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g keeps this neighbour's number for form row 2,
                                        ' which pairs it with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Re-enabling reverses the disable done at snap time, so
                                        ' the piece no longer counts as placed for any scan. The
                                        ' handler then exits without showing a form.
                                        triangle57_6.Top = triangle57_1.Top
                                        triangle57_6.Left = triangle57_1.Left
                                        triangle57_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This scan looks for a placed piece exactly 53 px above at the same Left, whose "b" key
        ' must give couleur 3 or 4. Its number goes into chiffre4b, a field the second placement
        ' also writes.
        If trg1 = 1 Then
            For f = 1 To 61
                For G = 1 To 5 Step 2
                    Triangle3 = "triangle" & f & "_" & G
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = Triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(Triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle57_6.Top - 53 = ctrl3.Top And triangle57_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(Triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle57_6.Top = triangle57_1.Top
                                        triangle57_6.Left = triangle57_1.Left
                                        triangle57_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over even suffixes 2, 4 and 6: any other disabled piece at exactly the
        ' same Top and Left rejects the drop. The name test excludes triangle57_6 itself, which
        ' also has an even suffix and is disabled once snapped. This check runs whether or not a
        ' snap happened.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                Triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = Triangle4 Then
                        If Not ctrl4.Enabled Then
                            If triangle57_6.Top = ctrl4.Top And triangle57_6.Left = ctrl4.Left And ctrl4.Name <> "triangle57_6" Then
                                triangle57_6.Enabled = True
                                triangle57_6.Top = triangle57_1.Top
                                triangle57_6.Left = triangle57_1.Left
                                triangle57_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul form is created for each accepted placement and shown first, and its
        ' labels are filled afterwards.
        If trg1 = 1 Then
            Dim calcul2g As New calculseul
            calcul2g.Show()
            ' operation selects the sign and the order of row 1. A value outside 1 to 4 leaves row
            ' 1's numbers and sign untouched.
            If operation = 1 Then 'ADDITION

                calcul2g.chiffre1.Text = chiffre2d
                calcul2g.chiffre2.Text = chiffre1g
                calcul2g.signe1.Text = "+"
            Else
                If operation = 2 Then '"SOUSTRACTION"
                    ' For subtraction the larger value goes on the left, so chiffre2d = 5 with
                    ' chiffre1g = 1 shows 5 and 1, while chiffre2d = 1 ties and shows chiffre1g
                    ' first, which is the same value.
                    If chiffre2d > chiffre1g Then
                        calcul2g.chiffre1.Text = chiffre2d
                        calcul2g.chiffre2.Text = chiffre1g
                    Else
                        calcul2g.chiffre1.Text = chiffre1g
                        calcul2g.chiffre2.Text = chiffre2d
                    End If
                    calcul2g.signe1.Text = "-"
                Else
                    If operation = 3 Then 'MULTIPPLICATION
                        ' Randomize reseeds Rnd from the system timer. Rnd lies in [0, 1), so
                        ' Int(2 * Rnd() + 1) is 1 or 2: Rnd 0.3 gives 1.6, then 1, and keeps the
                        ' order, while 0.7 gives 2.4, then 2, and swaps the order.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2g.chiffre1.Text = chiffre2d
                            calcul2g.chiffre2.Text = chiffre1g
                        Else
                            calcul2g.chiffre1.Text = chiffre1g
                            calcul2g.chiffre2.Text = chiffre2d
                        End If
                        calcul2g.signe1.Text = "x"
                    Else
                        ' Division also puts the larger of the two values on the left, with ":" as
                        ' the sign.
                        If operation = 4 Then 'DIVISION
                            If chiffre2d > chiffre1g Then
                                calcul2g.chiffre1.Text = chiffre2d
                                calcul2g.chiffre2.Text = chiffre1g
                            Else
                                calcul2g.chiffre1.Text = chiffre1g
                                calcul2g.chiffre2.Text = chiffre2d
                            End If
                            calcul2g.signe1.Text = ":"
                        End If
                    End If
                End If
            End If

            ' Row 2 is filled only if the neighbour 30 px to the right matched, and pairs
            ' chiffre3g with chiffre1d (3) using the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then 'ADDITION
                    calcul2g.chiffre3.Text = chiffre3g
                    calcul2g.chiffre4.Text = chiffre1d
                    calcul2g.signe2.Text = "+"
                Else
                    If operation = 2 Then '"SOUSTRACTION"

                        If chiffre3g > chiffre1d Then
                            calcul2g.chiffre3.Text = chiffre3g
                            calcul2g.chiffre4.Text = chiffre1d
                        Else
                            calcul2g.chiffre3.Text = chiffre1d
                            calcul2g.chiffre4.Text = chiffre3g
                        End If

                        calcul2g.signe2.Text = "-"
                    Else
                        If operation = 3 Then 'MULTIPPLICATION
                            ' Each row draws its own random order, so rows in one form can differ.
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then

                                calcul2g.chiffre3.Text = chiffre3g
                                calcul2g.chiffre4.Text = chiffre1d
                            Else
                                calcul2g.chiffre3.Text = chiffre1d
                                calcul2g.chiffre4.Text = chiffre3g
                            End If
                            calcul2g.signe2.Text = "x"
                        Else
                            If operation = 4 Then 'DIVISION
                                If chiffre3g > chiffre1d Then
                                    calcul2g.chiffre3.Text = chiffre3g
                                    calcul2g.chiffre4.Text = chiffre1d
                                Else
                                    calcul2g.chiffre3.Text = chiffre1d
                                    calcul2g.chiffre4.Text = chiffre3g
                                End If
                                calcul2g.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If


            ' Row 3 is filled only if the neighbour above matched, and pairs chiffre4b with
            ' chiffre1h (6).
            If trh1 = 1 Then
                If operation = 1 Then 'ADDITION
                    calcul2g.chiffre5.Text = chiffre4b
                    calcul2g.chiffre6.Text = chiffre1h
                    calcul2g.signe3.Text = "+"
                Else

                    If operation = 2 Then '"SOUSTRACTION"
                        If chiffre4b > chiffre1h Then
                            calcul2g.chiffre5.Text = chiffre4b
                            calcul2g.chiffre6.Text = chiffre1h
                        Else
                            calcul2g.chiffre5.Text = chiffre1h
                            calcul2g.chiffre6.Text = chiffre4b
                        End If
                        calcul2g.signe3.Text = "-"
                    Else
                        If operation = 3 Then 'MULTIPPLICATION
                            Randomize()

                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul2g.chiffre5.Text = chiffre4b
                                calcul2g.chiffre6.Text = chiffre1h
                            Else
                                calcul2g.chiffre5.Text = chiffre1h
                                calcul2g.chiffre6.Text = chiffre4b
                            End If
                            calcul2g.signe3.Text = "x"
                        Else
                            If operation = 4 Then 'DIVISION
                                If chiffre4b > chiffre1h Then
                                    calcul2g.chiffre5.Text = chiffre4b
                                    calcul2g.chiffre6.Text = chiffre1h

                                Else
                                    calcul2g.chiffre5.Text = chiffre1h
                                    calcul2g.chiffre6.Text = chiffre4b
                                End If
                                calcul2g.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If


            ' A row with no matched neighbour shows "/" in its numbers and result, and its result
            ' box is disabled.
            If trd1 = 0 Then
                calcul2g.chiffre3.Text = "/"
                calcul2g.chiffre4.Text = "/"
                calcul2g.resultat2.Text = "/"
                calcul2g.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul2g.chiffre5.Text = "/"
                calcul2g.chiffre6.Text = "/"
                calcul2g.resultat3.Text = "/"
                calcul2g.resultat3.Enabled = False
            End If

            ' The total box is disabled only when row 1 is the only filled row.
            If trd1 = 0 And trh1 = 0 Then
                calcul2g.total.Text = "/"
                calcul2g.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each filled row's two labels get nombrechiffre followed
            ' by " x". m1 and m2 are always set, because row 1 exists whenever this block runs.
            If chiffremultiple = 1 Then
                calcul2g.m1.Text = nombrechiffre & " x"
                calcul2g.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul2g.m3.Text = nombrechiffre & " x"
                    calcul2g.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then

                    calcul2g.m5.Text = nombrechiffre & " x"
                    calcul2g.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If



        '' GAUCHE 



        ''PAS DROITE


        ''pas droite
        If trg1 = 0 Then
            ' Second placement, tried only when the first found no snap: the piece goes 30 px left
            ' of a candidate, and the candidate's "g" key must give couleur 2 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    Triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = Triangle Then
                            If Not ctrl.Enabled And triangle57_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(Triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is centred 30 px left of the candidate. With a
                                ' candidate at Left 100, a drop at Left 65 passes (difference -5),
                                ' but 59 fails (difference -11), and Top must again be within 10
                                ' px.
                                If triangle57_6.Top - ctrl.Top <= 10 And triangle57_6.Top - ctrl.Top >= -10 And triangle57_6.Left - (ctrl.Left - 30) <= 10 And triangle57_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(Triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle57_6.Top = ctrl.Top
                                        triangle57_6.Left = ctrl.Left - 30
                                        triangle57_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this placement, and the
                                        ' handler never clears it.
                                        gauche = 1
                                    Else
                                        ' A colour mismatch returns the piece and exits, so the
                                        ' third placement is never tried for this drop.
                                        triangle57_6.Top = triangle57_1.Top
                                        triangle57_6.Left = triangle57_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Neighbour exactly 30 px left of the snapped piece at the same Top: its "d" key
            ' accepts couleur 1 to 4, and its number goes into chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        Triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = Triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(Triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle57_6.Left - 30 = ctrl2.Left And triangle57_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(Triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The piece was disabled at snap time, so it is
                                            ' re-enabled here before leaving.
                                            triangle57_6.Top = triangle57_1.Top
                                            triangle57_6.Left = triangle57_1.Left
                                            triangle57_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Neighbour exactly 53 px above at the same Left: its "b" key needs couleur 3 or 4,
            ' and its number goes into chiffre4b for row 3.
            If trg2 = 1 Then
                For f = 1 To 61
                    For G = 1 To 5 Step 2
                        Triangle3 = "triangle" & f & "_" & G
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = Triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(Triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle57_6.Top - 53 = ctrl3.Top And triangle57_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(Triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle57_6.Top = triangle57_1.Top
                                            triangle57_6.Left = triangle57_1.Left
                                            triangle57_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap test as after the first placement, run again because the piece may now
            ' sit at a new position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    Triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = Triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle57_6.Top = ctrl4.Top And triangle57_6.Left = ctrl4.Left And ctrl4.Name <> "triangle57_6" Then
                                    triangle57_6.Enabled = True
                                    triangle57_6.Top = triangle57_1.Top
                                    triangle57_6.Left = triangle57_1.Left
                                    triangle57_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' In this form, row 1 pairs chiffre2g with chiffre1d (3), row 2 pairs chiffre3d with
            ' chiffre1g (1), and row 3 pairs chiffre4b with chiffre1h (6).
            If trg2 = 1 Then

                Dim calcul2d As New calculseul
                calcul2d.Show()
                If operation = 1 Then 'ADDITION
                    calcul2d.chiffre1.Text = chiffre2g
                    calcul2d.chiffre2.Text = chiffre1d
                    calcul2d.signe1.Text = "+"
                Else
                    If operation = 2 Then '"SOUSTRACTION"
                        ' For subtraction, the larger of chiffre2g and chiffre1d goes on the left,
                        ' and on a tie chiffre1d is shown first.
                        If chiffre2g > chiffre1d Then
                            calcul2d.chiffre1.Text = chiffre2g
                            calcul2d.chiffre2.Text = chiffre1d

                        Else
                            calcul2d.chiffre1.Text = chiffre1d
                            calcul2d.chiffre2.Text = chiffre2g
                        End If
                        calcul2d.signe1.Text = "-"
                    Else
                        If operation = 3 Then 'MULTIPPLICATION
                            Randomize()
                            ' Same 1-or-2 draw as in the first form, deciding whether the
                            ' neighbour's number or the piece's own number comes first.
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul2d.chiffre1.Text = chiffre2g
                                calcul2d.chiffre2.Text = chiffre1d
                            Else
                                calcul2d.chiffre1.Text = chiffre1d
                                calcul2d.chiffre2.Text = chiffre2g
                            End If
                            calcul2d.signe1.Text = "x"
                        Else
                            If operation = 4 Then 'DIVISION
                                If chiffre2g > chiffre1d Then
                                    calcul2d.chiffre1.Text = chiffre2g
                                    calcul2d.chiffre2.Text = chiffre1d
                                Else
                                    calcul2d.chiffre1.Text = chiffre1d
                                    calcul2d.chiffre2.Text = chiffre2g
                                End If
                                calcul2d.signe1.Text = ":"

                            End If
                        End If
                    End If
                End If
                ' Row 2 is filled only when the neighbour 30 px to the left matched.
                If trd2 = 1 Then
                    If operation = 1 Then 'ADDITION
                        calcul2d.chiffre3.Text = chiffre3d
                        calcul2d.chiffre4.Text = chiffre1g
                        calcul2d.signe2.Text = "+"
                    Else
                        If operation = 2 Then '"SOUSTRACTION"
                            If chiffre3d > chiffre1g Then
                                calcul2d.chiffre3.Text = chiffre3d
                                calcul2d.chiffre4.Text = chiffre1g
                            Else
                                calcul2d.chiffre3.Text = chiffre1g
                                calcul2d.chiffre4.Text = chiffre3d
                            End If
                            calcul2d.signe2.Text = "-"
                        Else
                            If operation = 3 Then 'MULTIPPLICATION
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul2d.chiffre3.Text = chiffre3d
                                    calcul2d.chiffre4.Text = chiffre1g
                                Else
                                    calcul2d.chiffre3.Text = chiffre1g
                                    calcul2d.chiffre4.Text = chiffre3d
                                End If
                                calcul2d.signe2.Text = "x"
                            Else
                                If operation = 4 Then 'DIVISION
                                    If chiffre3d > chiffre1g Then
                                        calcul2d.chiffre3.Text = chiffre3d
                                        calcul2d.chiffre4.Text = chiffre1g
                                    Else
                                        calcul2d.chiffre3.Text = chiffre1g
                                        calcul2d.chiffre4.Text = chiffre3d
                                    End If
                                    calcul2d.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Row 3 is filled only when the neighbour above matched, reusing chiffre4b.
                If trh2 = 1 Then
                    If operation = 1 Then 'ADDITION
                        calcul2d.chiffre5.Text = chiffre4b
                        calcul2d.chiffre6.Text = chiffre1h
                        calcul2d.signe3.Text = "+"
                    Else
                        If operation = 2 Then '"SOUSTRACTION"
                            If chiffre4b > chiffre1h Then
                                calcul2d.chiffre5.Text = chiffre4b
                                calcul2d.chiffre6.Text = chiffre1h
                            Else
                                calcul2d.chiffre5.Text = chiffre1h
                                calcul2d.chiffre6.Text = chiffre4b
                            End If

                            calcul2d.signe3.Text = "-"
                        Else
                            If operation = 3 Then 'MULTIPPLICATION
                                Randomize()

                                mul = Int(2 * Rnd() + 1)

                                If mul = 1 Then
                                    calcul2d.chiffre5.Text = chiffre4b
                                    calcul2d.chiffre6.Text = chiffre1h
                                Else
                                    calcul2d.chiffre5.Text = chiffre1h
                                    calcul2d.chiffre6.Text = chiffre4b
                                End If
                                calcul2d.signe3.Text = "x"
                            Else
                                If operation = 4 Then 'DIVISION
                                    If chiffre4b > chiffre1h Then

                                        calcul2d.chiffre5.Text = chiffre4b
                                        calcul2d.chiffre6.Text = chiffre1h
                                    Else
                                        calcul2d.chiffre5.Text = chiffre1h
                                        calcul2d.chiffre6.Text = chiffre4b
                                    End If
                                    calcul2d.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Unmatched rows get "/" placeholders and disabled result boxes, as in the first
                ' form.
                If trd2 = 0 Then
                    calcul2d.chiffre3.Text = "/"
                    calcul2d.chiffre4.Text = "/"
                    calcul2d.resultat2.Text = "/"
                    calcul2d.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2d.chiffre5.Text = "/"
                    calcul2d.chiffre6.Text = "/"
                    calcul2d.resultat3.Text = "/"
                    calcul2d.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2d.total.Text = "/"
                    calcul2d.total.Enabled = False
                End If
                ' The prefixes are applied only to rows that were filled.
                If chiffremultiple = 1 Then
                    calcul2d.m1.Text = nombrechiffre & " x"
                    calcul2d.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2d.m3.Text = nombrechiffre & " x"
                        calcul2d.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then

                        calcul2d.m5.Text = nombrechiffre & " x"
                        calcul2d.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If

        End If
        ' Third placement, tried only when neither side placement snapped.
        If trg1 = 0 And trg2 = 0 Then


            ' Here the piece is dropped below a candidate, and the candidate's "b" key must give
            ' couleur 3 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    Triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = Triangle Then
                            If Not ctrl.Enabled And triangle57_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(Triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred 53 px below the candidate at the same
                                ' Left. With the candidate at Top 200 and Left 100, a drop at Top
                                ' 258 and Left 96 gives 258 - 200 - 53 = 5 and -4, so it passes.
                                If triangle57_6.Top - ctrl.Top - 53 <= 10 And triangle57_6.Top - ctrl.Top - 53 >= -10 And triangle57_6.Left - ctrl.Left <= 10 And triangle57_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(Triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece is aligned exactly 53 px below the candidate,
                                        ' so the exact-equality scans that follow can find its
                                        ' neighbours.
                                        triangle57_6.Top = ctrl.Top + 53
                                        triangle57_6.Left = ctrl.Left
                                        triangle57_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle57_6.Top = triangle57_1.Top
                                        triangle57_6.Left = triangle57_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Neighbour exactly 30 px left at the same Top: its "d" key accepts couleur 1 to 4,
            ' and its number goes into chiffre3d, the same field the second placement uses.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        Triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = Triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(Triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle57_6.Left - 30 = ctrl2.Left And triangle57_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(Triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle57_6.Top = triangle57_1.Top
                                            triangle57_6.Left = triangle57_1.Left
                                            triangle57_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Neighbour exactly 30 px right at the same Top: its "g" key needs couleur 2 or 4, and
            ' its number goes into chiffre4g for row 3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For G = 1 To 5 Step 2
                        Triangle3 = "triangle" & f & "_" & G
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = Triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(Triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle57_6.Left + 30 = ctrl3.Left And triangle57_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(Triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle57_6.Top = triangle57_1.Top
                                            triangle57_6.Left = triangle57_1.Left
                                            triangle57_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This overlap check runs even when trg3 is 0, so an unsnapped drop that lands exactly
            ' on a placed even-suffix piece is also sent back.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    Triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = Triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle57_6.Top = ctrl4.Top And triangle57_6.Left = ctrl4.Left And ctrl4.Name <> "triangle57_6" Then
                                    triangle57_6.Enabled = True
                                    triangle57_6.Top = triangle57_1.Top
                                    triangle57_6.Left = triangle57_1.Left
                                    triangle57_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this form, row 1 pairs chiffre2b with chiffre1h (6), row 2 pairs chiffre3d with
            ' chiffre1g (1), and row 3 pairs chiffre4g with chiffre1d (3).
            If trg3 = 1 Then
                Dim calcul2h As New calculseul
                calcul2h.Show()
                If operation = 1 Then 'ADDITION
                    calcul2h.chiffre1.Text = chiffre2b
                    calcul2h.chiffre2.Text = chiffre1h
                    calcul2h.signe1.Text = "+"
                Else
                    If operation = 2 Then '"SOUSTRACTION"
                        ' For subtraction, the larger of chiffre2b and chiffre1h goes on the left,
                        ' and on a tie chiffre1h is shown first.
                        If chiffre2b > chiffre1h Then
                            calcul2h.chiffre1.Text = chiffre2b
                            calcul2h.chiffre2.Text = chiffre1h

                        Else
                            calcul2h.chiffre1.Text = chiffre1h
                            calcul2h.chiffre2.Text = chiffre2b
                        End If
                        calcul2h.signe1.Text = "-"
                    Else
                        If operation = 3 Then 'MULTIPPLICATION
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul2h.chiffre1.Text = chiffre2b
                                calcul2h.chiffre2.Text = chiffre1h
                            Else
                                calcul2h.chiffre1.Text = chiffre1h
                                calcul2h.chiffre2.Text = chiffre2b
                            End If
                            calcul2h.signe1.Text = "x"
                        Else
                            If operation = 4 Then 'DIVISION
                                If chiffre2b > chiffre1h Then
                                    calcul2h.chiffre1.Text = chiffre2b
                                    calcul2h.chiffre2.Text = chiffre1h
                                Else
                                    calcul2h.chiffre1.Text = chiffre1h
                                    calcul2h.chiffre2.Text = chiffre2b
                                End If
                                calcul2h.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 is filled only when the left neighbour matched.
                If trd3 = 1 Then
                    If operation = 1 Then 'ADDITION
                        calcul2h.chiffre3.Text = chiffre3d
                        calcul2h.chiffre4.Text = chiffre1g
                        calcul2h.signe2.Text = "+"
                    Else
                        If operation = 2 Then '"SOUSTRACTION"
                            If chiffre3d > chiffre1g Then
                                calcul2h.chiffre3.Text = chiffre3d
                                calcul2h.chiffre4.Text = chiffre1g
                            Else
                                calcul2h.chiffre3.Text = chiffre1g
                                calcul2h.chiffre4.Text = chiffre3d
                            End If
                            calcul2h.signe2.Text = "-"
                        Else
                            If operation = 3 Then 'MULTIPPLICATION
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul2h.chiffre3.Text = chiffre3d
                                    calcul2h.chiffre4.Text = chiffre1g
                                Else
                                    calcul2h.chiffre3.Text = chiffre1g
                                    calcul2h.chiffre4.Text = chiffre3d
                                End If
                                calcul2h.signe2.Text = "x"
                            Else
                                If operation = 4 Then 'DIVISION
                                    If chiffre3d > chiffre1g Then
                                        calcul2h.chiffre3.Text = chiffre3d
                                        calcul2h.chiffre4.Text = chiffre1g

                                    Else
                                        calcul2h.chiffre3.Text = chiffre1g
                                        calcul2h.chiffre4.Text = chiffre3d
                                    End If
                                    calcul2h.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Row 3 is filled only when the right neighbour matched.
                If trh3 = 1 Then
                    If operation = 1 Then 'ADDITION
                        calcul2h.chiffre5.Text = chiffre4g
                        calcul2h.chiffre6.Text = chiffre1d
                        calcul2h.signe3.Text = "+"
                    Else
                        If operation = 2 Then '"SOUSTRACTION"
                            If chiffre4g > chiffre1d Then
                                calcul2h.chiffre5.Text = chiffre4g
                                calcul2h.chiffre6.Text = chiffre1d
                            Else
                                calcul2h.chiffre5.Text = chiffre1d
                                calcul2h.chiffre6.Text = chiffre4g
                            End If
                            calcul2h.signe3.Text = "-"
                        Else
                            If operation = 3 Then 'MULTIPPLICATION
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul2h.chiffre5.Text = chiffre4g
                                    calcul2h.chiffre6.Text = chiffre1d
                                Else
                                    calcul2h.chiffre5.Text = chiffre1d
                                    calcul2h.chiffre6.Text = chiffre4g
                                End If
                                calcul2h.signe3.Text = "x"
                            Else
                                If operation = 4 Then 'DIVISION
                                    ' For division, the larger of chiffre4g and chiffre1d goes on
                                    ' the left, with ":" as the sign.
                                    If chiffre4g > chiffre1d Then
                                        calcul2h.chiffre5.Text = chiffre4g
                                        calcul2h.chiffre6.Text = chiffre1d
                                    Else
                                        calcul2h.chiffre5.Text = chiffre1d
                                        calcul2h.chiffre6.Text = chiffre4g
                                    End If
                                    calcul2h.signe3.Text = ":"

                                End If
                            End If
                        End If
                    End If
                End If
                ' Placeholders and disabled boxes for unmatched rows, with the total disabled when
                ' only row 1 is filled.
                If trd3 = 0 Then
                    calcul2h.chiffre3.Text = "/"
                    calcul2h.chiffre4.Text = "/"
                    calcul2h.resultat2.Text = "/"
                    calcul2h.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul2h.chiffre5.Text = "/"
                    calcul2h.chiffre6.Text = "/"
                    calcul2h.resultat3.Text = "/"
                    calcul2h.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul2h.total.Text = "/"
                    calcul2h.total.Enabled = False
                End If
                ' Prefix labels follow the same rule as in the other two forms.
                If chiffremultiple = 1 Then
                    calcul2h.m1.Text = nombrechiffre & " x"
                    calcul2h.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul2h.m3.Text = nombrechiffre & " x"
                        calcul2h.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then

                        calcul2h.m5.Text = nombrechiffre & " x"
                        calcul2h.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No placement snapped, so the piece was never disabled and is only moved back to
        ' triangle57_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle57_6.Top = triangle57_1.Top
            triangle57_6.Left = triangle57_1.Left
        End If
        ' The counter rises by one per accepted release. Releases that exited early never reach
        ' this point, so they do not count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle += 1
            compteur.Text = compteurtriangle

        End If
    End Sub
End Class
