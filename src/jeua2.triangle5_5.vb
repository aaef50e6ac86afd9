' Handles the release of the draggable triangle piece triangle5_5 in Panel1. The handler tries to
' snap the piece beside or above an already placed piece, checks that the touching sides carry
' accepted colour codes, and opens a calculseul form with one arithmetic exercise for each
' touching pair. Placement is tried in three stages in a fixed order: to the right of an anchor,
' then to its left, then above it. Each later stage runs only when the earlier ones found no
' anchor. Lookups go through couleur_triangle and chiffrage, which are driven by the couleur1 and
' chiffre names and read back through couleur and chiffred, chiffreg or chiffreh. A rejected
' colour or an overlap sends the piece back to triangle5_2's position and ends the handler; a
' successful placement disables the piece and raises the on-screen counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Any release whose button value is not 2 runs the full placement search below, so the piece
    ''' tries to snap on every such release. _mouseDown is cleared only when the value is 1.
    ''' </summary>
    Private Sub triangle5_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_5.MouseUpEvent
        ' The right button swaps in triangle5_6 in place of this piece. The placement logic below
        ' does not run on triangle5_5.
        If e.button = 2 Then
            ' Only visibility and z-order change here. triangle5_5 keeps its Top, Left and Enabled
            ' values while hidden, and BringToFront raises triangle5_6 above its sibling controls.
            triangle5_5.Visible = False
            triangle5_6.Visible = True
            triangle5_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Every flag is cleared at the start of each drop so a result from an earlier drop cannot
        ' reach the checks below. The trg flags record which stage found an anchor; the trd and
        ' trh flags record the side and lower neighbours within that stage.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own operands, one per side. Each exercise row pairs one of them
        ' with the number read from the touching side of a neighbour, for example chiffre1g with
        ' the anchor's number in stage one.
        chiffre1g = 6
        chiffre1d = 7
        chiffre1b = 8
        ' Stage one looks for an anchor whose right side the piece was dropped against. The loops
        ' build every name from triangle1_2 to triangle61_6 with an even suffix and compare each
        ' one against all controls in Panel1; a name with no matching control is skipped without
        ' error.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as an already placed piece. The Top test keeps
                        ' anchors above a line one triangle1_1 height over socle1; for example,
                        ' with socle1.Top 500 and a height of 50, only anchors with Top below 450
                        ' qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and
                            ' returns the rest of the name, so triangle12_4 gives "coul12_4d". A
                            ' length of 12 is larger than any remaining suffix, so the whole
                            ' suffix is kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so the colour test below
                            ' depends on couleur_triangle having worked from the couleur1 name
                            ' just set.
                            couleur_triangle()
                            ' The drop is accepted within 10 pixels in each direction of the spot
                            ' 30 pixels right of the anchor. Example: anchor at Left 180, Top 95
                            ' and drop at Left 212, Top 100 gives differences of 2 and 5, so the
                            ' piece snaps to Left 210, Top 95.
                            If triangle5_5.Top - ctrl.Top <= 10 And triangle5_5.Top - ctrl.Top >= -10 And triangle5_5.Left - (ctrl.Left + 30) <= 10 And triangle5_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 3 or 4 on this side of the anchor allow the
                                ' piece to join it. Any other code rejects the drop outright
                                ' instead of trying the next anchor.
                                If (couleur = 3 Or couleur = 4) Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with the same name used for the colour
                                    ' lookup, and its result is taken from chiffred into chiffre2d
                                    ' for the first exercise row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle5_5.Top = ctrl.Top
                                    triangle5_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same state
                                    ' these searches use to recognise other placed pieces. The
                                    ' loop keeps running, so later anchors are compared against
                                    ' the snapped position.
                                    triangle5_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The piece returns to triangle5_2's position without counting
                                    ' the move. Enabled is not touched on this path.
                                    triangle5_5.Top = triangle5_2.Top
                                    triangle5_5.Left = triangle5_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Once snapped, neighbours are found by exact coordinates rather than a tolerance, because
        ' both the piece and its neighbours now sit on the same fixed grid.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The side neighbour sits a further 30 pixels right on the same
                                ' row. With the piece snapped at Left 210, Top 95, only a placed
                                ' piece at Left 240, Top 95 matches. The socle1 height test is not
                                ' applied to neighbours.
                                If triangle5_5.Left + 30 = ctrl2.Left And triangle5_5.Top = ctrl2.Top Then
                                    ' The neighbour's touching side must carry code 1 or 4. A
                                    ' mismatch undoes the whole placement, including the Enabled
                                    ' flag set during the snap, and leaves the handler.
                                    If (couleur = 1 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's number is kept in chiffre3g for the
                                        ' second exercise row, where it is paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle5_5.Top = triangle5_2.Top
                                        triangle5_5.Left = triangle5_2.Left
                                        triangle5_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The lower neighbour is looked up only after a successful stage-one snap. It is tested
        ' independently of the side neighbour, so either, both or neither row may be filled.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The lower neighbour must sit exactly 53 pixels below at the same
                                ' Left. With the piece at Top 95, only a placed piece at Top 148
                                ' matches, and its side must carry code 2 or 4.
                                If triangle5_5.Top + 53 = ctrl3.Top And triangle5_5.Left = ctrl3.Left Then
                                    If (couleur = 2 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds the third exercise row in every stage,
                                        ' paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle5_5.Top = triangle5_2.Top
                                        triangle5_5.Left = triangle5_2.Left
                                        triangle5_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap check runs whether or not stage one found an anchor, and it scans the odd
        ' suffixes 1, 3 and 5. Any placed piece at exactly the same Top and Left sends this piece
        ' back home. triangle5_5 is excluded by name because it falls in this name range and is
        ' itself disabled after a snap.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If (triangle5_5.Top = ctrl4.Top) And (triangle5_5.Left = ctrl4.Left) And (ctrl4.Name <> "triangle5_5") Then
                                triangle5_5.Enabled = True
                                triangle5_5.Top = triangle5_2.Top
                                triangle5_5.Left = triangle5_2.Left
                                triangle5_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul form is created for each successful placement. Show is modeless, so the
        ' code continues at once and fills the labels while the form is already on screen.
        If trg1 = 1 Then
            Dim calcul As New calculseul     'appel la form calculseul'
            calcul.Show()
            ' operation selects the exercise type: 1 gives "+", 2 gives "-", 3 gives "x" and 4
            ' gives ":". Any other value leaves the first row's operands and sign unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division the larger value is written first. Example:
                ' chiffre2d 9 and chiffre1g 6 give "9 - 6", while chiffre2d 4 gives "6 - 4". Equal
                ' values take the Else branch.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. For example, 0.7 gives Int(2.4) = 2, and the operands are swapped.
                ' Multiplication order therefore varies from one exercise to the next.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second row is filled only when a side neighbour matched. It pairs the
            ' neighbour's chiffre3g with chiffre1d, using the same ordering rules as the first
            ' row.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' The third row appears only when a lower neighbour matched, pairing chiffre4h with
            ' chiffre1b.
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
            ' When a row has no neighbour, its operands and result show "/" and the result box is
            ' disabled, so only the rows that were filled can be answered.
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
            ' The total box is disabled only when the first row is the sole exercise. With at
            ' least one extra row it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's operand labels get a multiplier prefix.
            ' For example, nombrechiffre 3 shows "3 x" before both operands. Rows with no
            ' neighbour keep their labels unchanged.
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
        ' Stage two runs only if stage one found no anchor. It mirrors stage one with the piece
        ' placed to the left of the anchor, so the anchor's opposite side and the opposite colour
        ' codes are used.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 pixels left of the anchor. Example: anchor
                                ' at Left 180 and drop at Left 155 gives 155 - 150 = 5, within
                                ' tolerance, so the piece snaps to Left 150.
                                If triangle5_5.Top - ctrl.Top <= 10 And triangle5_5.Top - ctrl.Top >= -10 And triangle5_5.Left - (ctrl.Left - 30) <= 10 And triangle5_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If (couleur = 1 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's number goes to chiffre2g and is paired
                                        ' later with chiffre1d. gauche is set to 1 only on this
                                        ' path and is not cleared anywhere in this handler.
                                        chiffre2g = chiffreg
                                        triangle5_5.Top = ctrl.Top
                                        triangle5_5.Left = ctrl.Left - 30
                                        triangle5_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle5_5.Top = triangle5_2.Top
                                        triangle5_5.Left = triangle5_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The side neighbour is searched a further 30 pixels left. With the piece at Left 150,
            ' a placed piece at Left 120 on the same Top matches, and its side must carry code 3
            ' or 4.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle5_5.Left - 30 = ctrl2.Left And triangle5_5.Top = ctrl2.Top Then
                                        If (couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle5_5.Top = triangle5_2.Top
                                            triangle5_5.Left = triangle5_2.Left
                                            triangle5_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour test matches stage one exactly, with the same 53-pixel offset
            ' and codes 2 or 4. It stores into the same chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle5_5.Top + 53 = ctrl3.Top And triangle5_5.Left = ctrl3.Left Then
                                        If (couleur = 2 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle5_5.Top = triangle5_2.Top
                                            triangle5_5.Left = triangle5_2.Left
                                            triangle5_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap guard, repeated so that a stage-two snap onto an occupied
            ' cell is undone before any form opens.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle5_5.Top = ctrl4.Top) And (triangle5_5.Left = ctrl4.Left) And (ctrl4.Name <> "triangle5_5") Then
                                    triangle5_5.Enabled = True
                                    triangle5_5.Top = triangle5_2.Top
                                    triangle5_5.Left = triangle5_2.Left
                                    triangle5_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form is built as in stage one, but the pairs are mirrored: chiffre2g goes with
            ' chiffre1d, and chiffre3d goes with chiffre1g.
            If trg2 = 1 Then
                Dim calcul As New calculseul     'appel la form calculseul'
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
                    mul = Int(2 * Rnd() + 1)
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
                ' The second row uses the left-hand neighbour's chiffre3d against chiffre1g,
                ' applying the same larger-first and random-order rules.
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
                ' The third row is unchanged from stage one and is gated by trh2 instead of trh1.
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
        ' Stage three runs only when neither side stage found an anchor. It tries to seat the
        ' piece directly above a placed piece, reading the anchor's "h" colour and number.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The tolerance expression compares the drop with the spot 53
                                ' pixels above the anchor. Example: anchor at Top 300 and drop at
                                ' Top 245 gives 245 - 300 + 53 = -2, within 10, so the piece snaps
                                ' to Top 247 at the anchor's Left.
                                If triangle5_5.Top - ctrl.Top + 53 <= 10 And triangle5_5.Top - ctrl.Top + 53 >= -10 And triangle5_5.Left - ctrl.Left <= 10 And triangle5_5.Left - ctrl.Left >= -10 Then
                                    If (couleur = 2 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The anchor's number is stored in chiffre2h and is paired
                                        ' with chiffre1b in the first exercise row.
                                        chiffre2h = chiffreh
                                        triangle5_5.Top = ctrl.Top - 53
                                        triangle5_5.Left = ctrl.Left
                                        triangle5_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle5_5.Top = triangle5_2.Top
                                        triangle5_5.Left = triangle5_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The piece's left-hand neighbour is checked first, at exactly 30 pixels to the left
            ' on the same row, with codes 3 or 4. A match stores chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle5_5.Left - 30 = ctrl2.Left And triangle5_5.Top = ctrl2.Top Then
                                        If (couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle5_5.Top = triangle5_2.Top
                                            triangle5_5.Left = triangle5_2.Left
                                            triangle5_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right-hand neighbour is checked next with codes 1 or 4 and sets the same trd3
            ' flag. A mismatch on either side undoes the placement.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle5_5.Left + 30 = ctrl3.Left And triangle5_5.Top = ctrl3.Top Then
                                        If (couleur = 1 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle5_5.Top = triangle5_2.Top
                                            triangle5_5.Left = triangle5_2.Left
                                            triangle5_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap guard again, applied after the stage-three snap and its
            ' neighbour checks.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle5_5.Top = ctrl4.Top) And (triangle5_5.Left = ctrl4.Left) And (ctrl4.Name <> "triangle5_5") Then
                                    triangle5_5.Enabled = True
                                    triangle5_5.Top = triangle5_2.Top
                                    triangle5_5.Left = triangle5_2.Left
                                    triangle5_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row pairs the anchor's chiffre2h with chiffre1b. The second row, when trd3
            ' is set, uses chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim calcul As New calculseul     'appel la form calculseul'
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
                ' The second row reads chiffre3d only. It shows whatever chiffre3d currently holds
                ' whenever trd3 is set.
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
                ' The third row follows the same pattern as the earlier stages and is gated by
                ' trh3.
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
                ' These placeholders and disabled boxes follow the same rules as in the other
                ' stages, keyed on the stage-three flags.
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
        ' When no stage found an anchor, the piece returns to triangle5_2's position. It keeps its
        ' Enabled state, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle5_5.Top = triangle5_2.Top
            triangle5_5.Left = triangle5_2.Left
        End If
        ' Only a completed placement reaches this point with a trg flag set, because every
        ' rejection leaves through Exit Sub first. Each successful drop therefore raises
        ' compteurtriangle by exactly one and shows the new value in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
