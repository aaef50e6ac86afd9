' Handles the release of the draggable piece triangle2_1 and tries to dock it against a piece
' already placed in Panel1; a right-button release instead swaps it for triangle2_2. Docking is
' tried in a fixed order: first to the right of a placed piece, then to its left, then above it.
' Each later attempt runs only when the earlier ones found no anchor. Each attempt reads colours
' through couleur_triangle and numbers through chiffrage, which share state with this handler
' (couleur1 and couleur, chiffre with chiffred, chiffreg and chiffreh). It then checks exact
' neighbours on the free sides and below, and rejects an exact overlap. A successful dock opens a
' calculseul form with one to three operand pairs for the arithmetic chosen by operation, starts
' Timer2 and bumps compteurtriangle; a colour mismatch or overlap sends the piece back to
' triangle2_2's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every outcome ends in one of three states. The piece is docked and disabled with a
    ''' calculseul form shown, or it is sent back to triangle2_2's Top and Left, or (after the right
    ''' button) it is hidden behind triangle2_2. The early Exit Sub paths skip the form and the
    ''' counter, so a rejected drop never counts.
    ''' </summary>
    Private Sub triangle2_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_1.MouseUpEvent
        ' Button value 2 is the right button. It only swaps visibility and leaves position, flags
        ' and counter untouched, so no docking logic runs for it.
        If e.button = 2 Then
            triangle2_1.Visible = False
            triangle2_2.Visible = True
            triangle2_2.BringToFront()
            Exit Sub
        End If

        ' Button 1 ends the drag. The snap logic below runs for any button but the right one.
        If e.button = 1 Then _mouseDown = False

        ' These nine flags are not local to the handler. They must be cleared on every release, or
        ' a dock from an earlier drop would make this drop open a form or bump the counter. The
        ' letter marks the anchor side (g, d, h) and the digit marks which of the three branches
        ' set it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers carried by this piece on its three edges. Each is paired with the matching
        ' number read from a neighbour when the calculseul rows are filled in, for example
        ' chiffre1g against the anchor's d number.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1b = 5

        ' Builds every name of the form triangle{a}_{b} with a from 1 to 61 and b in 2, 4, 6,
        ' which is 183 names, and searches Panel1.Controls for each. triangle2_1 itself has suffix
        ' 1, so it can never be its own anchor in this scan.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is one that has already been docked, since this
                        ' handler disables pieces when they snap. Pieces whose Top is not more
                        ' than one triangle1_1 height above socle1's Top are not used as anchors
                        ' for this first snap, although the exact-neighbour scans below do not
                        ' apply that limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the numeric suffix, so "triangle5_4" gives "coul5_4d".
                            ' couleur_triangle is called after couleur1 is set and couleur is read
                            ' after it returns, so that order must be kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' A tolerance of 10 pixels on both axes around the spot 30 pixels
                            ' right of the anchor. For example, an anchor at Left 100, Top 200
                            ' accepts triangle2_1 at Left 120 to 140 and Top 190 to 210.
                            If triangle2_1.Top - ctrl.Top <= 10 And triangle2_1.Top - ctrl.Top >= -10 And triangle2_1.Left - (ctrl.Left + 30) <= 10 And triangle2_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only colour codes 3 or 4 on the anchor's d edge accept this
                                ' piece. Any other code rejects the drop at once, even if a later
                                ' anchor in the scan would have matched.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffrage takes its key from chiffre and leaves the d-edge
                                    ' number in chiffred. It is copied straight away because later
                                    ' chiffrage calls overwrite chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset is what lets the neighbour and
                                    ' overlap scans below compare positions with plain equality
                                    ' instead of a tolerance.
                                    triangle2_1.Top = ctrl.Top
                                    triangle2_1.Left = ctrl.Left + 30

                                    ' Disabling marks the piece as docked, the same state the
                                    ' scans test on other pieces. Because of it, the overlap scan
                                    ' has to exclude triangle2_1 by name, since a docked
                                    ' triangle2_1 would otherwise match its own position.
                                    triangle2_1.Enabled = False
                                    trg1 = 1
                                Else

                                    ' A colour mismatch sends the piece back to triangle2_2's
                                    ' position and leaves. The piece was not disabled yet, so it
                                    ' stays draggable, and trg1 stays 0 so nothing is counted.
                                    triangle2_1.Top = triangle2_2.Top
                                    triangle2_1.Left = triangle2_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A second pass, run only after a dock. It looks for a docked piece exactly 30 pixels
        ' further right at the same Top, which would touch the other slanted edge of triangle2_1.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality works here because triangle2_1 was just snapped.
                                ' For example, triangle2_1 at Left 130, Top 200 matches a piece at
                                ' Left 160, Top 200.
                                If triangle2_1.Left + 30 = ctrl2.Left And triangle2_1.Top = ctrl2.Top Then

                                    ' The neighbour's g edge must carry colour 2 or 4. A mismatch
                                    ' undoes the whole dock, including re-enabling the piece that
                                    ' was disabled when it snapped.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        chiffre3g = chiffreg

                                        ' trd1 switches on the second row of the calculation form,
                                        ' pairing chiffre3g with chiffre1d.
                                        trd1 = 1
                                    Else

                                        triangle2_1.Top = triangle2_2.Top
                                        triangle2_1.Left = triangle2_2.Left

                                        triangle2_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' A third pass for a docked piece directly below, 53 pixels lower at the same Left,
        ' checked against its h edge.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' For example, triangle2_1 at Top 200, Left 130 matches a piece at
                                ' Top 253, Left 130.
                                If triangle2_1.Top + 53 = ctrl3.Top And triangle2_1.Left = ctrl3.Left Then

                                    ' The h edge accepts colour 1 or 4. On a mismatch the piece
                                    ' returns to triangle2_2's spot and is re-enabled, as in the
                                    ' side check.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()

                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else

                                        triangle2_1.Top = triangle2_2.Top
                                        triangle2_1.Left = triangle2_2.Left

                                        triangle2_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' An overlap check over the odd suffixes 1, 3 and 5, which the anchor scans skip. It runs
        ' whether or not a dock happened, and any docked piece at exactly the same Top and Left
        ' sends triangle2_1 back.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test is needed because triangle2_1 (suffix 1) is itself in
                            ' this name set and, once docked, is disabled and sits at its own
                            ' position.
                            If triangle2_1.Top = ctrl4.Top And triangle2_1.Left = ctrl4.Left And ctrl4.Name <> "triangle2_1" Then

                                triangle2_1.Enabled = True
                                triangle2_1.Top = triangle2_2.Top
                                triangle2_1.Left = triangle2_2.Left
                                triangle2_1.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only a successful first-branch dock reaches here. A new calculseul instance is created
        ' and shown on every dock, and Timer2 and valide are set before its fields are filled.
        If trg1 = 1 Then
            Dim calculg As New calculseul
            calculg.Show()
            Timer2.Enabled = True

            valide.Text = "1"

            ' The operation codes are 1 add, 2 subtract with the larger operand first, 3 multiply
            ' with a random operand order, and 4 divide with the larger operand first.
            If operation = 1 Then
                calculg.chiffre1.Text = chiffre2d
                calculg.chiffre2.Text = chiffre1g
                calculg.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Keeps the larger number first. For example, chiffre2d = 3 against chiffre1g = 8
                ' shows 8 - 3.
                If chiffre2d > chiffre1g Then
                    calculg.chiffre1.Text = chiffre2d
                    calculg.chiffre2.Text = chiffre1g
                Else
                    calculg.chiffre1.Text = chiffre1g
                    calculg.chiffre2.Text = chiffre2d
                End If
                calculg.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds Rnd, and Rnd returns values in [0, 1), so Int(2 * Rnd() + 1)
                ' is 1 or 2. For example, Rnd 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    calculg.chiffre1.Text = chiffre2d
                    calculg.chiffre2.Text = chiffre1g
                Else
                    calculg.chiffre1.Text = chiffre1g
                    calculg.chiffre2.Text = chiffre2d
                End If
                calculg.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculg.chiffre1.Text = chiffre2d
                    calculg.chiffre2.Text = chiffre1g
                Else
                    calculg.chiffre1.Text = chiffre1g
                    calculg.chiffre2.Text = chiffre2d
                End If
                calculg.signe1.Text = ":"
            End If

            ' The second row appears only when the right-hand neighbour was found, and uses the
            ' same four operation rules on chiffre3g and chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculg.chiffre3.Text = chiffre3g
                    calculg.chiffre4.Text = chiffre1d
                    calculg.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculg.chiffre3.Text = chiffre3g
                        calculg.chiffre4.Text = chiffre1d
                    Else
                        calculg.chiffre3.Text = chiffre1d
                        calculg.chiffre4.Text = chiffre3g
                    End If
                    calculg.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculg.chiffre3.Text = chiffre3g
                        calculg.chiffre4.Text = chiffre1d
                    Else
                        calculg.chiffre3.Text = chiffre1d
                        calculg.chiffre4.Text = chiffre3g
                    End If
                    calculg.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculg.chiffre3.Text = chiffre3g
                        calculg.chiffre4.Text = chiffre1d
                    Else
                        calculg.chiffre3.Text = chiffre1d
                        calculg.chiffre4.Text = chiffre3g
                    End If
                    calculg.signe2.Text = ":"
                End If
            End If

            ' The third row uses the number read from the piece below against this piece's bottom
            ' number chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculg.chiffre5.Text = chiffre4h
                    calculg.chiffre6.Text = chiffre1b
                    calculg.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculg.chiffre5.Text = chiffre4h
                        calculg.chiffre6.Text = chiffre1b
                    Else
                        calculg.chiffre5.Text = chiffre1b
                        calculg.chiffre6.Text = chiffre4h
                    End If
                    calculg.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculg.chiffre5.Text = chiffre4h
                        calculg.chiffre6.Text = chiffre1b
                    Else
                        calculg.chiffre5.Text = chiffre1b
                        calculg.chiffre6.Text = chiffre4h
                    End If
                    calculg.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculg.chiffre5.Text = chiffre4h
                        calculg.chiffre6.Text = chiffre1b
                    Else
                        calculg.chiffre5.Text = chiffre1b
                        calculg.chiffre6.Text = chiffre4h
                    End If
                    calculg.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows "/" in all its fields, and its answer box is disabled
            ' so it cannot be filled.
            If trd1 = 0 Then
                calculg.chiffre3.Text = "/"
                calculg.chiffre4.Text = "/"
                calculg.resultat2.Text = "/"
                calculg.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculg.chiffre5.Text = "/"
                calculg.chiffre6.Text = "/"
                calculg.resultat3.Text = "/"
                calculg.resultat3.Enabled = False
            End If
            ' With only the first row in use, the total box is also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculg.total.Text = "/"
                calculg.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the Text of m1 and m2, and of m3 to m6 for rows that are
            ' in use, gets nombrechiffre followed by " x".
            If chiffremultiple = 1 Then
                calculg.m1.Text = nombrechiffre & " x"
                calculg.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculg.m3.Text = nombrechiffre & " x"
                    calculg.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculg.m5.Text = nombrechiffre & " x"
                    calculg.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The second branch runs only when no anchor was found to the left. It tries to dock
        ' triangle2_1 to the left of a placed piece, 30 pixels before the anchor's Left, matching
        ' the anchor's g edge instead of its d edge.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' For example, an anchor at Left 100, Top 200 accepts triangle2_1
                                ' at Left 60 to 80 and Top 190 to 210, and snaps it to Left 70.
                                If triangle2_1.Top - ctrl.Top <= 10 And triangle2_1.Top - ctrl.Top >= -10 And triangle2_1.Left - (ctrl.Left - 30) <= 10 And triangle2_1.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Colour 2 or 4 on the anchor's g edge is required. A mismatch
                                    ' sends the piece back without disabling it.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle2_1.Top = ctrl.Top
                                        triangle2_1.Left = ctrl.Left - 30

                                        triangle2_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not cleared
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else

                                        triangle2_1.Top = triangle2_2.Top
                                        triangle2_1.Left = triangle2_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a docked piece exactly 30 pixels further left, touching the other side,
            ' and checks its d edge for colour 3 or 4.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' For example, triangle2_1 snapped to Left 70, Top 200 matches
                                    ' a piece at Left 40, Top 200.
                                    If triangle2_1.Left - 30 = ctrl2.Left And triangle2_1.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else

                                            triangle2_1.Top = triangle2_2.Top
                                            triangle2_1.Left = triangle2_2.Left

                                            triangle2_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same below-check as in the first branch: a docked piece at Top + 53 and the same
            ' Left, with colour 1 or 4 on its h edge.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle2_1.Top + 53 = ctrl3.Top And triangle2_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()

                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else

                                            triangle2_1.Top = triangle2_2.Top
                                            triangle2_1.Left = triangle2_2.Left

                                            triangle2_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same exact-overlap rejection as in the first branch, applied after the left
            ' dock.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_1.Top = ctrl4.Top And triangle2_1.Left = ctrl4.Left And ctrl4.Name <> "triangle2_1" Then

                                    triangle2_1.Enabled = True
                                    triangle2_1.Top = triangle2_2.Top
                                    triangle2_1.Left = triangle2_2.Left
                                    triangle2_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form rows here pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4h with chiffre1b, using the same operation rules as the first branch.
            If trg2 = 1 Then

                Dim calculd As New calculseul
                calculd.Show()
                Timer2.Enabled = True

                valide.Text = "1"

                If operation = 1 Then
                    calculd.chiffre1.Text = chiffre2g
                    calculd.chiffre2.Text = chiffre1d
                    calculd.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculd.chiffre1.Text = chiffre2g
                        calculd.chiffre2.Text = chiffre1d
                    Else
                        calculd.chiffre1.Text = chiffre1d
                        calculd.chiffre2.Text = chiffre2g
                    End If
                    calculd.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculd.chiffre1.Text = chiffre2g
                        calculd.chiffre2.Text = chiffre1d
                    Else
                        calculd.chiffre1.Text = chiffre1d
                        calculd.chiffre2.Text = chiffre2g
                    End If
                    calculd.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculd.chiffre1.Text = chiffre2g
                        calculd.chiffre2.Text = chiffre1d
                    Else
                        calculd.chiffre1.Text = chiffre1d
                        calculd.chiffre2.Text = chiffre2g
                    End If
                    calculd.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculd.chiffre3.Text = chiffre3d
                        calculd.chiffre4.Text = chiffre1g
                        calculd.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g
                        Else
                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d
                        End If
                        calculd.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g
                        Else
                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d
                        End If
                        calculd.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g
                        Else
                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d
                        End If
                        calculd.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculd.chiffre5.Text = chiffre4h
                        calculd.chiffre6.Text = chiffre1b
                        calculd.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculd.chiffre5.Text = chiffre4h
                            calculd.chiffre6.Text = chiffre1b
                        Else
                            calculd.chiffre5.Text = chiffre1b
                            calculd.chiffre6.Text = chiffre4h
                        End If
                        calculd.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculd.chiffre5.Text = chiffre4h
                            calculd.chiffre6.Text = chiffre1b
                        Else
                            calculd.chiffre5.Text = chiffre1b
                            calculd.chiffre6.Text = chiffre4h
                        End If
                        calculd.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculd.chiffre5.Text = chiffre4h
                            calculd.chiffre6.Text = chiffre1b
                        Else
                            calculd.chiffre5.Text = chiffre1b
                            calculd.chiffre6.Text = chiffre4h
                        End If
                        calculd.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then
                    calculd.chiffre3.Text = "/"
                    calculd.chiffre4.Text = "/"
                    calculd.resultat2.Text = "/"
                    calculd.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculd.chiffre5.Text = "/"
                    calculd.chiffre6.Text = "/"
                    calculd.resultat3.Text = "/"
                    calculd.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculd.total.Text = "/"
                    calculd.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculd.m1.Text = nombrechiffre & " x"
                    calculd.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculd.m3.Text = nombrechiffre & " x"
                        calculd.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculd.m5.Text = nombrechiffre & " x"
                        calculd.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' The third branch runs only when neither side dock found an anchor. It tries to place
        ' triangle2_1 directly above a placed piece, 53 pixels higher at the same Left.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The test is triangle2_1.Top within 10 pixels of ctrl.Top - 53.
                                ' For example, an anchor at Top 300, Left 100 accepts Top 237 to
                                ' 257 and Left 90 to 110, and snaps to Top 247, Left 100.
                                If triangle2_1.Top - ctrl.Top + 53 <= 10 And triangle2_1.Top - ctrl.Top + 53 >= -10 And triangle2_1.Left - ctrl.Left <= 10 And triangle2_1.Left - ctrl.Left >= -10 Then

                                    ' The anchor's h edge must carry colour 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()

                                        chiffre2h = chiffreh

                                        triangle2_1.Top = ctrl.Top - 53
                                        triangle2_1.Left = ctrl.Left

                                        triangle2_1.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle2_1.Top = triangle2_2.Top
                                        triangle2_1.Left = triangle2_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Checks for a docked piece 30 pixels to the left at the same Top, matching its d edge
            ' against colour 3 or 4.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle2_1.Left - 30 = ctrl2.Left And triangle2_1.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else

                                            triangle2_1.Top = triangle2_2.Top
                                            triangle2_1.Left = triangle2_2.Left

                                            triangle2_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Checks for a docked piece 30 pixels to the right at the same Top, against colour 2
            ' or 4. It sets the same trd3 flag as the left-hand check, so both sides drive the
            ' single second row.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle2_1.Left + 30 = ctrl3.Left And triangle2_1.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()

                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else

                                            triangle2_1.Top = triangle2_2.Top
                                            triangle2_1.Left = triangle2_2.Left

                                            triangle2_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same exact-overlap rejection, applied after the top dock.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_1.Top = ctrl4.Top And triangle2_1.Left = ctrl4.Left And ctrl4.Name <> "triangle2_1" Then

                                    triangle2_1.Enabled = True
                                    triangle2_1.Top = triangle2_2.Top
                                    triangle2_1.Left = triangle2_2.Left
                                    triangle2_1.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The first row pairs the number from the piece below (chiffre2h) with this piece's
            ' chiffre1b.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True

                valide.Text = "1"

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
                    mul = Int(2 * Rnd() + 1)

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

                ' The second row is filled from chiffre3d and chiffre1g whenever trd3 is 1.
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
                        mul = Int(2 * Rnd() + 1)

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

                ' The third row depends on trh3, which was reset at the start of the handler.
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
                        mul = Int(2 * Rnd() + 1)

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

                ' Unused rows are blanked with "/" and disabled, as in the other two branches.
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

                ' Applies the chiffremultiple labelling to the rows in use, as in the other
                ' branches.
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

        ' No anchor in any direction: the piece goes back to triangle2_2's position. It was never
        ' disabled, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle2_1.Top = triangle2_2.Top
            triangle2_1.Left = triangle2_2.Left
        End If

        ' At most one of these flags can be 1, since each branch runs only when the earlier ones
        ' failed. A successful release therefore adds exactly one to compteurtriangle, which is
        ' then shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
