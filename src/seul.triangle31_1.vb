' Handles the mouse release on tile triangle31_1 and decides whether the dropped tile fits against
' a tile already placed in Panel1. A right click swaps the tile for triangle31_2. Any other
' release first tries to attach the tile to the right of a placed tile, then to its left, then
' above it. Each later attempt runs only if no earlier one snapped. After a snap, the tile's other
' neighbours are checked and their digits are paired with this tile's own three digits in a new
' calculseul form, while any mismatch or overlap sends the tile back to triangle31_2's position.
' The work depends on shared form-level fields: couleur1 must be set before couleur_triangle so
' that couleur can be tested, chiffre must be set before chiffrage so that chiffred, chiffreg or
' chiffreh can be read, and the trg, trd and trh flags carry each result into the form-filling
' steps.
Imports AxTransPicture

Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only button 2 leaves early. Button 1 and any other button both run the full set of drop
    ''' checks, and only button 1 also clears _mouseDown.
    ''' </summary>
    Private Sub triangle31_1_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle31_1.MouseUpEvent
        ' Button 2 is the right button. The tile is swapped for triangle31_2, and the drop checks
        ' below do not run.
        If e.button = 2 Then
            triangle31_1.Visible = False
            triangle31_2.Visible = True
            triangle31_2.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for the left button, so a release of another button runs the
        ' checks below without touching it.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Every placement flag is cleared on each drop. trgN records whether attempt N (1 right, 2
        ' left, 3 above) snapped the tile, and trdN and trhN record whether a side or lower
        ' neighbour matched during that attempt, so nothing from an earlier drop can open extra
        ' rows in the form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These fixed values are this tile's own left, right and bottom digits. Each one becomes
        ' the second operand paired with a neighbour's digit in the calculseul form.
        chiffre1g = 2
        chiffre1d = 2
        chiffre1b = 8  'On réinitialise les chiffres centraux
        ' Do ... Loop Until tests after the body, so a runs from 1 to 61 inclusive and b takes
        ' only 2, 4 and 6. Only tiles with an even suffix are considered as anchors here.
        a = 1
        Do
            b = 2
            Do
                ' A name is built from the two counters, for example a = 12 and b = 4 gives
                ' "triangle12_4", and is then looked up by comparing it against every control in
                ' Panel1.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A control qualifies as an anchor only when it is disabled, which is how
                        ' placed tiles are marked, and its Top is more than one tile height above
                        ' socle1's Top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then  'si le triangle n'est pas bougé
                            ' Mid(triangle, 9, 12) skips the eight letters of "triangle" and keeps
                            ' the rest, so "triangle12_4" gives "12_4" and couleur1 becomes
                            ' "coul12_4d". The final letter selects the side being tested: d
                            ' right, g left, h top.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called right after couleur1 is set, and couleur
                            ' is tested straight afterwards. That order must be kept.
                            couleur_triangle()
                            ' The drop is accepted within 10 pixels either way of the point 30
                            ' pixels right of the anchor. For example, with an anchor at Top 100
                            ' and Left 200, the target is (100, 230), and a tile at Top 95 and
                            ' Left 238 gives differences of -5 and 8, so it matches.
                            If triangle31_1.Top - ctrl.Top <= 10 And triangle31_1.Top - ctrl.Top >= -10 And triangle31_1.Left - (ctrl.Left + 30) <= 10 And triangle31_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' A colour code of 2 or 4 allows contact on the anchor's right
                                ' side. Code 4 is accepted in all three side tests, while the
                                ' other three codes each allow only one side.
                                If couleur = 2 Or couleur = 4 Then  'droite
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the name put in chiffre, and its result
                                    ' is read from chiffred. For the anchor in the example above,
                                    ' that name is "coul12_4d".
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile snaps to exact coordinates so that the neighbour
                                    ' and overlap checks below can compare positions with plain
                                    ' equality. Disabling it marks it as placed. The scan keeps
                                    ' running after a match rather than stopping here.
                                    triangle31_1.Top = ctrl.Top
                                    triangle31_1.Left = ctrl.Left + 30
                                    triangle31_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the tile back to triangle31_2's
                                    ' position and leaves the handler, so no form opens and the
                                    ' counter does not change.
                                    triangle31_1.Top = triangle31_2.Top
                                    triangle31_1.Left = triangle31_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
                b = b + 2
            Loop Until b > 6
            a = a + 1
        Loop Until a > 61

        ' The neighbour searches run only after a snap, because they measure from the tile's new
        ' exact position.
        If trg1 = 1 Then
            c = 1
            Do
                d = 2
                Do
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is enough here because the tile was just snapped.
                                ' The neighbour must sit exactly 30 pixels to the right at the
                                ' same Top, and its left-side colour and digit are used.
                                If triangle31_1.Left + 30 = ctrl2.Left And triangle31_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then  'gauche
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's left digit is kept for the second row of
                                        ' the form, where it is paired with this tile's right
                                        ' digit chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour with the wrong colour undoes the snap.
                                        ' Enabled is set back to True so the tile can be dragged
                                        ' again. Digits already read stay in their fields, but no
                                        ' form is shown.
                                        triangle31_1.Top = triangle31_2.Top
                                        triangle31_1.Left = triangle31_2.Left
                                        triangle31_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    d = d + 2
                Loop Until d > 6
                c = c + 1
            Loop Until c > 61
        End If

        ' The lower neighbour must be exactly 53 pixels below at the same Left, and its top-side
        ' colour ("h") is tested against codes 1 and 4.
        If trg1 = 1 Then
            f = 1
            Do
                g = 2
                Do
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle31_1.Top + 53 = ctrl3.Top And triangle31_1.Left = ctrl3.Left Then  'bas
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' The lower tile's top digit is kept for the third row of
                                        ' the form, where it is paired with this tile's bottom
                                        ' digit chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle31_1.Top = triangle31_2.Top
                                        triangle31_1.Left = triangle31_2.Left
                                        triangle31_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    g = g + 2
                Loop Until g > 6
                f = f + 1
            Loop Until f > 61
        End If

        ' The overlap check scans only odd suffixes (i is 1, 3, 5) and skips triangle31_1 by name.
        ' It runs even when trg1 is 0, so an exact overlap at the raw drop position returns the
        ' tile before the left and top attempts are tried.
        h = 1
        Do
            i = 1
            Do
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Only an exact match of both Top and Left counts as an overlap. A
                            ' disabled tile at the same spot sends this tile back to
                            ' triangle31_2's position and ends the handler.
                            If triangle31_1.Top = ctrl4.Top And triangle31_1.Left = ctrl4.Left And ctrl4.Name <> "triangle31_1" Then
                                triangle31_1.Enabled = True
                                triangle31_1.Top = triangle31_2.Top
                                triangle31_1.Left = triangle31_2.Left
                                triangle31_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                i = i + 2
            Loop Until i > 5
            h = h + 1
        Loop Until h > 61

        If trg1 = 1 Then
            ' A new calculseul form is created for each successful drop, so several forms can be
            ' open at once.
            Dim calcul As New calculseul
            calcul.Show()
            ' Timer2 is started and valide is set to "1" before the fields are filled. Both are
            ' set on every successful snap, in all three attempts.
            Timer2.Enabled = True
            valide.Text = "1"
            ' The value of operation picks the sign: 1 "+", 2 "-", 3 "x", 4 ":". Any other value
            ' leaves the first row's operands and sign unset by this handler.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division the larger digit goes first. For example, chiffre2d
                ' = 5 and chiffre1g = 2 gives "5" then "2". On a tie the Else branch runs, which
                ' shows the same digit twice.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example, Rnd = 0.7 gives 2.4, then 2, which puts the tile's own digit
                ' first.
                Randomize()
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
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second row exists only when a right-hand neighbour matched. It pairs that
            ' neighbour's left digit with this tile's right digit and follows the same ordering
            ' rules as the first row.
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
            ' The third row pairs the lower neighbour's top digit with this tile's bottom digit,
            ' again ordered by operation.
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
            ' Rows with no neighbour show "/" and their answer box is disabled, so only the
            ' comparisons that exist can be answered.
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
            ' The total box is disabled only when both extra rows are missing, which means there
            ' is a single comparison and nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand gets the label nombrechiffre followed
            ' by " x". Labels for missing rows are left as they were.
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
        End If  '           GAUCHE

        ' The left attempt runs only if the right attempt did not snap. It repeats the same scan
        ' with the target point mirrored to 30 pixels left of the anchor.
        If trg1 = 0 Then   'le calcul se fait à gauche
            a = 1
            Do
                b = 2
                Do
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then  'si le triangle n'est pas bougé
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is 30 pixels left of the anchor, with the same
                                ' 10-pixel tolerance on both axes. The anchor's left side ("g")
                                ' must carry colour code 3 or 4.
                                If triangle31_1.Top - ctrl.Top <= 10 And triangle31_1.Top - ctrl.Top >= -10 And triangle31_1.Left - (ctrl.Left - 30) <= 10 And triangle31_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then  'gauche
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's left digit touches this tile's right side,
                                        ' so it is paired later with chiffre1d in the first row of
                                        ' calcul2.
                                        chiffre2g = chiffreg

                                        triangle31_1.Top = ctrl.Top
                                        triangle31_1.Left = ctrl.Left - 30
                                        triangle31_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here and is not cleared with the
                                        ' other flags at the start of the handler.
                                        gauche = 1  'dans le module pour la droite 
                                    Else
                                        triangle31_1.Top = triangle31_2.Top
                                        triangle31_1.Left = triangle31_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop Until b > 6
                a = a + 1
            Loop Until a > 61
            ' After a left snap, the side neighbour is the tile exactly 30 pixels further left at
            ' the same Top. Its right-side colour and digit are used.
            If trg2 = 1 Then
                c = 1
                Do
                    d = 2
                    Do
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle31_1.Left - 30 = ctrl2.Left And triangle31_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then  'droite
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' The left neighbour's right digit is kept for
                                            ' calcul2's second row, where it is paired with this
                                            ' tile's left digit chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle31_1.Top = triangle31_2.Top
                                            triangle31_1.Left = triangle31_2.Left
                                            triangle31_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop Until d > 6
                    c = c + 1
                Loop Until c > 61
            End If

            ' The lower-neighbour search is the same as in the right-hand attempt: exactly 53
            ' pixels below, top-side colour 1 or 4, digit kept in chiffre4h.
            If trg2 = 1 Then
                f = 1
                Do
                    g = 2
                    Do
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle31_1.Top + 53 = ctrl3.Top And triangle31_1.Left = ctrl3.Left Then 'bas
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle31_1.Top = triangle31_2.Top
                                            triangle31_1.Left = triangle31_2.Left
                                            triangle31_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop Until g > 6
                    f = f + 1
                Loop Until f > 61
            End If

            ' The overlap check is repeated because the left snap moved the tile to a new exact
            ' position that may coincide with an odd-suffix tile.
            h = 1
            Do
                i = 1
                Do
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_1.Top = ctrl4.Top And triangle31_1.Left = ctrl4.Left And ctrl4.Name <> "triangle31_1" Then
                                    triangle31_1.Enabled = True
                                    triangle31_1.Top = triangle31_2.Top
                                    triangle31_1.Left = triangle31_2.Left
                                    triangle31_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop Until i > 5
                h = h + 1
            Loop Until h > 61

            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    ' Row one of calcul2 pairs the anchor's left digit chiffre2g with this tile's
                    ' right digit chiffre1d, using the same ordering rules as calcul.
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                If trd2 = 1 Then
                    If operation = 1 Then
                        ' Row two pairs the left neighbour's right digit chiffre3d with this
                        ' tile's left digit chiffre1g.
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
                If trh2 = 1 Then
                    If operation = 1 Then
                        ' Row three pairs the lower neighbour's top digit with this tile's bottom
                        ' digit.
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
                ' Missing rows in calcul2 are filled with "/" and disabled, just as in calcul.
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
        '                                   HAUT
        If trg1 = 0 And trg2 = 0 Then   'le calcul se fait en haut
            ' The top attempt runs only when neither side attempt snapped. It looks for an anchor
            ' directly below the dropped tile.
            a = 1
            Do
                b = 2
                Do
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then  'si le triangle n'est pas bougé
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 places the target 53 pixels above the anchor at the
                                ' same Left. For example, with an anchor at Top 300, a tile at Top
                                ' 250 gives 250 - 300 + 53 = 3, which is within tolerance.
                                If triangle31_1.Top - ctrl.Top + 53 <= 10 And triangle31_1.Top - ctrl.Top + 53 >= -10 And triangle31_1.Left - ctrl.Left <= 10 And triangle31_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The anchor's top digit touches this tile's bottom side,
                                        ' so it is paired later with chiffre1b in calcul3's first
                                        ' row.
                                        chiffre2h = chiffreh

                                        ' The tile snaps to exactly 53 pixels above the anchor and
                                        ' is marked as placed with Enabled = False.
                                        triangle31_1.Top = ctrl.Top - 53
                                        triangle31_1.Left = ctrl.Left
                                        triangle31_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle31_1.Top = triangle31_2.Top
                                        triangle31_1.Left = triangle31_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop Until b > 6
                a = a + 1
            Loop Until a > 61
            If trg3 = 1 Then
                c = 1
                Do
                    d = 2
                    Do
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' After a top snap, the left neighbour is the tile exactly 30
                                    ' pixels to the left at the same Top. Its right-side colour
                                    ' must be 2 or 4.
                                    If triangle31_1.Left - 30 = ctrl2.Left And triangle31_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then  'droite 
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' The left neighbour's right digit is kept for
                                            ' calcul3's second row, where it is paired with this
                                            ' tile's left digit.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle31_1.Top = triangle31_2.Top
                                            triangle31_1.Left = triangle31_2.Left
                                            triangle31_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop Until d > 6
                    c = c + 1
                Loop Until c > 61
            End If

            If trg3 = 1 Then
                f = 1
                Do
                    g = 2
                    Do
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle31_1.Left + 30 = ctrl3.Left And triangle31_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle31_1.Top = triangle31_2.Top
                                            triangle31_1.Left = triangle31_2.Left
                                            triangle31_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop Until g > 6
                    f = f + 1
                Loop Until f > 61
            End If

            ' The overlap check is run a third time at the position set by the top snap.
            h = 1
            Do
                i = 1
                Do
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_1.Top = ctrl4.Top And triangle31_1.Left = ctrl4.Left And ctrl4.Name <> "triangle31_1" Then
                                    triangle31_1.Enabled = True
                                    triangle31_1.Top = triangle31_2.Top
                                    triangle31_1.Left = triangle31_2.Left
                                    triangle31_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop Until i > 5
                h = h + 1
            Loop Until h > 61

            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    ' Row one of calcul3 pairs the anchor's top digit chiffre2h with this tile's
                    ' bottom digit chiffre1b.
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
                If trd3 = 1 Then
                    If operation = 1 Then
                        ' Row two of calcul3 pairs chiffre3d with this tile's left digit
                        ' chiffre1g, using the same ordering rules as the other forms.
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
                ' Missing rows in calcul3 are filled with "/" and disabled, just as in the other
                ' two forms.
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
        ' Because each later attempt is gated on the earlier ones failing, at most one trg flag
        ' can be 1, so a successful drop adds exactly one to the counter.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no attempt snapped, the tile returns to triangle31_2's position. Enabled was never
        ' changed on this path, so the tile keeps whatever state it had.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle31_1.Top = triangle31_2.Top
            triangle31_1.Left = triangle31_2.Left
        End If
    End Sub
End Class
