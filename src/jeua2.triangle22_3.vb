' Handles the release of triangle22_3 on Panel1. It tries to snap the piece against triangle
' pieces already placed, checks the colour of each touching side, and opens a calculseul window
' with one arithmetic row for each side that matched. Three placements are tried in order: right
' of a placed anchor, then left of one, then above one, and each later attempt runs only if no
' earlier one snapped. Each attempt finds an anchor within 10 pixels, looks for extra neighbours
' at exact offsets of 30 pixels across and 53 down, then cancels the drop if the spot is already
' occupied. Shared form fields carry state between the scans, the helpers couleur_triangle and
' chiffrage, the result window and the move counter.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
#End Region
    ''' <summary>
    ''' Any button code other than 2 runs the snapping logic below, and only code 1 also clears
    ''' _mouseDown.
    ''' </summary>
    Private Sub triangle22_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_3.MouseUpEvent


        ' Button 2 is the right button, and it shows triangle22_4 in place of triangle22_3. The
        ' handler leaves here, so the snap searches below do not run for triangle22_3.
        If e.button = 2 Then
            ' The right-button path leaves trg1, trg2 and trg3 untouched and does not change
            ' compteurtriangle.
            triangle22_3.Visible = False
            triangle22_4.Visible = True
            ' BringToFront draws triangle22_4 above any controls that overlap it in the panel.
            triangle22_4.BringToFront()
            Exit Sub
        End If


        If e.button = 1 Then
            ' Only a left release clears the drag flag, so a release with another button leaves
            ' _mouseDown as it was.
            _mouseDown = False
        End If

        ' Nine flags record what matched in each of the three attempts: trg marks the anchor snap,
        ' trd the side neighbour and trh the lower neighbour. They must start at 0 because later
        ' sections, the result rows and the final counter test all read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are triangle22_3's own fixed values for its left, right and bottom sides. Each
        ' result row pairs one of them with the value read from the neighbouring side it touches,
        ' for example chiffre1g with the anchor's right-side value in the first attempt.
        chiffre1g = 6
        chiffre1d = 5
        chiffre1b = 2
        '=================================TRIANGLE HAUT GAUCHE==================================================================================================================================================================================================================================


        For a = 1 To 61


            ' Only even suffixes (_2, _4, _6) are scanned as anchors and neighbours. The odd
            ' suffixes are checked only by the overlap guard further down.
            For b = 2 To 6 Step 2


                ' Example: a = 12 and b = 4 give "triangle12_4". The inner loop then compares that
                ' name with every control in Panel1, so a name with no control behind it just
                ' produces no match.
                triangle = "triangle" & CStr(a) & "_" & CStr(b)
                ' ctrl is used through late binding, which Option Strict Off allows, so Name,
                ' Enabled, Top and Left are resolved at run time. The same option lets the
                ' integers below be assigned to Text properties.
                For Each ctrl In Panel1.Controls


                    If ctrl.Name = triangle Then
                        ' A disabled piece counts as already placed. Only pieces whose Top is
                        ' above socle1.Top minus one triangle height can act as the anchor, while
                        ' the neighbour searches further down have no height limit.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then


                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_4" yields "coul12_4d". The last letter (d, g or h)
                            ' selects the side of that piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 has to be built before this call, and couleur is read right
                            ' after it, so this order must be kept in every scan.
                            couleur_triangle()


                            ' Tolerance window: triangle22_3 must be within 10 pixels vertically,
                            ' and within 10 pixels of the spot 30 pixels right of the anchor.
                            ' Example: an anchor at Left 200, Top 100 and a drop at Left 236, Top
                            ' 95 give differences of 6 and -5, so the piece snaps to Left 230, Top
                            ' 100.
                            If (triangle22_3.Top - ctrl.Top) <= 10 And (triangle22_3.Top - ctrl.Top) >= -10 And (triangle22_3.Left - (ctrl.Left + 30)) <= 10 And (triangle22_3.Left - (ctrl.Left + 30)) >= -10 Then
                                ' Here the anchor's right side passes with colour codes 1 or 4.
                                ' Any other code moves the piece back to triangle22_2's position
                                ' and ends the handler, so no window opens and the counter does
                                ' not change.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre names the same side key before chiffrage runs. Its
                                    ' result is then read from chiffred and kept in chiffre2d for
                                    ' the first result row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping makes the position exact, which the neighbour
                                    ' searches need because they compare with = rather than a
                                    ' tolerance. Disabling the piece marks it as placed for any
                                    ' later scan.
                                    triangle22_3.Top = ctrl.Top
                                    triangle22_3.Left = ctrl.Left + 30
                                    triangle22_3.Enabled = False
                                    trg1 = 1

                                Else
                                    triangle22_3.Top = triangle22_2.Top
                                    triangle22_3.Left = triangle22_2.Left
                                    Exit Sub
                                End If
                            End If


                        End If
                    End If
                Next ctrl
            Next b
        Next a


        ' Runs only after an anchor snap. It looks for a placed piece exactly 30 pixels to the
        ' right of the snapped position, whose left side (key ending in g) must have colour 2 or
        ' 4.
        If trg1 = 1 Then
            For c = 1 To 61


                For d = 2 To 6 Step 2


                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                    For Each ctrl2 In Panel1.Controls


                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then


                                ' The same naming rule applies, for example "triangle7_2" gives
                                ' "coul7_2g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                ' Equality is exact: a neighbour that is even 1 pixel off is
                                ' ignored and simply produces no second row.
                                If (triangle22_3.Left + 30) = ctrl2.Left And triangle22_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second result row, and trd1 = 1
                                        ' turns that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatched neighbour cancels the whole placement. The
                                        ' piece is moved back and re-enabled, and because the
                                        ' handler exits, no window opens and the counter stays the
                                        ' same.
                                        triangle22_3.Top = triangle22_2.Top
                                        triangle22_3.Left = triangle22_2.Left
                                        triangle22_3.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' Same pattern for the side below: a placed piece at Top + 53 with the same Left, bottom
        ' key h, colour 3 or 4. It fills chiffre4h and the third row.
        If trg1 = 1 Then
            For f = 1 To 61


                For g = 2 To 6 Step 2


                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                    For Each ctrl3 In Panel1.Controls


                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()


                                ' Example: after a snap to Top 100, Left 230, the lower neighbour
                                ' must sit at exactly Top 153, Left 230.
                                If (triangle22_3.Top + 53) = ctrl3.Top And triangle22_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle22_3.Top = triangle22_2.Top
                                        triangle22_3.Left = triangle22_2.Left
                                        triangle22_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If
                    Next ctrl3
                Next g
            Next f


        End If

        ' Overlap guard: if a placed piece with an odd suffix already sits exactly on the chosen
        ' spot, the drop is undone. This scan runs whether or not a snap happened.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Panel1.Controls


                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle22_3 is itself among the names scanned (h = 22, i = 3), and
                            ' once snapped it is disabled at that very spot, so the name test
                            ' stops it from matching itself.
                            If triangle22_3.Top = ctrl4.Top And triangle22_3.Left = ctrl4.Left And ctrl4.Name <> "triangle22_3" Then


                                ' The piece is sent back to triangle22_2's position and enabled
                                ' again, so it can be dragged once more.
                                triangle22_3.Enabled = True
                                triangle22_3.Top = triangle22_2.Top
                                triangle22_3.Left = triangle22_2.Left
                                triangle22_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' Only an anchor snap opens a result window. A new calculseul instance is created each
        ' time, so every successful drop opens its own window.
        If trg1 = 1 Then

            Dim frame As New calculseul
            frame.Show()

            ' operation picks the sign for every row: 1 is +, 2 is -, 3 is x and 4 is :. For any
            ' other value, no branch here fills the row's numbers or sign.
            If (operation = 1) Then

                frame.chiffre1.Text = (chiffre2d)
                frame.chiffre2.Text = (chiffre1g)
                frame.signe1.Text = ("+")
            Else

                If (operation = 2) Then

                    ' For subtraction the larger value goes first. Example: chiffre2d = 3 and
                    ' chiffre1g = 6 give "6 - 3". Equal values take the Else branch, which gives
                    ' the same pair.
                    If chiffre2d > chiffre1g Then
                        frame.chiffre1.Text = (chiffre2d)
                        frame.chiffre2.Text = (chiffre1g)
                    Else
                        frame.chiffre1.Text = (chiffre1g)
                        frame.chiffre2.Text = (chiffre2d)
                    End If
                    frame.signe1.Text = ("-")
                End If

                If (operation = 3) Then
                    ' Randomize reseeds the generator. Rnd returns a value in [0, 1), so Int(2 *
                    ' Rnd() + 1) is 1 or 2, and each order of the two factors is about equally
                    ' likely.
                    VB.Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frame.chiffre1.Text = (chiffre2d)
                        frame.chiffre2.Text = (chiffre1g)
                    Else
                        frame.chiffre1.Text = (chiffre1g)
                        frame.chiffre2.Text = (chiffre2d)
                    End If
                    frame.signe1.Text = ("x")
                End If

                If (operation = 4) Then
                    ' Division also puts the larger value first, just as subtraction does.
                    If chiffre2d > chiffre1g Then
                        frame.chiffre1.Text = (chiffre2d)
                        frame.chiffre2.Text = (chiffre1g)
                    Else
                        frame.chiffre1.Text = (chiffre1g)
                        frame.chiffre2.Text = (chiffre2d)
                    End If
                    frame.signe1.Text = (":")
                End If
            End If

            ' The second row pairs the right neighbour's left-side value chiffre3g with
            ' triangle22_3's own right-side value chiffre1d.
            If trd1 = 1 Then

                If (operation = 1) Then
                    frame.chiffre3.Text = (chiffre3g)
                    frame.chiffre4.Text = (chiffre1d)
                    frame.signe2.Text = ("+")
                Else

                    If (operation = 2) Then

                        If chiffre3g > chiffre1d Then
                            frame.chiffre3.Text = (chiffre3g)
                            frame.chiffre4.Text = (chiffre1d)
                        Else
                            frame.chiffre3.Text = (chiffre1d)
                            frame.chiffre4.Text = (chiffre3g)
                        End If
                        frame.signe2.Text = ("-")
                    End If

                    If (operation = 3) Then
                        VB.Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frame.chiffre3.Text = (chiffre3g)
                            frame.chiffre4.Text = (chiffre1d)
                        Else
                            frame.chiffre3.Text = (chiffre1d)
                            frame.chiffre4.Text = (chiffre3g)
                        End If
                        frame.signe2.Text = ("x")
                    End If

                    If (operation = 4) Then
                        If chiffre3g > chiffre1d Then
                            frame.chiffre3.Text = (chiffre3g)
                            frame.chiffre4.Text = (chiffre1d)
                        Else
                            frame.chiffre3.Text = (chiffre1d)
                            frame.chiffre4.Text = (chiffre3g)
                        End If
                        frame.signe2.Text = (":")
                    End If
                End If
            End If
            ' The third row pairs the lower neighbour's value chiffre4h with the own bottom value
            ' chiffre1b.
            If trh1 = 1 Then
                If (operation = 1) Then
                    frame.chiffre5.Text = (chiffre4h)
                    frame.chiffre6.Text = (chiffre1b)
                    frame.signe3.Text = ("+")
                Else
                    If (operation = 2) Then

                        If chiffre4h > chiffre1b Then
                            frame.chiffre5.Text = (chiffre4h)
                            frame.chiffre6.Text = (chiffre1b)
                        Else
                            frame.chiffre5.Text = (chiffre1b)
                            frame.chiffre6.Text = (chiffre4h)
                        End If
                        frame.signe3.Text = ("-")
                    End If

                    If (operation = 3) Then
                        VB.Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frame.chiffre5.Text = (chiffre4h)
                            frame.chiffre6.Text = (chiffre1b)
                        Else
                            frame.chiffre5.Text = (chiffre1b)
                            frame.chiffre6.Text = (chiffre4h)
                        End If
                        frame.signe3.Text = ("x")
                    End If

                    If (operation = 4) Then
                        If chiffre4h > chiffre1b Then
                            frame.chiffre5.Text = (chiffre4h)
                            frame.chiffre6.Text = (chiffre1b)
                        Else
                            frame.chiffre5.Text = (chiffre1b)
                            frame.chiffre6.Text = (chiffre4h)
                        End If
                        frame.signe3.Text = (":")
                    End If
                End If

            End If
            ' A row with no matched neighbour shows "/" in its numbers and result, and its result
            ' box is disabled.
            If trd1 = 0 Then
                frame.chiffre3.Text = ("/")
                frame.chiffre4.Text = ("/")
                frame.resultat2.Text = ("/")
                frame.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                frame.chiffre5.Text = ("/")
                frame.chiffre6.Text = ("/")
                frame.resultat3.Text = ("/")
                frame.resultat3.Enabled = False
            End If
            ' When both extra rows are missing, the total box is disabled too, leaving only the
            ' first row to answer.
            If trd1 = 0 And trh1 = 0 Then
                frame.total.Text = ("/")
                frame.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's m labels get nombrechiffre followed by
            ' " x". Rows that show "/" keep their labels as they were.
            If chiffremultiple = 1 Then
                frame.m1.Text = (nombrechiffre & " x")
                frame.m2.Text = (nombrechiffre & " x")


                If trd1 = 1 Then
                    frame.m3.Text = (nombrechiffre & " x")
                    frame.m4.Text = (nombrechiffre & " x")
                End If


                If trh1 = 1 Then
                    frame.m5.Text = (nombrechiffre & " x")
                    frame.m6.Text = (nombrechiffre & " x")
                End If
            End If

        End If


        '=================================TRIANGLE HAUT DROIT==================================================================================================================================================================================================================================


        If trg1 = 0 Then
            ' Second attempt, reached only when the right-side snap did not happen. The scan and
            ' height limit are the same, but the anchor's key ends in g and the target spot is 30
            ' pixels left of the anchor.
            For a = 1 To 61


                For b = 2 To 6 Step 2


                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' Example: an anchor at Left 200, Top 100 and a drop at Left 165,
                                ' Top 108 are within 10 pixels of Left 170, Top 100, so the piece
                                ' snaps there.
                                If (triangle22_3.Top - ctrl.Top) <= 10 And (triangle22_3.Top - ctrl.Top) >= -10 And (triangle22_3.Left - (ctrl.Left - 30)) <= 10 And (triangle22_3.Left - (ctrl.Left - 30)) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the anchor's left-side value for the
                                        ' first row. gauche is set to 1 on this path and on no
                                        ' other path of this handler.
                                        chiffre2g = chiffreg
                                        triangle22_3.Top = ctrl.Top
                                        triangle22_3.Left = ctrl.Left - 30
                                        triangle22_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else

                                        triangle22_3.Top = triangle22_2.Top
                                        triangle22_3.Left = triangle22_2.Left
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' With the anchor now on the right, the extra neighbour is sought 30 pixels to the
            ' left. Its right side (key d) needs colour 1 or 4 and fills chiffre3d.
            If (trg2 = 1) Then


                For c = 1 To 61


                    For d = 2 To 6 Step 2


                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If (triangle22_3.Left - 30) = ctrl2.Left And triangle22_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle22_3.Top = triangle22_2.Top
                                            triangle22_3.Left = triangle22_2.Left
                                            triangle22_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' The lower-neighbour test is the same as in the first attempt. It again fills
            ' chiffre4h, with the third row flagged by trh2.
            If (trg2 = 1) Then


                For f = 1 To 61


                    For g = 2 To 6 Step 2


                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()


                                    If (triangle22_3.Top + 53) = ctrl3.Top And triangle22_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle22_3.Top = triangle22_2.Top
                                            triangle22_3.Left = triangle22_2.Left
                                            triangle22_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f


            End If

            ' Same overlap guard as before, now checking the spot chosen by the left-side snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle22_3.Top = ctrl4.Top And triangle22_3.Left = ctrl4.Left And ctrl4.Name <> "triangle22_3" Then
                                    triangle22_3.Enabled = True
                                    triangle22_3.Top = triangle22_2.Top
                                    triangle22_3.Left = triangle22_2.Left
                                    triangle22_3.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' In this window the first row pairs the anchor's chiffre2g with the own right-side
            ' value chiffre1d, and the second row pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then

                Dim frame2 As New calculseul
                frame2.Show()

                If (operation = 1) Then

                    frame2.chiffre1.Text = (chiffre2g)
                    frame2.chiffre2.Text = (chiffre1d)
                    frame2.signe1.Text = ("+")
                Else

                    If (operation = 2) Then

                        ' Example: chiffre2g = 8 with chiffre1d = 5 gives "8 - 5". If chiffre2g
                        ' were 2, the row would read "5 - 2".
                        If chiffre2g > chiffre1d Then
                            frame2.chiffre1.Text = (chiffre2g)
                            frame2.chiffre2.Text = (chiffre1d)
                        Else
                            frame2.chiffre1.Text = (chiffre1d)
                            frame2.chiffre2.Text = (chiffre2g)
                        End If
                        frame2.signe1.Text = ("-")
                    End If

                    If (operation = 3) Then
                        VB.Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frame2.chiffre1.Text = (chiffre2g)
                            frame2.chiffre2.Text = (chiffre1d)
                        Else
                            frame2.chiffre1.Text = (chiffre1d)
                            frame2.chiffre2.Text = (chiffre2g)
                        End If
                        frame2.signe1.Text = ("x")
                    End If

                    If (operation = 4) Then
                        If chiffre2g > chiffre1d Then
                            frame2.chiffre1.Text = (chiffre2g)
                            frame2.chiffre2.Text = (chiffre1d)
                        Else
                            frame2.chiffre1.Text = (chiffre1d)
                            frame2.chiffre2.Text = (chiffre2g)
                        End If
                        frame2.signe1.Text = (":")


                    End If
                End If
                If trd2 = 1 Then
                    If (operation = 1) Then
                        frame2.chiffre3.Text = (chiffre3d)
                        frame2.chiffre4.Text = (chiffre1g)
                        frame2.signe2.Text = ("+")
                    Else
                        If (operation = 2) Then

                            If chiffre3d > chiffre1g Then
                                frame2.chiffre3.Text = (chiffre3d)
                                frame2.chiffre4.Text = (chiffre1g)
                            Else
                                frame2.chiffre3.Text = (chiffre1g)
                                frame2.chiffre4.Text = (chiffre3d)
                            End If
                            frame2.signe2.Text = ("-")
                        End If

                        If (operation = 3) Then
                            VB.Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                frame2.chiffre3.Text = (chiffre3d)
                                frame2.chiffre4.Text = (chiffre1g)
                            Else
                                frame2.chiffre3.Text = (chiffre1g)
                                frame2.chiffre4.Text = (chiffre3d)
                            End If
                            frame2.signe2.Text = ("x")
                        End If

                        If (operation = 4) Then
                            If chiffre3d > chiffre1g Then
                                frame2.chiffre3.Text = (chiffre3d)
                                frame2.chiffre4.Text = (chiffre1g)
                            Else
                                frame2.chiffre3.Text = (chiffre1g)
                                frame2.chiffre4.Text = (chiffre3d)
                            End If
                            frame2.signe2.Text = (":")
                        End If
                    End If
                End If
                If trh2 = 1 Then

                    If (operation = 1) Then
                        frame2.chiffre5.Text = (chiffre4h)
                        frame2.chiffre6.Text = (chiffre1b)
                        frame2.signe3.Text = ("+")
                    Else
                        If (operation = 2) Then

                            If chiffre4h > chiffre1b Then
                                frame2.chiffre5.Text = (chiffre4h)
                                frame2.chiffre6.Text = (chiffre1b)
                            Else
                                frame2.chiffre5.Text = (chiffre1b)
                                frame2.chiffre6.Text = (chiffre4h)
                            End If
                            frame2.signe3.Text = ("-")
                        End If

                        If (operation = 3) Then
                            VB.Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                frame2.chiffre5.Text = (chiffre4h)
                                frame2.chiffre6.Text = (chiffre1b)
                            Else
                                frame2.chiffre5.Text = (chiffre1b)
                                frame2.chiffre6.Text = (chiffre4h)
                            End If
                            frame2.signe3.Text = ("x")
                        End If

                        If (operation = 4) Then
                            If chiffre4h > chiffre1b Then
                                frame2.chiffre5.Text = (chiffre4h)
                                frame2.chiffre6.Text = (chiffre1b)
                            Else
                                frame2.chiffre5.Text = (chiffre1b)
                                frame2.chiffre6.Text = (chiffre4h)
                            End If
                            frame2.signe3.Text = (":")
                        End If
                    End If

                End If
                ' Unmatched rows are blanked with "/" and disabled here too, using the trd2 and
                ' trh2 flags from this attempt.
                If trd2 = 0 Then
                    frame2.chiffre3.Text = ("/")
                    frame2.chiffre4.Text = ("/")
                    frame2.resultat2.Text = ("/")
                    frame2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    frame2.chiffre5.Text = ("/")
                    frame2.chiffre6.Text = ("/")
                    frame2.resultat3.Text = ("/")
                    frame2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    frame2.total.Text = ("/")
                    frame2.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as in the first window.
                If chiffremultiple = 1 Then
                    frame2.m1.Text = (nombrechiffre & " x")
                    frame2.m2.Text = (nombrechiffre & " x")

                    If trd2 = 1 Then
                        frame2.m3.Text = (nombrechiffre & " x")
                        frame2.m4.Text = (nombrechiffre & " x")
                    End If
                    If trh2 = 1 Then
                        frame2.m5.Text = (nombrechiffre & " x")
                        frame2.m6.Text = (nombrechiffre & " x")
                    End If
                End If

            End If

        End If

        ''=================================TRIANGLE BAS GAUCHE==================================================================================================================================================================================================================================


        If trg1 = 0 And trg2 = 0 Then
            ' Third attempt, reached only when neither side snap happened. triangle22_3 goes 53
            ' pixels above a placed anchor, which is tested through its h key with colour 3 or 4.
            For a = 1 To 61


                For b = 2 To 6 Step 2


                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' The +53 term centres the window on the spot 53 pixels above the
                                ' anchor. Example: an anchor at Top 300, Left 200 and a drop at
                                ' Top 242, Left 205 give 242 - 300 + 53 = -5 and 5, so the piece
                                ' snaps to Top 247, Left 200.
                                If (triangle22_3.Top - ctrl.Top + 53) <= 10 And (triangle22_3.Top - ctrl.Top + 53) >= -10 And (triangle22_3.Left - ctrl.Left) <= 10 And (triangle22_3.Left - ctrl.Left) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle22_3.Top = ctrl.Top - 53
                                        triangle22_3.Left = ctrl.Left
                                        triangle22_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle22_3.Top = triangle22_2.Top
                                        triangle22_3.Left = triangle22_2.Left
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' A piece exactly 30 pixels to the left, with key d and colour 1 or 4, fills chiffre3d
            ' and sets trd3.
            If trg3 = 1 Then


                For c = 1 To 61


                    For d = 2 To 6 Step 2


                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If (triangle22_3.Left - 30) = ctrl2.Left And triangle22_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle22_3.Top = triangle22_2.Top
                                            triangle22_3.Left = triangle22_2.Left
                                            triangle22_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' A piece exactly 30 pixels to the right is tested with key g and colour 2 or 4. A
            ' colour mismatch there also cancels the placement.
            If trg3 = 1 Then


                For f = 1 To 61


                    For g = 2 To 6 Step 2


                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    If (triangle22_3.Left + 30) = ctrl3.Left And triangle22_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle22_3.Top = triangle22_2.Top
                                            triangle22_3.Left = triangle22_2.Left
                                            triangle22_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f


            End If


            ' Overlap guard for the spot chosen by the upward snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle22_3.Top = ctrl4.Top And triangle22_3.Left = ctrl4.Left And ctrl4.Name <> "triangle22_3" Then


                                    triangle22_3.Enabled = True
                                    triangle22_3.Top = triangle22_2.Top
                                    triangle22_3.Left = triangle22_2.Left
                                    triangle22_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' The first row pairs the anchor's value chiffre2h with the own bottom value
            ' chiffre1b. The second row, when trd3 is 1, pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then

                Dim frame3 As New calculseul
                frame3.Show()


                If (operation = 1) Then

                    frame3.chiffre1.Text = (chiffre2h)
                    frame3.chiffre2.Text = (chiffre1b)
                    frame3.signe1.Text = ("+")
                Else

                    If (operation = 2) Then

                        ' Example: chiffre2h = 4 with chiffre1b = 2 gives "4 - 2".
                        If chiffre2h > chiffre1b Then
                            frame3.chiffre1.Text = (chiffre2h)
                            frame3.chiffre2.Text = (chiffre1b)
                        Else
                            frame3.chiffre1.Text = (chiffre1b)
                            frame3.chiffre2.Text = (chiffre2h)
                        End If
                        frame3.signe1.Text = ("-")
                    End If

                    If (operation = 3) Then
                        VB.Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frame3.chiffre1.Text = (chiffre2h)
                            frame3.chiffre2.Text = (chiffre1b)
                        Else
                            frame3.chiffre1.Text = (chiffre1b)
                            frame3.chiffre2.Text = (chiffre2h)
                        End If
                        frame3.signe1.Text = ("x")
                    End If

                    If (operation = 4) Then
                        If chiffre2h > chiffre1b Then
                            frame3.chiffre1.Text = (chiffre2h)
                            frame3.chiffre2.Text = (chiffre1b)
                        Else
                            frame3.chiffre1.Text = (chiffre1b)
                            frame3.chiffre2.Text = (chiffre2h)


                        End If
                        frame3.signe1.Text = (":")
                    End If
                End If
                If trd3 = 1 Then

                    If (operation = 1) Then
                        frame3.chiffre3.Text = (chiffre3d)
                        frame3.chiffre4.Text = (chiffre1g)
                        frame3.signe2.Text = ("+")
                    Else
                        If (operation = 2) Then

                            If chiffre3d > chiffre1g Then
                                frame3.chiffre3.Text = (chiffre3d)
                                frame3.chiffre4.Text = (chiffre1g)
                            Else
                                frame3.chiffre3.Text = (chiffre1g)
                                frame3.chiffre4.Text = (chiffre3d)
                            End If
                            frame3.signe2.Text = ("-")
                        End If

                        If (operation = 3) Then
                            VB.Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                frame3.chiffre3.Text = (chiffre3d)
                                frame3.chiffre4.Text = (chiffre1g)
                            Else
                                frame3.chiffre3.Text = (chiffre1g)
                                frame3.chiffre4.Text = (chiffre3d)
                            End If
                            frame3.signe2.Text = ("x")
                        End If

                        If (operation = 4) Then
                            If chiffre3d > chiffre1g Then
                                frame3.chiffre3.Text = (chiffre3d)
                                frame3.chiffre4.Text = (chiffre1g)
                            Else
                                frame3.chiffre3.Text = (chiffre1g)
                                frame3.chiffre4.Text = (chiffre3d)
                            End If
                            frame3.signe2.Text = (":")
                        End If
                    End If

                End If
                If trh3 = 1 Then


                    If (operation = 1) Then
                        frame3.chiffre5.Text = (chiffre4h)
                        frame3.chiffre6.Text = (chiffre1b)
                        frame3.signe3.Text = ("+")
                    Else
                        If (operation = 2) Then

                            If chiffre4h > chiffre1b Then
                                frame3.chiffre5.Text = (chiffre4h)
                                frame3.chiffre6.Text = (chiffre1b)
                            Else
                                frame3.chiffre5.Text = (chiffre1b)
                                frame3.chiffre6.Text = (chiffre4h)
                            End If
                            frame3.signe3.Text = ("-")
                        End If

                        If (operation = 3) Then
                            VB.Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                frame3.chiffre5.Text = (chiffre4h)
                                frame3.chiffre6.Text = (chiffre1b)
                            Else
                                frame3.chiffre5.Text = (chiffre1b)
                                frame3.chiffre6.Text = (chiffre4h)
                            End If
                            frame3.signe3.Text = ("x")
                        End If

                        If (operation = 4) Then
                            If chiffre4h > chiffre1b Then
                                frame3.chiffre5.Text = (chiffre4h)
                                frame3.chiffre6.Text = (chiffre1b)
                            Else
                                frame3.chiffre5.Text = (chiffre1b)
                                frame3.chiffre6.Text = (chiffre4h)
                            End If
                            frame3.signe3.Text = (":")
                        End If
                    End If

                End If
                ' Rows without a match are blanked and disabled, and so is the total when both
                ' extra rows are empty.
                If trd3 = 0 Then
                    frame3.chiffre3.Text = ("/")
                    frame3.chiffre4.Text = ("/")
                    frame3.resultat2.Text = ("/")
                    frame3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    frame3.chiffre5.Text = ("/")
                    frame3.chiffre6.Text = ("/")
                    frame3.resultat3.Text = ("/")
                    frame3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    frame3.total.Text = ("/")
                    frame3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    frame3.m1.Text = (nombrechiffre & " x")
                    frame3.m2.Text = (nombrechiffre & " x")

                    If trd3 = 1 Then
                        frame3.m3.Text = (nombrechiffre & " x")
                        frame3.m4.Text = (nombrechiffre & " x")
                    End If
                    If trh3 = 1 Then
                        frame3.m5.Text = (nombrechiffre & " x")
                        frame3.m6.Text = (nombrechiffre & " x")
                    End If

                End If
            End If

        End If

        ' A snap in any of the three attempts adds one to compteurtriangle and shows it in
        ' compteur. Paths that exit early never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CStr(compteurtriangle)
        End If
        ' If no anchor was found, the piece returns to triangle22_2's position. This handler
        ' disables it only when it also sets a trg flag, so here it is left enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle22_3.Top = triangle22_2.Top
            triangle22_3.Left = triangle22_2.Left
        End If

    End Sub


End Class
