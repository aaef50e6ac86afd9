' Handles the release of the triangle28_1 piece on Panel1 by fitting it against placed pieces,
' which are disabled Panel1 controls named "triangle<n>_<2|4|6>". Three attachments are tried in
' turn: 30 px right of a placed piece, 30 px left of one, then 53 px above one. For each,
' couleur_triangle supplies the facing edge's colour and chiffrage its number, both through shared
' string fields. After a snap, further neighbours are checked and an occupied spot is refused;
' then a calculseul window pairs this piece's fixed edge numbers with the neighbours' numbers.
' Rejected or unmatched drops return the piece to triangle28_2's position.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over the piece. The Enabled flag doubles as a placed marker:
    ''' every scan below only considers disabled controls, and a successful snap disables
    ''' triangle28_1.
    ''' </summary>
    Private Sub triangle28_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_1.MouseUpEvent
        ' Button 2 swaps the visible piece, hiding triangle28_1 and showing triangle28_2 on top,
        ' and no placement is attempted.
        If e.button = 2 Then
            triangle28_1.Visible = False
            triangle28_2.Visible = True
            triangle28_2.BringToFront()
            Exit Sub
        End If
        ' Only button 1 ends the drag state; any other button value except 2 still falls through
        ' to the placement checks below.
        If e.button = 1 Then _mouseDown = False

        ' All nine attachment flags start at 0 so that the later tests and the form fill reflect
        ' only what this drop found. trg1, trg2 and trg3 mark which of the three snap modes
        ' succeeded, and the trd and trh flags mark the second and third neighbours found for that
        ' mode.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge numbers of this piece. Each becomes one operand of a calculseul row, paired
        ' with the number on the neighbour edge it faces; for example, chiffre1g is paired with
        ' the d value of the piece it snaps to in the first mode.
        chiffre1g = 7
        chiffre1d = 1
        chiffre1b = 8
        ' First mode: place the piece 30 px to the right of a placed piece. Only the even suffixes
        ' 2, 4 and 6 are scanned, for indices 1 to 61.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Every control on Panel1 is compared by name for each generated name, so this
                ' scan makes 183 passes over the panel's controls.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Candidates must be placed (disabled) and sit higher than socle1 by more
                        ' than one piece height. With socle1.Top at 500 and triangle1_1.Height at
                        ' 53, a piece at Top 446 qualifies and one at 447 does not.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 keeps the part after "triangle", so
                            ' triangle12_4 gives the key "coul12_4d". The trailing letter selects
                            ' which edge of that piece is read.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle takes its input from couleur1, and couleur is read
                            ' right after the call, so couleur1 must be set first.
                            couleur_triangle()
                            ' Snap window of ±10 px on each axis around the target (ctrl.Left +
                            ' 30, ctrl.Top). With ctrl at (200, 100), a drop at Left 236, Top 95
                            ' gives differences of 6 and -5 and matches.
                            If triangle28_1.Top - ctrl.Top <= 10 And triangle28_1.Top - ctrl.Top >= -10 And triangle28_1.Left - (ctrl.Left + 30) <= 10 And triangle28_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Edge colours 2 and 4 are accepted on this side. Any other colour
                                ' at a matching spot rejects the drop at once: the piece is
                                ' returned, and every later check and the form are skipped.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    ' chiffrage is driven the same way as couleur_triangle: it
                                    ' reads chiffre and leaves the edge number in chiffred, which
                                    ' is kept as the first operand of row 1.
                                    chiffre2d = chiffred
                                    triangle28_1.Top = ctrl.Top
                                    triangle28_1.Left = ctrl.Left + 30
                                    triangle28_1.Enabled = False
                                    ' Setting trg1 keeps the second and third modes from running
                                    ' and enables the neighbour checks and the form for this mode.
                                    trg1 = 1
                                Else
                                    ' Rejection here happens before the piece is disabled, so only
                                    ' its position needs restoring.
                                    triangle28_1.Top = triangle28_2.Top
                                    triangle28_1.Left = triangle28_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'triangle a gauche
        If trg1 = 1 Then
            ' Second neighbour for the first mode is a placed piece exactly 30 px right of the new
            ' position at the same Top. Unlike the snap, this test needs exact equality, which the
            ' snapped coordinates make possible.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' No socle1 height limit applies to neighbour candidates, only to snap
                            ' targets.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle28_1.Left + 30 = ctrl2.Left And triangle28_1.Top = ctrl2.Top Then
                                    ' Colours 3 and 4 are accepted on a g edge. A mismatch undoes
                                    ' the snap entirely: the position is restored and Enabled is
                                    ' set back to True, so the piece no longer counts as placed.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle28_1.Top = triangle28_2.Top
                                        triangle28_1.Left = triangle28_2.Left
                                        triangle28_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'end triangle a gauche
        'triangle a droite
        If trg1 = 1 Then
            ' Third neighbour for the first mode is a placed piece exactly 53 px below at the same
            ' Left. It is read through its h edge and accepted for colours 1 or 4, and its number
            ' goes to chiffre4h for row 3.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle28_1.Top + 53 = ctrl3.Top And triangle28_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle28_1.Top = triangle28_2.Top
                                        triangle28_1.Left = triangle28_2.Left
                                        triangle28_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'end triangle a droite
        'triangle enleve
        For h = 1 To 61
            ' Overlap guard: the odd suffixes 1, 3 and 5 are scanned. A disabled one at exactly
            ' the piece's position means the spot is taken, so the drop is undone and the sub ends
            ' before any form opens or the counter changes.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle28_1 itself has an odd suffix and has just been disabled at
                            ' this very position, so its own name must be excluded or every snap
                            ' would be refused.
                            If triangle28_1.Top = ctrl4.Top And triangle28_1.Left = ctrl4.Left And ctrl4.Name <> "triangle28_1" Then
                                triangle28_1.Enabled = True
                                triangle28_1.Top = triangle28_2.Top
                                triangle28_1.Left = triangle28_2.Left
                                triangle28_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'end triangle enleve
        If trg1 = 1 Then
            ' A new calculseul window is created for each accepted drop. Row 1 is always filled
            ' because trg1 is 1; rows 2 and 3 are filled only when trd1 or trh1 found a neighbour.
            Dim calculseul1 As New calculseul

            calculseul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the operator written into signe1: 1 addition, 2 subtraction, 3
            ' multiplication, 4 division. Any other value leaves row 1's numbers and sign
            ' untouched.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the operand that compares greater goes first, so chiffre2d 3 and
                ' chiffre1g 7 give "7 - 3". Equal values take the Else branch, which shows the
                ' same numbers.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Int(2 * Rnd() + 1) is 1 or 2 because Rnd returns values in [0, 1). It randomly
                ' picks which factor is shown first, which does not change the product.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, greater first.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' Row 2 follows the same four-way operator choice, pairing the right neighbour's
            ' chiffre3g with this piece's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b by the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' Rows without a neighbour are shown as "/" and their answer fields disabled, so only
            ' rows with real operands remain answerable.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' The total field is disabled only when row 1 is the sole row.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of the filled rows receive nombrechiffre
            ' followed by " x". Row 1 always gets them; rows 2 and 3 get them only if present.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        'end 21 triangle depart
        If trg1 = 0 Then 'triangle depart
            ' Second mode, reached only when no candidate fell inside the first mode's snap
            ' window, since any candidate there either snapped or ended the sub. The piece is
            ' placed 30 px to the left of a placed piece, whose g edge is read and accepted for
            ' colours 3 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is (ctrl.Left - 30, ctrl.Top) with the same ±10 px
                                ' tolerance. With ctrl at (200, 100), a drop at (165, 104) gives
                                ' differences of -5 and 4 and matches.
                                If triangle28_1.Top - ctrl.Top <= 10 And triangle28_1.Top - ctrl.Top >= -10 And triangle28_1.Left - (ctrl.Left - 30) <= 10 And triangle28_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle28_1.Top = ctrl.Top
                                        triangle28_1.Left = ctrl.Left - 30
                                        triangle28_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle28_1.Top = triangle28_2.Top
                                        triangle28_1.Left = triangle28_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'triangle a gauche
            If trg2 = 1 Then
                ' Second neighbour for this mode is a placed piece exactly 30 px further left,
                ' read on its d edge and accepted for colours 2 or 4. Its number becomes chiffre3d
                ' for row 2.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle28_1.Left - 30 = ctrl2.Left And triangle28_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle28_1.Top = triangle28_2.Top
                                            triangle28_1.Left = triangle28_2.Left
                                            triangle28_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'end triangle a gauche
            'triangle a droite
            If trg2 = 1 Then
                ' Third neighbour uses the same below-by-53 rule as the first mode, again filling
                ' chiffre4h.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' Exact Top + 53 equality matches the 53 px offset that the
                                    ' third mode's snap produces.
                                    If triangle28_1.Top + 53 = ctrl3.Top And triangle28_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle28_1.Top = triangle28_2.Top
                                            triangle28_1.Left = triangle28_2.Left
                                            triangle28_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'end triangle a droite
            'triangle enleve
            For h = 1 To 61
                ' Same overlap guard as in the first mode, applied to this mode's position.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_1.Top = ctrl4.Top And triangle28_1.Left = ctrl4.Left And ctrl4.Name <> "triangle28_1" Then
                                    triangle28_1.Enabled = True
                                    triangle28_1.Top = triangle28_2.Top
                                    triangle28_1.Left = triangle28_2.Left
                                    triangle28_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'end triangle enleve

            If trg2 = 1 Then
                ' This window is filled the same way as the first mode's, with the roles of the
                ' left and right edges swapped.
                Dim calculseul2 As New calculseul

                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' Row 1 pairs the left-snap edge number chiffre2g with chiffre1d; the operator
                ' rules are the same as before.
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If
                ' Row 2 pairs chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 pairs chiffre4h with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked with "/" as in the first mode.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If ' end triangle depart

        ' Third mode, tried only after the first two both found nothing: the piece is placed 53 px
        ' above a placed piece, whose h edge is read and accepted for colours 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The expression is near 0 when the piece sits about 53 px above
                                ' ctrl: ctrl at Top 300 and a drop at Top 240 give 240 - 300 + 53
                                ' = -7, inside ±10. Left must also be within 10 px of ctrl.Left.
                                If triangle28_1.Top - ctrl.Top + 53 <= 10 And triangle28_1.Top - ctrl.Top + 53 >= -10 And triangle28_1.Left - ctrl.Left <= 10 And triangle28_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap places the piece exactly 53 px above, the same
                                        ' offset the below-neighbour checks of the other modes
                                        ' test for.
                                        triangle28_1.Top = ctrl.Top - 53
                                        triangle28_1.Left = ctrl.Left
                                        triangle28_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle28_1.Top = triangle28_2.Top
                                        triangle28_1.Left = triangle28_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'end 21 triangle depart
            'triangle a droite
            If trg3 = 1 Then
                ' Left-hand neighbour for this mode is a piece 30 px to the left, read on its d
                ' edge and accepted for colours 2 or 4. Its number fills chiffre3d and sets trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle28_1.Left - 30 = ctrl2.Left And triangle28_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle28_1.Top = triangle28_2.Top
                                            triangle28_1.Left = triangle28_2.Left
                                            triangle28_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'end triangle a droite
            'triangle a gauche
            If trg3 = 1 Then
                ' Right-hand neighbour, 30 px to the right, is read on its g edge and accepted for
                ' colours 3 or 4. It stores chiffre3g and sets the same trd3 flag as the left one.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle28_1.Left + 30 = ctrl3.Left And triangle28_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle28_1.Top = triangle28_2.Top
                                            triangle28_1.Left = triangle28_2.Left
                                            triangle28_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'end triangle a gauche
            'triangle enleve
            For h = 1 To 61
                ' Same overlap guard, applied to the position 53 px above the target.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_1.Top = ctrl4.Top And triangle28_1.Left = ctrl4.Left And ctrl4.Name <> "triangle28_1" Then
                                    triangle28_1.Enabled = True
                                    triangle28_1.Top = triangle28_2.Top
                                    triangle28_1.Left = triangle28_2.Left
                                    triangle28_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'end triangle enleve


            If trg3 = 1 Then
                ' Row 1 of this window pairs chiffre2h, the number of the piece below, with
                ' chiffre1b.
                Dim calculseul3 As New calculseul

                calculseul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                ' Row 2 is built from chiffre3d and chiffre1g whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If
                ' Absent rows are blanked as in the other modes.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If 'end fin programme

        ' The placed-piece counter goes up once per accepted drop, whichever mode snapped. Refused
        ' drops have already left the sub and do not count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' A drop that matched no snap window in any mode is not refused outright. The piece is
        ' moved back onto triangle28_2's position, and since it was never disabled it stays free.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle28_1.Top = triangle28_2.Top
            triangle28_1.Left = triangle28_2.Left
        End If
    End Sub
End Class
