' Handles the release of the draggable triangle triangle37_5 on Panel1. A button value of 2 swaps
' it for triangle37_6; any other release tries to attach it to a triangle already placed on the
' board. Three anchor positions are tried in a fixed order: an anchor 30 pixels to the left, then
' one 30 pixels to the right, then one 53 pixels below. Each anchor's colour code must match, and
' once the piece is anchored it checks its other neighbours the same way. Lookups go through
' shared fields: the handler writes a key into couleur1 or chiffre, calls couleur_triangle or
' chiffrage, and reads couleur or chiffreg, chiffred or chiffreh. A successful drop opens a
' calculseul form with one to three arithmetic rows and increments the placed-piece counter, while
' a rejection or a miss sends the piece back to triangle37_2's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when the mouse is released over triangle37_5. Throughout the handler, a disabled
    ''' control counts as a placed triangle: every scan filters on Enabled = False, and a successful
    ''' snap disables this piece. Each reject path moves the piece back to triangle37_2's Top and
    ''' Left and leaves with Exit Sub, which skips the counter update at the end.
    ''' </summary>
    Private Sub triangle37_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_5.MouseUpEvent
        ' A button value of 2 hides this piece and shows triangle37_6 in front instead, so none of
        ' the placement logic runs for that release.
        If e.button = 2 Then
            triangle37_5.Visible = False
            triangle37_6.Visible = True
            triangle37_6.BringToFront()
            Exit Sub
        End If
        ' The shared _mouseDown flag is cleared only for button value 1.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Per-drop result flags are all reset so values from an earlier drop cannot leak in. trg1,
        ' trg2 and trg3 record which anchor case was used, and the trd and trh flags mark whether
        ' the further side and lower neighbours matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own three numbers. Each calculation row pairs one of them with the
        ' number on the touching edge of a neighbour; for example, chiffre1g = 4 is paired with
        ' the anchor's chiffre2d in the first case.
        chiffre1g = 4
        chiffre1d = 1
        chiffre1b = 7
        ' First case: scan names triangleA_B, with A from 1 to 61 and B in 2, 4 and 6, for a
        ' placed triangle that the piece was dropped about 30 pixels to the right of. Only
        ' even-suffixed names serve as anchors; odd-suffixed ones are checked later, for overlap
        ' only.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' For example, a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" & a & "_" & b
                ' Each name is looked up by walking all of Panel1's controls, so one scan walks
                ' the panel 61 × 3 times.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be placed (disabled) and have its Top more than one
                        ' triangle1_1 height above socle1's Top.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" yields the key "coul12_4d". couleur_triangle reads
                            ' couleur1 and leaves its result in couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap tolerance is ±10 pixels on both axes around the spot 30
                            ' pixels right of the anchor. For example, an anchor at Left 100 and
                            ' Top 200 accepts a drop with Left 120..140 and Top 190..210.
                            If (triangle37_5.Top - (ctrl.Top)) <= 10 And (triangle37_5.Top - (ctrl.Top)) >= -10 And (triangle37_5.Left - (ctrl.Left + 30)) <= 10 And (triangle37_5.Left - (ctrl.Left + 30)) >= -10 Then
                                ' Only colour code 3 or 4 on the anchor's d edge accepts the
                                ' piece. Any other code within snap range is a hard reject that
                                ' ends the handler without trying the other two cases.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage reads the same key from chiffre and leaves the
                                    ' edge number in chiffred. That number becomes the first
                                    ' operand, paired with chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece moves exactly onto the grid spot, which the
                                    ' neighbour checks below depend on because they compare
                                    ' coordinates for equality, with no tolerance.
                                    triangle37_5.Top = ctrl.Top
                                    triangle37_5.Left = ctrl.Left + 30
                                    ' Disabling is what marks the piece as placed, so every reject
                                    ' path after this point must re-enable it.
                                    triangle37_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Reject: the piece goes back to triangle37_2's position. It
                                    ' was not disabled yet, so it stays draggable.
                                    triangle37_5.Top = triangle37_2.Top
                                    triangle37_5.Left = triangle37_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next a
        ' With the piece snapped, look for a placed even-suffixed triangle exactly 30 pixels
        ' further right on the same row. Its g edge must carry colour 2 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Same key scheme as above; for example, "triangle13_2" becomes
                                ' "coul13_2g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality only lines up because the piece was snapped onto
                                ' the anchor's grid in the first pass.
                                If triangle37_5.Left + 30 = ctrl2.Left And triangle37_5.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' This value becomes the second row's first operand,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Reject after the snap: the piece must be re-enabled as
                                        ' well as moved, or it would stay marked as placed at its
                                        ' home position.
                                        triangle37_5.Top = triangle37_2.Top
                                        triangle37_5.Left = triangle37_2.Left
                                        triangle37_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next d
            Next c
        End If
        ' Look for a placed triangle exactly 53 pixels below at the same Left. Its h edge must
        ' carry colour 1 or 4, and its number fills the third row, paired with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle37_5.Top + 53 = ctrl3.Top And triangle37_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' A reject from the downward check also undoes the
                                        ' placement by re-enabling the piece.
                                        triangle37_5.Top = triangle37_2.Top
                                        triangle37_5.Left = triangle37_2.Left
                                        triangle37_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next g
            Next f
        End If
        ' Overlap check, run even when no anchor was found: if a placed odd-suffixed triangle
        ' other than this one has exactly the same Top and Left, the drop is rejected and the
        ' piece re-enabled. The name test is needed because triangle37_5 is itself in this scan
        ' and is disabled after a snap, so it would otherwise match its own position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle37_5.Top = ctrl4.Top And triangle37_5.Left = ctrl4.Left And ctrl4.Name <> "triangle37_5" Then
                                triangle37_5.Enabled = True
                                triangle37_5.Top = triangle37_2.Top
                                triangle37_5.Left = triangle37_2.Left
                                triangle37_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next i
        Next h
        ' Opens a calculseul form holding one row per matched edge, and at the same time starts
        ' Timer2 and sets valide to "1".
        If trg1 = 1 Then    'calcul
            Dim nom As New calculseul
            nom.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign. 1 adds in a fixed order, 2 subtracts and 4 divides with
            ' the larger number first, and 3 multiplies in a random order.
            If operation = 1 Then
                nom.chiffre1.Text = chiffre2d
                nom.chiffre2.Text = chiffre1g
                nom.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger operand goes first; for example, chiffre2d = 3 against chiffre1g = 4
                ' displays 4 - 3 rather than 3 - 4.
                If chiffre2d > chiffre1g Then
                    nom.chiffre1.Text = chiffre2d
                    nom.chiffre2.Text = chiffre1g
                Else
                    nom.chiffre1.Text = chiffre1g
                    nom.chiffre2.Text = chiffre2d
                End If
                nom.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2, and either order
                ' is chosen with about equal chance.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    nom.chiffre1.Text = chiffre2d
                    nom.chiffre2.Text = chiffre1g
                Else
                    nom.chiffre1.Text = chiffre1g
                    nom.chiffre2.Text = chiffre2d
                End If
                nom.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    nom.chiffre1.Text = chiffre2d
                    nom.chiffre2.Text = chiffre1g
                Else
                    nom.chiffre1.Text = chiffre1g
                    nom.chiffre2.Text = chiffre2d
                End If
                nom.signe1.Text = ":"
            End If
            ' The second row is filled only when the neighbour on the far side matched.
            If trd1 = 1 Then
                If operation = 1 Then
                    nom.chiffre3.Text = chiffre3g
                    nom.chiffre4.Text = chiffre1d
                    nom.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        nom.chiffre3.Text = chiffre3g
                        nom.chiffre4.Text = chiffre1d
                    Else
                        nom.chiffre3.Text = chiffre1d
                        nom.chiffre4.Text = chiffre3g
                    End If
                    nom.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nom.chiffre3.Text = chiffre3g
                        nom.chiffre4.Text = chiffre1d
                    Else
                        nom.chiffre3.Text = chiffre1d
                        nom.chiffre4.Text = chiffre3g
                    End If
                    nom.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        nom.chiffre3.Text = chiffre3g
                        nom.chiffre4.Text = chiffre1d
                    Else
                        nom.chiffre3.Text = chiffre1d
                        nom.chiffre4.Text = chiffre3g
                    End If
                    nom.signe2.Text = ":"
                End If
            End If
            ' The third row comes from the triangle below, paired with the piece's chiffre1b = 7.
            If trh1 = 1 Then
                If operation = 1 Then
                    nom.chiffre5.Text = chiffre4h
                    nom.chiffre6.Text = chiffre1b
                    nom.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        nom.chiffre5.Text = chiffre4h
                        nom.chiffre6.Text = chiffre1b
                    Else
                        nom.chiffre5.Text = chiffre1b
                        nom.chiffre6.Text = chiffre4h
                    End If
                    nom.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nom.chiffre5.Text = chiffre4h
                        nom.chiffre6.Text = chiffre1b
                    Else
                        nom.chiffre5.Text = chiffre1b
                        nom.chiffre6.Text = chiffre4h
                    End If
                    nom.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        nom.chiffre5.Text = chiffre4h
                        nom.chiffre6.Text = chiffre1b
                    Else
                        nom.chiffre5.Text = chiffre1b
                        nom.chiffre6.Text = chiffre4h
                    End If
                    nom.signe3.Text = ":"
                End If
            End If
            ' A row without a matched neighbour shows "/" in both operands and in its result box,
            ' and the box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                nom.chiffre3.Text = "/"
                nom.chiffre4.Text = "/"
                nom.resultat2.Text = "/"
                nom.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                nom.chiffre5.Text = "/"
                nom.chiffre6.Text = "/"
                nom.resultat3.Text = "/"
                nom.resultat3.Enabled = False
            End If
            ' When only the first row is present, the total box also shows "/" and is disabled.
            If trd1 = 0 And trh1 = 0 Then
                nom.total.Text = "/"
                nom.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of a present row gets a "nombrechiffre x"
            ' label; labels of absent rows are left untouched.
            If chiffremultiple = 1 Then
                nom.m1.Text = nombrechiffre & " x"
                nom.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    nom.m3.Text = nombrechiffre & " x"
                    nom.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    nom.m5.Text = nombrechiffre & " x"
                    nom.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second case, reached only if the first found no anchor in range: the anchor must be
        ' about 30 pixels to the right of the drop, and its g edge colour must be 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The tolerance is ±10 around the spot 30 pixels left of the
                                ' anchor; for example, an anchor at Left 100 accepts a drop with
                                ' Left 60..80.
                                If (triangle37_5.Top - (ctrl.Top)) <= 10 And (triangle37_5.Top - (ctrl.Top)) >= -10 And (triangle37_5.Left - (ctrl.Left - 30)) <= 10 And (triangle37_5.Left - (ctrl.Left - 30)) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g pairs with the piece's chiffre1d in the first
                                        ' row.
                                        chiffre2g = chiffreg
                                        ' The piece snaps exactly 30 pixels left of the anchor so
                                        ' that the equality checks below line up.
                                        triangle37_5.Top = ctrl.Top
                                        triangle37_5.Left = ctrl.Left - 30
                                        triangle37_5.Enabled = False
                                        trg2 = 1
                                        ' The shared gauche flag is set only on this path.
                                        gauche = 1
                                    Else
                                        triangle37_5.Top = triangle37_2.Top
                                        triangle37_5.Left = triangle37_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next a
            ' Look for a placed triangle exactly 30 pixels further left, which is 60 pixels left
            ' of the anchor. Its d edge colour must be 3 or 4, and its number pairs with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_5.Left - 30 = ctrl2.Left And triangle37_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' The chiffred value from chiffrage fills chiffre3d
                                            ' for the second row.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle37_5.Top = triangle37_2.Top
                                            triangle37_5.Left = triangle37_2.Left
                                            triangle37_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If
            ' Same downward check as in the first case: a triangle 53 pixels below with h colour 1
            ' or 4, giving chiffre4h for the third row.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle37_5.Top + 53 = ctrl3.Top And triangle37_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle37_5.Top = triangle37_2.Top
                                            triangle37_5.Left = triangle37_2.Left
                                            triangle37_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next f
            End If
            ' Same overlap rejection as in the first case, including the self-name exclusion.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_5.Top = ctrl4.Top And triangle37_5.Left = ctrl4.Left And ctrl4.Name <> "triangle37_5" Then
                                    triangle37_5.Enabled = True
                                    triangle37_5.Top = triangle37_2.Top
                                    triangle37_5.Left = triangle37_2.Left
                                    triangle37_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' The calculation form is built as in the first case, but the operand pairs are
            ' mirrored: anchor g with piece d, far neighbour d with piece g, and the triangle
            ' below (h) with piece b.
            If trg2 = 1 Then    'calcul
                Dim nom As New calculseul
                nom.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    nom.chiffre1.Text = chiffre2g
                    nom.chiffre2.Text = chiffre1d
                    nom.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        nom.chiffre1.Text = chiffre2g
                        nom.chiffre2.Text = chiffre1d
                    Else
                        nom.chiffre1.Text = chiffre1d
                        nom.chiffre2.Text = chiffre2g
                    End If
                    nom.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nom.chiffre1.Text = chiffre2g
                        nom.chiffre2.Text = chiffre1d
                    Else
                        nom.chiffre1.Text = chiffre1d
                        nom.chiffre2.Text = chiffre2g
                    End If
                    nom.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        nom.chiffre1.Text = chiffre2g
                        nom.chiffre2.Text = chiffre1d
                    Else
                        nom.chiffre1.Text = chiffre1d
                        nom.chiffre2.Text = chiffre2g
                    End If
                    nom.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        nom.chiffre3.Text = chiffre3d
                        nom.chiffre4.Text = chiffre1g
                        nom.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nom.chiffre3.Text = chiffre3d
                            nom.chiffre4.Text = chiffre1g
                        Else
                            nom.chiffre3.Text = chiffre1g
                            nom.chiffre4.Text = chiffre3d
                        End If
                        nom.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nom.chiffre3.Text = chiffre3d
                            nom.chiffre4.Text = chiffre1g
                        Else
                            nom.chiffre3.Text = chiffre1g
                            nom.chiffre4.Text = chiffre3d
                        End If
                        nom.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nom.chiffre3.Text = chiffre3d
                            nom.chiffre4.Text = chiffre1g
                        Else
                            nom.chiffre3.Text = chiffre1g
                            nom.chiffre4.Text = chiffre3d
                        End If
                        nom.signe2.Text = ":"
                    End If
                End If
                ' The third row pairs chiffre4h with chiffre1b, exactly as in the first case.
                If trh2 = 1 Then
                    If operation = 1 Then
                        nom.chiffre5.Text = chiffre4h
                        nom.chiffre6.Text = chiffre1b
                        nom.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            nom.chiffre5.Text = chiffre4h
                            nom.chiffre6.Text = chiffre1b
                        Else
                            nom.chiffre5.Text = chiffre1b
                            nom.chiffre6.Text = chiffre4h
                        End If
                        nom.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nom.chiffre5.Text = chiffre4h
                            nom.chiffre6.Text = chiffre1b
                        Else
                            nom.chiffre5.Text = chiffre1b
                            nom.chiffre6.Text = chiffre4h
                        End If
                        nom.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            nom.chiffre5.Text = chiffre4h
                            nom.chiffre6.Text = chiffre1b
                        Else
                            nom.chiffre5.Text = chiffre1b
                            nom.chiffre6.Text = chiffre4h
                        End If
                        nom.signe3.Text = ":"
                    End If
                End If
                ' Missing rows and the total are blanked with "/" and disabled, as in the first
                ' case.
                If trd2 = 0 Then
                    nom.chiffre3.Text = "/"
                    nom.chiffre4.Text = "/"
                    nom.resultat2.Text = "/"
                    nom.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    nom.chiffre5.Text = "/"
                    nom.chiffre6.Text = "/"
                    nom.resultat3.Text = "/"
                    nom.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    nom.total.Text = "/"
                    nom.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    nom.m1.Text = nombrechiffre & " x"
                    nom.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        nom.m3.Text = nombrechiffre & " x"
                        nom.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        nom.m5.Text = nombrechiffre & " x"
                        nom.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third case, reached only when neither side anchor was found: the anchor is a placed
        ' triangle about 53 pixels below the drop, and its h edge colour must be 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The +53 shifts the target spot; for example, an anchor at Top
                                ' 300 and Left 100 accepts a drop with Top 237..257 and Left
                                ' 90..110.
                                If (triangle37_5.Top - (ctrl.Top) + 53) <= 10 And (triangle37_5.Top - (ctrl.Top) + 53) >= -10 And (triangle37_5.Left - (ctrl.Left)) <= 10 And (triangle37_5.Left - (ctrl.Left)) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece snaps to exactly 53 pixels above the anchor,
                                        ' at the same Left.
                                        triangle37_5.Top = ctrl.Top - 53
                                        triangle37_5.Left = ctrl.Left
                                        triangle37_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle37_5.Top = triangle37_2.Top
                                        triangle37_5.Left = triangle37_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next a
            ' After stacking above the anchor, look exactly 30 pixels to the left on the same row.
            ' The neighbour's d edge colour must be 3 or 4, and its number goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_5.Left - 30 = ctrl2.Left And triangle37_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle37_5.Top = triangle37_2.Top
                                            triangle37_5.Left = triangle37_2.Left
                                            triangle37_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If
            ' Then look exactly 30 pixels to the right. That neighbour's g edge colour must be 2
            ' or 4, its number goes to chiffre3g, and a match sets the same trd3 flag as the
            ' left-side check.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle37_5.Left + 30 = ctrl3.Left And triangle37_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle37_5.Top = triangle37_2.Top
                                            triangle37_5.Left = triangle37_2.Left
                                            triangle37_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next f
            End If
            ' Same overlap rejection as in the other two cases.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_5.Top = ctrl4.Top And triangle37_5.Left = ctrl4.Left And ctrl4.Name <> "triangle37_5" Then
                                    triangle37_5.Enabled = True
                                    triangle37_5.Top = triangle37_2.Top
                                    triangle37_5.Left = triangle37_2.Left
                                    triangle37_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' The first row pairs the anchor's chiffre2h with the piece's chiffre1b.
            If trg3 = 1 Then    'calcul
                Dim nom As New calculseul
                nom.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    nom.chiffre1.Text = chiffre2h
                    nom.chiffre2.Text = chiffre1b
                    nom.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        nom.chiffre1.Text = chiffre2h
                        nom.chiffre2.Text = chiffre1b
                    Else
                        nom.chiffre1.Text = chiffre1b
                        nom.chiffre2.Text = chiffre2h
                    End If
                    nom.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nom.chiffre1.Text = chiffre2h
                        nom.chiffre2.Text = chiffre1b
                    Else
                        nom.chiffre1.Text = chiffre1b
                        nom.chiffre2.Text = chiffre2h
                    End If
                    nom.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        nom.chiffre1.Text = chiffre2h
                        nom.chiffre2.Text = chiffre1b
                    Else
                        nom.chiffre1.Text = chiffre1b
                        nom.chiffre2.Text = chiffre2h
                    End If
                    nom.signe1.Text = ":"
                End If
                ' The second row uses chiffre3d and chiffre1g when trd3 is set.
                If trd3 = 1 Then
                    If operation = 1 Then
                        nom.chiffre3.Text = chiffre3d
                        nom.chiffre4.Text = chiffre1g
                        nom.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nom.chiffre3.Text = chiffre3d
                            nom.chiffre4.Text = chiffre1g
                        Else
                            nom.chiffre3.Text = chiffre1g
                            nom.chiffre4.Text = chiffre3d
                        End If
                        nom.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nom.chiffre3.Text = chiffre3d
                            nom.chiffre4.Text = chiffre1g
                        Else
                            nom.chiffre3.Text = chiffre1g
                            nom.chiffre4.Text = chiffre3d
                        End If
                        nom.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nom.chiffre3.Text = chiffre3d
                            nom.chiffre4.Text = chiffre1g
                        Else
                            nom.chiffre3.Text = chiffre1g
                            nom.chiffre4.Text = chiffre3d
                        End If
                        nom.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        nom.chiffre5.Text = chiffre4h
                        nom.chiffre6.Text = chiffre1b
                        nom.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            nom.chiffre5.Text = chiffre4h
                            nom.chiffre6.Text = chiffre1b
                        Else
                            nom.chiffre5.Text = chiffre1b
                            nom.chiffre6.Text = chiffre4h
                        End If
                        nom.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nom.chiffre5.Text = chiffre4h
                            nom.chiffre6.Text = chiffre1b
                        Else
                            nom.chiffre5.Text = chiffre1b
                            nom.chiffre6.Text = chiffre4h
                        End If
                        nom.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            nom.chiffre5.Text = chiffre4h
                            nom.chiffre6.Text = chiffre1b
                        Else
                            nom.chiffre5.Text = chiffre1b
                            nom.chiffre6.Text = chiffre4h
                        End If
                        nom.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    nom.chiffre3.Text = "/"
                    nom.chiffre4.Text = "/"
                    nom.resultat2.Text = "/"
                    nom.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    nom.chiffre5.Text = "/"
                    nom.chiffre6.Text = "/"
                    nom.resultat3.Text = "/"
                    nom.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    nom.total.Text = "/"
                    nom.total.Enabled = False
                End If
                ' Multiplier labels work as in the first case, only for rows whose flag is set.
                If chiffremultiple = 1 Then
                    nom.m1.Text = nombrechiffre & " x"
                    nom.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        nom.m3.Text = nombrechiffre & " x"
                        nom.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        nom.m5.Text = nombrechiffre & " x"
                        nom.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' One successful snap, in whichever case, adds one to the placed-triangle count, and
        ' compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no anchor was in range in any of the three cases, the piece returns to triangle37_2's
        ' position; it was never disabled, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle37_5.Top = triangle37_2.Top
            triangle37_5.Left = triangle37_2.Left
        End If
    End Sub

End Class
