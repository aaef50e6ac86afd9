' On release of tile triangle21_5 in Panel1, tries three ways to attach it to a tile already
' placed: to the right of one, to the left of one, then above one. Each later way is tried only
' when the earlier ones did not snap. Placed tiles are the disabled ones, and every edge check
' uses shared fields: a key such as "coul21_6d" goes into couleur1 or chiffre, then
' couleur_triangle or chiffrage is called, then couleur or chiffred/chiffreg/chiffreh is read.
' After a snap it opens a calculseul worksheet with up to three rows, each pairing one of this
' tile's fixed numbers with a neighbour's number under the operator chosen by operation, and it
' adds one to compteurtriangle. A colour mismatch, an exact overlap with a placed tile, or no snap
' at all sends the tile back to where triangle21_2 sits.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the mouse release on triangle21_5. Right-click hides this tile and shows
    ''' triangle21_6 in front in its place. Left-click ends the drag. The rest of the handler does
    ''' not run after a right-click; otherwise it tries to snap the tile beside a placed tile, opens
    ''' a worksheet and counts the placement.
    ''' </summary>
    Private Sub triangle21_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_5.MouseUpEvent
        ' The swap exits before the flags below are reset, so a right-click leaves trg1 to trh3
        ' and the chiffre fields from the previous drop unchanged, and it never opens a worksheet
        ' or counts as a placement.
        If e.button = 2 Then
            triangle21_5.Visible = False
            triangle21_6.Visible = True
            triangle21_6.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; any other button that is not the right one still
        ' runs the snap logic below with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        'égalisation des variables 
        trg1 = 0
        ' These nine flags are not declared in this method, so they are cleared on every drop; the
        ' blocks below use them to choose the phase, fill worksheet rows and move the counter, and
        ' stale values from an earlier drop would trigger those actions.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        'chiffre égal triangle
        chiffre1g = 7
        ' Fixed numbers of this tile: chiffre1g is paired with a left neighbour's d number,
        ' chiffre1d with a right neighbour's g number, and chiffre1b with an h number from the
        ' tile below, in the worksheet rows built later.
        chiffre1d = 2
        chiffre1b = 5
        ' Phase 1 attaches this tile to the right of a placed tile. Candidates are the
        ' even-suffixed names triangleN_2, _4 and _6 for N from 1 to 61, so this pass builds 183
        ' names and scans the whole panel for each one.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b & ""
                ' A name with no matching control in Panel1 produces no match and no error, so
                ' gaps in the numbering are skipped silently.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as placed. The Top test further limits this first
                        ' attachment to tiles whose top is above socle1 by more than the height of
                        ' triangle1_1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so for
                            ' triangle21_6 the key becomes "coul21_6d", the right-edge entry of
                            ' that neighbour; couleur is tested right after couleur_triangle runs
                            ' on it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is ±10 pixels on both axes around the slot 30 pixels
                            ' right of the neighbour. For example, with ctrl.Left = 100 and
                            ' ctrl.Top = 200, a drop at Left 135, Top 195 gives offsets 5 and -5
                            ' and snaps to Left 130, Top 200; a drop at Left 145 gives 15 and does
                            ' not snap.
                            If triangle21_5.Top - ctrl.Top <= 10 And triangle21_5.Top - ctrl.Top >= -10 And triangle21_5.Left - (ctrl.Left + 30) <= 10 And triangle21_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour codes 3 and 4 are accepted on the neighbour's right edge.
                                ' Any other code on a neighbour within reach sends the tile back
                                ' and ends the handler, even if a later candidate in the scan
                                ' would have matched.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage runs with chiffre set to the same right-edge key,
                                    ' and the neighbour's number is then read from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle21_5.Top = ctrl.Top
                                    triangle21_5.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, the same state the
                                    ' neighbour searches look for. The scan goes on after this, so
                                    ' a later candidate that falls inside the window, now measured
                                    ' from the snapped position, can overwrite the position and
                                    ' chiffre2d.
                                    triangle21_5.Enabled = False
                                    ' trg1 gates the remaining phase 1 checks, opens the
                                    ' worksheet, keeps phases 2 and 3 from running and makes the
                                    ' drop count.
                                    trg1 = 1
                                Else
                                    ' On a rejected drop the tile goes back to the position of
                                    ' triangle21_2 before the handler ends.
                                    triangle21_5.Top = triangle21_2.Top
                                    triangle21_5.Left = triangle21_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Once snapped, the handler looks for a second placed tile exactly 30 pixels to the right
        ' at the same Top. Unlike the first search this needs exact equality, which works because
        ' the snap set exact coordinates copied from a placed tile.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d & ""


                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The g suffix selects that neighbour's left edge, the one that
                                ' touches this tile's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle21_5.Left + 30 = ctrl2.Left And triangle21_5.Top = ctrl2.Top Then
                                    ' Colour codes 1 and 4 are accepted on a left edge. A mismatch
                                    ' undoes the whole snap and re-enables the tile, so it is no
                                    ' longer treated as placed.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the first operand of worksheet row 2,
                                        ' paired with chiffre1d, and trd1 turns that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle21_5.Top = triangle21_2.Top
                                        triangle21_5.Left = triangle21_2.Left
                                        triangle21_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' The third check of phase 1 looks for a placed tile exactly 53 pixels lower with the same
        ' Left and reads its h entry; codes 2 and 4 are accepted and any other code rejects the
        ' drop.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g & ""
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle21_5.Top + 53 = ctrl3.Top And triangle21_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h holds the number for worksheet row 3 and is
                                        ' shared by all three phases; trh1 turns that row on.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle21_5.Top = triangle21_2.Top
                                        triangle21_5.Left = triangle21_2.Left
                                        triangle21_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap test goes over the odd-suffixed names (_1, _3, _5) and rejects the drop if
        ' any placed one sits at exactly this tile's coordinates. It runs whether or not phase 1
        ' snapped, so an exact overlap also stops phases 2 and 3 from being tried.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i & ""
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the tile from matching itself, since
                            ' triangle21_5 is one of the odd-suffixed names and is disabled after
                            ' a snap.
                            If triangle21_5.Top = ctrl4.Top And triangle21_5.Left = ctrl4.Left And ctrl4.Name <> "triangle21_5" Then
                                triangle21_5.Enabled = True
                                triangle21_5.Top = triangle21_2.Top
                                triangle21_5.Left = triangle21_2.Left
                                triangle21_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ' A new calculseul form is created and shown for each successful placement, and its
            ' controls are filled after Show. Timer2 starts and valide becomes "1" every time a
            ' worksheet opens.
            Dim calcul_seul As New calculseul
            calcul_seul.Show()
            Me.Timer2.Enabled = True
            valide.Text = "1"
            ' Row 1 pairs the left neighbour's chiffre2d with chiffre1g. operation chooses the
            ' operator: 1 adds in fixed order, 2 and 4 put the larger number first so the - or :
            ' row never has the smaller number on the left, and 3 multiplies in random order. Any
            ' other value leaves the operands and sign of the row unset.
            If operation = 1 Then
                calcul_seul.chiffre1.Text = chiffre2d
                calcul_seul.chiffre2.Text = chiffre1g
                calcul_seul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For example, chiffre2d = 3 against chiffre1g = 7 fails this test, so the row
                ' reads 7 - 3.
                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and Int(2 * Rnd() + 1) yields only 1 or
                ' 2 because Rnd returns a value in [0, 1); the result picks which operand comes
                ' first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a right neighbour was found. It pairs chiffre3g with
            ' chiffre1d under the same operator rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul_seul.chiffre3.Text = chiffre3g
                    calcul_seul.chiffre4.Text = chiffre1d
                    calcul_seul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when a tile below was found, with chiffre4h against chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul_seul.chiffre5.Text = chiffre4h
                    calcul_seul.chiffre6.Text = chiffre1b
                    calcul_seul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul_seul.chiffre5.Text = chiffre4h
                        calcul_seul.chiffre6.Text = chiffre1b
                    Else
                        calcul_seul.chiffre5.Text = chiffre1b
                        calcul_seul.chiffre6.Text = chiffre4h
                    End If
                    calcul_seul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4h
                        calcul_seul.chiffre6.Text = chiffre1b
                    Else
                        calcul_seul.chiffre5.Text = chiffre1b
                        calcul_seul.chiffre6.Text = chiffre4h
                    End If
                    calcul_seul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul_seul.chiffre5.Text = chiffre4h
                        calcul_seul.chiffre6.Text = chiffre1b
                    Else
                        calcul_seul.chiffre5.Text = chiffre1b
                        calcul_seul.chiffre6.Text = chiffre4h
                    End If
                    calcul_seul.signe3.Text = ":"
                End If
            End If
            ' A missing row gets "/" in each operand field and a disabled answer box, so only rows
            ' that have a real neighbour can be answered.
            If trd1 = 0 Then
                calcul_seul.chiffre3.Text = "/"
                calcul_seul.chiffre4.Text = "/"
                calcul_seul.resultat2.Text = "/"
                calcul_seul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul_seul.chiffre5.Text = "/"
                calcul_seul.chiffre6.Text = "/"
                calcul_seul.resultat3.Text = "/"
                calcul_seul.resultat3.Enabled = False
            End If
            ' With only row 1 present there is nothing to add up, so the total box is disabled
            ' too.
            If trd1 = 0 And trh1 = 0 Then
                calcul_seul.total.Text = "/"
                calcul_seul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a present row gets nombrechiffre
            ' followed by " x"; for example, nombrechiffre = 3 gives "3 x". Row 1 always gets the
            ' labels, and rows 2 and 3 get them only if their neighbour exists.
            If chiffremultiple = 1 Then
                calcul_seul.m1.Text = nombrechiffre & " " & "x"
                calcul_seul.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calcul_seul.m3.Text = nombrechiffre & " " & "x"
                    calcul_seul.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calcul_seul.m5.Text = nombrechiffre & " " & "x"
                    calcul_seul.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
        End If


        '2eme calcul
        If trg1 = 0 Then
            ' Phase 2 runs only when phase 1 did not snap. It uses the same scan and ±10 window,
            ' but the target slot is 30 pixels left of a placed tile, and it reads that tile's
            ' left edge (g) with codes 1 or 4.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b & ""
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, ctrl.Left = 100 gives a target Left of 70, so drops
                                ' with Left from 60 to 80 snap.
                                If triangle21_5.Top - ctrl.Top <= 10 And triangle21_5.Top - ctrl.Top >= -10 And triangle21_5.Left - (ctrl.Left - 30) <= 10 And triangle21_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle21_5.Top = ctrl.Top
                                        triangle21_5.Left = ctrl.Left - 30
                                        triangle21_5.Enabled = False
                                        ' trg2 gates the rest of phase 2, keeps phase 3 from
                                        ' running and makes the drop count.
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this method.
                                        gauche = 1
                                    Else
                                        triangle21_5.Top = triangle21_2.Top
                                        triangle21_5.Left = triangle21_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the tile now to the left of its first neighbour, the second side neighbour is
            ' sought exactly 30 pixels further left; its d entry is read, with codes 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d & ""

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_5.Left - 30 = ctrl2.Left And triangle21_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is paired with chiffre1g rather than
                                            ' chiffre1d in row 2, because this neighbour lies on
                                            ' the tile's left side.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle21_5.Top = triangle21_2.Top
                                            triangle21_5.Left = triangle21_2.Left
                                            triangle21_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' This is the same downward check as in phase 1, 53 pixels below with codes 2 or 4,
            ' and it also writes chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g & ""
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle21_5.Top + 53 = ctrl3.Top And triangle21_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle21_5.Top = triangle21_2.Top
                                            triangle21_5.Left = triangle21_2.Left
                                            triangle21_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same exact-overlap rejection against placed odd-suffixed tiles, now
            ' checked at the phase 2 position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i & ""
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_5.Top = ctrl4.Top And triangle21_5.Left = ctrl4.Left And ctrl4.Name <> "triangle21_5" Then
                                    triangle21_5.Enabled = True
                                    triangle21_5.Top = triangle21_2.Top
                                    triangle21_5.Left = triangle21_2.Left
                                    triangle21_5.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' The worksheet is built as in phase 1, except that row 1 pairs the right neighbour's
            ' chiffre2g with chiffre1d and row 2 pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calcul_seul As New calculseul
                calcul_seul.Show()
                Me.Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2g
                    calcul_seul.chiffre2.Text = chiffre1d
                    calcul_seul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul_seul.chiffre1.Text = chiffre2g
                        calcul_seul.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul.chiffre1.Text = chiffre1d
                        calcul_seul.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre1.Text = chiffre2g
                        calcul_seul.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul.chiffre1.Text = chiffre1d
                        calcul_seul.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul_seul.chiffre1.Text = chiffre2g
                        calcul_seul.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul.chiffre1.Text = chiffre1d
                        calcul_seul.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3d
                        calcul_seul.chiffre4.Text = chiffre1g
                        calcul_seul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4h
                        calcul_seul.chiffre6.Text = chiffre1b
                        calcul_seul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul_seul.chiffre5.Text = chiffre4h
                            calcul_seul.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul.chiffre5.Text = chiffre1b
                            calcul_seul.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre5.Text = chiffre4h
                            calcul_seul.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul.chiffre5.Text = chiffre1b
                            calcul_seul.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul_seul.chiffre5.Text = chiffre4h
                            calcul_seul.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul.chiffre5.Text = chiffre1b
                            calcul_seul.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    calcul_seul.chiffre3.Text = "/"
                    calcul_seul.chiffre4.Text = "/"
                    calcul_seul.resultat2.Text = "/"
                    calcul_seul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul_seul.chiffre5.Text = "/"
                    calcul_seul.chiffre6.Text = "/"
                    calcul_seul.resultat3.Text = "/"
                    calcul_seul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul_seul.total.Text = "/"
                    calcul_seul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul_seul.m1.Text = nombrechiffre & " " & "x"
                    calcul_seul.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calcul_seul.m3.Text = nombrechiffre & " " & "x"
                        calcul_seul.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calcul_seul.m5.Text = nombrechiffre & " " & "x"
                        calcul_seul.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If


        End If
        ' Phase 3 runs only when neither side attachment happened. It places the tile 53 pixels
        ' above a placed tile and reads that tile's h entry, with codes 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b & ""
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The vertical offset is Top minus (ctrl.Top - 53). For example,
                                ' ctrl.Top = 300 and a drop at Top 240 gives 240 - 300 + 53 = -7,
                                ' which is inside the window, so the tile moves to Top 247 at the
                                ' same Left as ctrl.
                                If triangle21_5.Top - ctrl.Top + 53 <= 10 And triangle21_5.Top - ctrl.Top + 53 >= -10 And triangle21_5.Left - ctrl.Left <= 10 And triangle21_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle21_5.Top = ctrl.Top - 53
                                        triangle21_5.Left = ctrl.Left
                                        triangle21_5.Enabled = False
                                        ' trg3 gates the side searches below, the worksheet and
                                        ' the counter for this phase.
                                        trg3 = 1
                                    Else
                                        triangle21_5.Top = triangle21_2.Top
                                        triangle21_5.Left = triangle21_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After the tile settles on the tile below, side neighbours are sought, first exactly
            ' 30 pixels to the left through its d entry, with codes 3 or 4.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d & ""


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_5.Left - 30 = ctrl2.Left And triangle21_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle21_5.Top = triangle21_2.Top
                                            triangle21_5.Left = triangle21_2.Left
                                            triangle21_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Next, a placed tile exactly 30 pixels to the right is checked against its g colour,
            ' with codes 1 or 4; a mismatch sends the tile back and ends the handler.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g & ""
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle21_5.Left + 30 = ctrl3.Left And triangle21_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle21_5.Top = triangle21_2.Top
                                            triangle21_5.Left = triangle21_2.Left
                                            triangle21_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the overlap rejection for the phase 3 position, checked against placed
            ' odd-suffixed tiles.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i & ""
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_5.Top = ctrl4.Top And triangle21_5.Left = ctrl4.Left And ctrl4.Name <> "triangle21_5" Then
                                    triangle21_5.Enabled = True
                                    triangle21_5.Top = triangle21_2.Top
                                    triangle21_5.Left = triangle21_2.Left
                                    triangle21_5.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 of this worksheet pairs the lower tile's chiffre2h with chiffre1b. Row 2 uses
            ' chiffre3d with chiffre1g when trd3 is 1, and row 3 uses chiffre4h with chiffre1b
            ' when trh3 is 1, under the same operator rules.
            If trg3 = 1 Then
                Dim calcul_seul As New calculseul
                calcul_seul.Show()
                Me.Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2h
                    calcul_seul.chiffre2.Text = chiffre1b
                    calcul_seul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul_seul.chiffre1.Text = chiffre2h
                        calcul_seul.chiffre2.Text = chiffre1b
                    Else
                        calcul_seul.chiffre1.Text = chiffre1b
                        calcul_seul.chiffre2.Text = chiffre2h
                    End If
                    calcul_seul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre1.Text = chiffre2h
                        calcul_seul.chiffre2.Text = chiffre1b
                    Else
                        calcul_seul.chiffre1.Text = chiffre1b
                        calcul_seul.chiffre2.Text = chiffre2h
                    End If
                    calcul_seul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul_seul.chiffre1.Text = chiffre2h
                        calcul_seul.chiffre2.Text = chiffre1b
                    Else
                        calcul_seul.chiffre1.Text = chiffre1b
                        calcul_seul.chiffre2.Text = chiffre2h
                    End If
                    calcul_seul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3d
                        calcul_seul.chiffre4.Text = chiffre1g
                        calcul_seul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4h
                        calcul_seul.chiffre6.Text = chiffre1b
                        calcul_seul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul_seul.chiffre5.Text = chiffre4h
                            calcul_seul.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul.chiffre5.Text = chiffre1b
                            calcul_seul.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre5.Text = chiffre4h
                            calcul_seul.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul.chiffre5.Text = chiffre1b
                            calcul_seul.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul_seul.chiffre5.Text = chiffre4h
                            calcul_seul.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul.chiffre5.Text = chiffre1b
                            calcul_seul.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calcul_seul.chiffre3.Text = "/"
                    calcul_seul.chiffre4.Text = "/"
                    calcul_seul.resultat2.Text = "/"
                    calcul_seul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul_seul.chiffre5.Text = "/"
                    calcul_seul.chiffre6.Text = "/"
                    calcul_seul.resultat3.Text = "/"
                    calcul_seul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul_seul.total.Text = "/"
                    calcul_seul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul_seul.m1.Text = nombrechiffre & " " & "x"
                    calcul_seul.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calcul_seul.m3.Text = nombrechiffre & " " & "x"
                        calcul_seul.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calcul_seul.m5.Text = nombrechiffre & " " & "x"
                        calcul_seul.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        ' Each successful drop adds exactly one to the count, whichever phase snapped, and
        ' compteur shows the running total. Rejected drops have already left the handler and never
        ' reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No phase found a neighbour within reach, so the tile returns to the position of
        ' triangle21_2 and no worksheet is opened.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle21_5.Top = triangle21_2.Top
            triangle21_5.Left = triangle21_2.Left
        End If
    End Sub

End Class
