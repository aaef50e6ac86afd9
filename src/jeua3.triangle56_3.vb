' Handles the release of the draggable tile triangle56_3 on Panel1. A right release swaps it for
' triangle56_4; otherwise the tile is tested against tiles already placed and either snapped
' beside one or sent back to where triangle56_2 sits. Up to three attempts run in order, each only
' if the earlier ones found no anchor: right of a placed tile (trg1), left of one (trg2), then
' above one (trg3). After a snap, further neighbours to the side and below are looked up, and
' their values are gathered through couleur_triangle and chiffrage using the shared fields
' couleur1/couleur and chiffre/chiffreg/chiffred/chiffreh. A successful drop opens a calculseul
' form that pairs each neighbour's value with this tile's own values under the sign chosen by
' operation, and raises compteurtriangle by one. A rejected colour or an overlap with a placed
' odd-suffixed tile sends the tile back and leaves the sub at once.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle56_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_3.MouseUpEvent
        ' Button 2 is the right button, which swaps this tile for triangle56_4. The rest of the
        ' handler does not run after a right release.
        If e.button = 2 Then
            triangle56_3.Visible = False
            triangle56_4.Visible = True
            triangle56_4.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only a left release clears _mouseDown. A release with any button other than 1 or 2
            ' also reaches the placement logic below, with the flag left unchanged.
            _mouseDown = False

        End If


        ' All nine flags are cleared on every release so that nothing from an earlier drop leaks
        ' into this one. For each attempt 1 to 3, trg, trd and trh record whether an anchor, a
        ' side neighbour and a lower neighbour were found.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the dropped tile's own values as the code pairs them. chiffre1g goes with a
        ' neighbour's d value, chiffre1d with a neighbour's g value, and chiffre1b with an h
        ' value.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1b = 4

        ' Attempt 1 looks up every name triangleN_2, _4 and _6 for N from 1 to 61, which is 183
        ' names, and scans all of Panel1's controls for each one. Only tiles with an even suffix
        ' can serve as anchors here.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A disabled tile counts as placed. Only tiles whose Top is more than one
                        ' tile height above socle1 can anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d"; the length 12 simply takes what
                            ' remains. couleur1 must be set before couleur_triangle is called,
                            ' because couleur is read after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()

                            ' The snap window requires the dropped tile to be within 10 px on both
                            ' axes of the slot 30 px to the right of ctrl. Example: ctrl at Left
                            ' 100, Top 200 and a release at Left 135, Top 195 give 135-130=5 and
                            ' 195-200=-5. Both are inside, so the tile snaps to Left 130, Top 200.
                            If triangle56_3.Top - ctrl.Top <= 10 And triangle56_3.Top - ctrl.Top >= -10 And triangle56_3.Left - (ctrl.Left + 30) <= 10 And triangle56_3.Left - (ctrl.Left + 30) >= -10 Then


                                ' The anchor's right-side colour must be 2 or 4. Any other value
                                ' rejects the drop, returns the tile to triangle56_2's spot and
                                ' shows no calculation.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage reads chiffre and leaves its result in chiffred.
                                    ' The result is copied to chiffre2d at once because later
                                    ' chiffrage calls overwrite the shared fields.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact offsets lets the neighbour tests below
                                    ' compare positions with plain equality.
                                    triangle56_3.Top = ctrl.Top
                                    triangle56_3.Left = ctrl.Left + 30

                                    ' Disabling the tile marks it as placed. Neighbour scans in
                                    ' later drops consider only disabled controls, so this step is
                                    ' what lets the tile act as an anchor for others.
                                    triangle56_3.Enabled = False
                                    trg1 = 1
                                Else


                                    triangle56_3.Top = triangle56_2.Top
                                    triangle56_3.Left = triangle56_2.Left

                                    ' Exit Sub skips the remaining scans, the calculseul form and
                                    ' the counter, so a rejected drop leaves no trace apart from
                                    ' the move back.
                                    Exit Sub

                                End If

                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' Once the tile sits right of its anchor, this looks for a second neighbour exactly 30 px
        ' further right at the same Top, read through that tile's left ("g") colour. Exact
        ' equality works because the tile was just snapped to the grid offsets.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2



                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                If triangle56_3.Left + 30 = ctrl2.Left And triangle56_3.Top = ctrl2.Top Then
                                    ' Any left colour from 1 to 4 is accepted. Any other value
                                    ' sends the tile back and re-enables it, undoing the disable
                                    ' set during the snap, so it can be dragged again.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg is saved as chiffre3g, which becomes row 2 of
                                        ' the calculation.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else


                                        triangle56_3.Top = triangle56_2.Top
                                        triangle56_3.Left = triangle56_2.Left


                                        triangle56_3.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' The lower neighbour must be exactly 53 px lower at the same Left, and its "h" colour
        ' must be 3 or 4. Example: a tile snapped at Top 200, Left 130 needs a placed tile at Top
        ' 253, Left 130.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                If triangle56_3.Top + 53 = ctrl3.Top And triangle56_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' The lower value goes into chiffre4h; attempt 2 writes
                                        ' the same field.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else

                                        triangle56_3.Top = triangle56_2.Top
                                        triangle56_3.Left = triangle56_2.Left
                                        triangle56_3.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If


        ' This overlap guard runs whatever attempt 1 found. If a disabled tile with suffix 1, 3 or
        ' 5 sits at exactly the tile's position, the drop is undone even after a successful snap.
        ' The name test excludes triangle56_3 itself, which is disabled once it has snapped.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle56_3.Top = ctrl4.Top And triangle56_3.Left = ctrl4.Left And ctrl4.Name <> "triangle56_3" Then

                                ' Enabled is restored so the tile can be picked up again. The sub
                                ' exits before the form code, so any values gathered so far are
                                ' discarded.
                                triangle56_3.Enabled = True

                                triangle56_3.Top = triangle56_2.Top
                                triangle56_3.Left = triangle56_2.Left

                                triangle56_3.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If
                Next
            Next
        Next

        ' One calculseul window is created per successful drop. Row 1 always holds the anchor
        ' pairing; rows 2 and 3 are filled only when trd1 or trh1 was set.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            ' Show is non-modal, so the handler goes on to fill the labels of a form that is
            ' already visible.
            calcul.Show()


            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":".
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is written first, so the difference shown is
                ' never negative. For example, chiffre2d 1 against chiffre1g 2 shows "2 - 1".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0,1), so 2*Rnd()+1 lies in [1,3) and Int gives 1 or 2
                ' with even odds. The result chooses which factor is written first.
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
                ' Division also puts the larger value first. For example, values 3 and 4 show "4 :
                ' 3".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"


            End If

            ' Row 2 pairs the right neighbour's chiffre3g with the tile's own chiffre1d and uses
            ' the same four sign rules as row 1.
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


            ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b and follows the same
            ' rules again.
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
            ' A row with no neighbour is filled with "/" and its answer box is disabled, so the
            ' form asks only for the rows that exist.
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
            ' The total box is disabled only when row 1 stands alone. With a second or third row
            ' present, a total is still expected.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the labels of each present row get nombrechiffre followed
            ' by " x" as a prefix; for example, nombrechiffre 3 gives "3 x". Rows that are absent
            ' keep their labels.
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

        If trg1 = 0 Then
            ' Attempt 2 runs only when attempt 1 found no anchor. The tile is tested against the
            ' slot 30 px to the left of each placed even-suffixed tile, using that tile's left
            ' ("g") colour.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' Example: ctrl at Left 100, Top 200 and a release at Left 62, Top
                                ' 208 give 62-70=-8 and 208-200=8. Both are inside, so the tile
                                ' snaps to Left 70, Top 200.
                                If triangle56_3.Top - ctrl.Top <= 10 And triangle56_3.Top - ctrl.Top >= -10 And triangle56_3.Left - (ctrl.Left - 30) <= 10 And triangle56_3.Left - (ctrl.Left - 30) >= -10 Then


                                    ' On this side any colour from 1 to 4 is accepted. Any other
                                    ' value sends the tile back without showing a form.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle56_3.Top = ctrl.Top
                                        triangle56_3.Left = ctrl.Left - 30

                                        triangle56_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only here in this handler, which
                                        ' records a placement on the left side of an anchor.
                                        gauche = 1
                                    Else


                                        triangle56_3.Top = triangle56_2.Top
                                        triangle56_3.Left = triangle56_2.Left

                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' With the tile now left of its anchor, the side neighbour is sought exactly 30 px
            ' further left and read through its right ("d") colour, which must be 2 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2



                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle56_3.Left - 30 = ctrl2.Left And triangle56_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffred is saved as chiffre3d, which becomes row 2
                                            ' of calcul2.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else


                                            triangle56_3.Top = triangle56_2.Top
                                            triangle56_3.Left = triangle56_2.Left


                                            triangle56_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' This lower-neighbour test is the same as in attempt 1: 53 px down, same Left, colour
            ' 3 or 4. Its result goes into the shared chiffre4h and into trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If triangle56_3.Top + 53 = ctrl3.Top And triangle56_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else


                                            triangle56_3.Top = triangle56_2.Top
                                            triangle56_3.Left = triangle56_2.Left


                                            triangle56_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The same overlap guard as in attempt 1 runs here, whether or not attempt 2 found an
            ' anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle56_3.Top = ctrl4.Top And triangle56_3.Left = ctrl4.Left And ctrl4.Name <> "triangle56_3" Then

                                    triangle56_3.Enabled = True
                                    triangle56_3.Top = triangle56_2.Top
                                    triangle56_3.Left = triangle56_2.Left

                                    triangle56_3.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                    Next
                Next
            Next

            ' The row pairings mirror attempt 1 with the sides swapped. Row 1 pairs the anchor's
            ' left value chiffre2g with chiffre1d, and row 2 pairs the left neighbour's chiffre3d
            ' with chiffre1g.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()


                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' As before, subtraction writes the larger value first.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' A fresh 1-or-2 draw decides the order of the factors in row 1.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If


                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"


                End If

                ' Row 2 is filled only if a left neighbour was found.
                If trd2 = 1 Then


                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d

                        End If
                        calcul2.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"


                    End If
                End If
                ' Row 3 is filled only if a lower neighbour was found, with chiffre4h paired
                ' against chiffre1b.
                If trh2 = 1 Then


                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h

                        End If
                        calcul2.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"

                    End If
                End If
                ' Missing rows are marked "/" and their answer boxes disabled, just as in the
                ' first form.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If


                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' The multiple prefix is applied only to rows that are present.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '---------------------------------------------------------------------------------------||||||||||||||||||||||||||||||||-----------------------------------------------------------------------------------------
        ' ICI ON A TERMINER QUAND ON MET LA PREMIERE FICHE A GAUCHE !!!!!!!!!!!!!!!
        ' DESORMAIS TOUT EST POSSIBLE  DROITE->GAUCHE QUE JE SOIT EN TRG1 ,TRG2 ou TRG3

        If trg1 = 0 And trg2 = 0 Then
            ' Attempt 3 runs only when neither side attempt found an anchor. It tries to place the
            ' tile directly above a placed even-suffixed tile, matched by that tile's lower ("h")
            ' colour.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' Adding 53 turns this into a test that the tile's Top is within
                                ' 10 px of ctrl.Top - 53. Example: ctrl at Top 300, Left 100 and a
                                ' release at Top 250, Left 104 give 3 and 4. Both are inside, so
                                ' the tile snaps to Top 247, Left 100.
                                If triangle56_3.Top - ctrl.Top + 53 <= 10 And triangle56_3.Top - ctrl.Top + 53 >= -10 And triangle56_3.Left - ctrl.Left <= 10 And triangle56_3.Left - ctrl.Left >= -10 Then


                                    ' The anchor's "h" colour must be 3 or 4, the same rule the
                                    ' lower-neighbour tests apply.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle56_3.Top = ctrl.Top - 53
                                        triangle56_3.Left = ctrl.Left

                                        triangle56_3.Enabled = False
                                        trg3 = 1
                                    Else


                                        triangle56_3.Top = triangle56_2.Top
                                        triangle56_3.Left = triangle56_2.Left

                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' The side neighbours of a tile placed above an anchor are sought in the same row. The
            ' left one is exactly 30 px left, with a "d" colour of 2 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2



                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle56_3.Left - 30 = ctrl2.Left And triangle56_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else


                                            triangle56_3.Top = triangle56_2.Top
                                            triangle56_3.Left = triangle56_2.Left


                                            triangle56_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' This test looks for a right neighbour exactly 30 px right, with a "g" colour of 1 to
            ' 4. It sets trd3, the same flag as the left-hand test.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()
                                    If triangle56_3.Left + 30 = ctrl3.Left And triangle56_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else


                                            triangle56_3.Top = triangle56_2.Top
                                            triangle56_3.Left = triangle56_2.Left


                                            triangle56_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard runs a third time, with the same effect as in the first two
            ' attempts.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle56_3.Top = ctrl4.Top And triangle56_3.Left = ctrl4.Left And ctrl4.Name <> "triangle56_3" Then

                                    triangle56_3.Enabled = True
                                    triangle56_3.Top = triangle56_2.Top
                                    triangle56_3.Left = triangle56_2.Left

                                    triangle56_3.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                    Next
                Next
            Next

            ' Row 1 of calcul3 pairs the anchor's lower value chiffre2h with chiffre1b.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()


                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If


                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"


                End If

                ' Row 2 pairs chiffre3d with chiffre1g whenever trd3 was set.
                If trd3 = 1 Then


                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d

                        End If
                        calcul3.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"


                    End If
                End If
                If trh3 = 1 Then


                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h

                        End If
                        calcul3.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"

                    End If
                End If
                ' Missing rows are marked "/" and their answer boxes disabled, as in the other two
                ' forms.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If


                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' The multiple prefix is applied only to rows that are present, as in the other
                ' forms.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If


        '-----------------------------------------------------------------------------------------||||||||||||||||||||||||||||||||----------------------------------------------
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter rises once per release that anchored the tile. Drops undone by a colour
            ' or overlap check leave the sub earlier and are never counted.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If


        ' ON RETOURNE A SA POSITION INITIALE LE TRIANGLE56_3 EN BAS A DROITE C4EST LE POINT D'ORIGIN



        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' This is reached only when no attempt anchored the tile and no Exit Sub ran, that is,
            ' after a release away from every placed tile. The tile goes back to triangle56_2's
            ' position.
            triangle56_3.Top = triangle56_2.Top 'triangle origine
            triangle56_3.Left = triangle56_2.Left 'triangle origine
        End If


    End Sub

End Class
