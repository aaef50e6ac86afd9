' Handles the mouse release of the draggable piece triangle14_1 on the board in Panel1. It tries
' to fit the piece against disabled, already placed pieces and, when it fits, opens a calculseul
' window holding one to three arithmetic exercises built from the numbers on the touching edges.
' Three placement cases are tried in a fixed order, and each has four steps: a tolerant snap to a
' first neighbour, exact-position checks for two further neighbours, an overlap check, and the
' filling of the exercise window. Edge colours and numbers come from couleur_triangle and
' chiffrage: couleur1 or chiffre must hold a name such as "coul14_2d" before each call, and
' couleur, chiffred, chiffreg or chiffreh are read right after it. A mismatch sends the piece back
' to triangle14_2's position and ends the handler, while a fit leaves the piece disabled and
' increments compteurtriangle.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Everything below depends on where the piece was released: its position is read from
    ''' triangle14_1.top and left, compared with the placed pieces, and possibly overwritten to snap
    ''' it into place.
    ''' </summary>
    Private Sub triangle14_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle14_1.MouseUpEvent
        ' maj : 26-10-2011
        ' correction lors du déplacement du triangle à gauche haut  et bas défectueux 
        ' ( triangle14 venant de gauche...il allait vers haut droite : il considérait le triangle bas droit ???? )
        If e.button = 2 Then
            triangle14_1.Visible = False
            triangle14_2.Visible = True
            triangle14_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; the fitting below runs for every button value
        ' except 2.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Nine flags record, per case, whether the first neighbour (trg), the second (trd) and the
        ' third (trh) matched; suffixes 1, 2 and 3 name the three placement cases. They must be
        ' zero here because each case and the final checks test them for 0.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own edge numbers: chiffre1g is paired with a neighbour's "d"
        ' number, chiffre1d with a "g" number and chiffre1b with an "h" number. For example, a
        ' first neighbour whose "d" number is 4 gives the pair 4 and 6 in case 1.
        chiffre1g = 6
        chiffre1d = 6
        chiffre1b = 9
        ' Case 1 scan: the names triangle1_2 to triangle61_6 with an even suffix of 2, 4 or 6 are
        ' built (183 names), and each is matched against every control in Panel1 by name.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls ' parcours des triangles sur le plateau
                    If ctrl.name = triangle Then
                        ' Only placed pieces count (Enabled False), and only those whose top is
                        ' less than socle1's top minus triangle1_1's height; with socle1.top 500
                        ' and a height of 53, for example, the control's top must be below 447.
                        If ctrl.enabled = False And ctrl.top < socle1.top - triangle1_1.height Then
                            ' Mid$ from position 9 drops the eight letters of "triangle", so
                            ' "triangle14_2" gives "coul14_2d"; the length 12 just takes whatever
                            ' remains.
                            couleur1 = "coul" & Mid$(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Tolerant snap: the piece must be within 10 units, both ways, of the
                            ' spot 30 to the right of the control at the same top. For example, a
                            ' control at left 100, top 200 and a piece dropped at left 138, top
                            ' 195 give 138 - 130 = 8 and 195 - 200 = -5, both inside, so the piece
                            ' is snapped to left 130, top 200.
                            If triangle14_1.top - ctrl.top <= 10 And triangle14_1.top - ctrl.top >= -10 And triangle14_1.left - (ctrl.left + 30) <= 10 And triangle14_1.left - (ctrl.left + 30) >= -10 Then
                                ' Colour codes 1 and 4 are accepted on the neighbour's "d" edge;
                                ' any other code rejects the drop at once, before the remaining
                                ' controls are looked at.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid$(triangle, 9, 12) & "d"
                                    ' chiffrage reads the name in chiffre and its result is taken
                                    ' from chiffred, which is stored in chiffre2d before the later
                                    ' neighbour lookups call chiffrage again.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle14_1.top = ctrl.top
                                    triangle14_1.left = ctrl.left + 30
                                    ' Disabling marks the piece as placed, which is the same state
                                    ' the scans require of neighbours; the scan keeps going
                                    ' afterwards, so a later matching control can snap the piece
                                    ' again.
                                    triangle14_1.enabled = False
                                    ' trg1 selects case 1 and suppresses cases 2 and 3, which only
                                    ' run while trg1 is 0.
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece jumps back to triangle14_2's
                                    ' position and the handler ends before the counter or any
                                    ' exercise is touched.
                                    triangle14_1.top = triangle14_2.top
                                    triangle14_1.left = triangle14_2.left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        ' The second neighbour for case 1 must sit exactly 30 to the right of the snapped piece at
        ' the same top; there is no 10-unit tolerance here.
        If trg1 = 1 Then ' CAS grand-mère à droite
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.name = triangle2 Then
                            ' Unlike the first scan, neighbours here are not limited by socle1's
                            ' position; only Enabled False is required.
                            If ctrl2.enabled = False Then
                                ' This time the neighbour's "g" edge is looked up, and it must
                                ' have colour 3 or 4.
                                couleur1 = "coul" & Mid$(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle14_1.left + 30 = ctrl2.left And triangle14_1.top = ctrl2.top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with the piece's chiffre1d in
                                        ' the second exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A wrong colour on this neighbour undoes the snap: the
                                        ' piece returns to triangle14_2's position and is enabled
                                        ' again before the handler ends.
                                        triangle14_1.top = triangle14_2.top
                                        triangle14_1.left = triangle14_2.left
                                        triangle14_1.enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        ' Third neighbour for case 1: a placed piece exactly 53 lower (top + 53) at the same left,
        ' judged by its "h" edge with colour 2 or 4; its number lands in chiffre4h for the third
        ' exercise row.
        If trg1 = 1 Then ' CAS grand-mère en haut
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.name = triangle3 Then
                            If ctrl3.enabled = False Then
                                couleur1 = "coul" & Mid$(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle14_1.top + 53 = ctrl3.top And triangle14_1.left = ctrl3.left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle14_1.top = triangle14_2.top
                                        triangle14_1.left = triangle14_2.left
                                        triangle14_1.enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        ' Overlap check, run after the neighbour checks: any placed control with an odd suffix of
        ' 1, 3 or 5 at exactly the piece's top and left means the spot is taken, and the piece
        ' goes back to triangle14_2's position. The name test skips triangle14_1 because, once
        ' disabled by the snap, the piece would otherwise match itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.name = triangle4 Then
                        If ctrl4.enabled = False Then
                            If triangle14_1.top = ctrl4.top And triangle14_1.left = ctrl4.left And ctrl4.name <> "triangle14_1" Then
                                triangle14_1.enabled = True
                                triangle14_1.top = triangle14_2.top
                                triangle14_1.left = triangle14_2.left
                                triangle14_1.enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h
        If trg1 = 1 Then
            ' Case 1 exercise window: a new calculseul is shown modelessly, so its fields are
            ' filled right after Show and the handler returns while the window stays open.
            Dim calc As New calculseul()
            calc.Show()
            ' operation selects the arithmetic, judging by the sign written to signe1: 1 adds, 2
            ' subtracts, 3 multiplies and 4 divides. Any other value leaves the first row's fields
            ' untouched.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the difference cannot be
                ' negative: a neighbour number of 4 against the piece's 6 shows "6 - 4".
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then ' maj 22/06/2010
                ' The order of the factors is random. Rnd returns a value in [0, 1), so Int(2 *
                ' Rnd() + 1) is 1 or 2, each about half the time, and a result of 2 swaps the
                ' factors. Randomize reseeds from the system timer on each call.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first; for example, 3 and 9 show "9 : 3".
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If
            ' The second row is filled only when the second neighbour matched; it pairs chiffre3g
            ' with chiffre1d under the same four rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() ' maj 22/06/2010
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If
            End If
            ' The third row pairs chiffre4h with chiffre1b; for example, 2 against 9 gives "9 - 2"
            ' when subtracting.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4h
                    calc.chiffre6.Text = chiffre1b
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() ' maj 22/06/2010
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour is marked with "/" in both number fields and its answer
            ' box, and that answer box is disabled.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' With only the first pair present the total box is disabled as well, so a total is
            ' offered only when at least two rows exist.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the two number labels of each active row get
            ' nombrechiffre followed by " x"; rows marked "/" are left as they are.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '----------------------------------------------------------- si pas trg1 , on examine les autres cas
        If trg1 = 0 Then
            ' Case 2, tried only when case 1 did not snap, is the mirror image: the piece is
            ' snapped 30 to the left of a placed control, and the control's "g" edge must have
            ' colour 3 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls ' parcours des triangles sur le plateau
                        If ctrl.name = triangle Then
                            If ctrl.enabled = False And ctrl.top < socle1.top - triangle1_1.height Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is the same ±10 window, centred 30 to the left. For
                                ' example, a control at left 200, top 100 and a piece at left 175,
                                ' top 104 give 175 - 170 = 5 and 4, so the piece moves to left
                                ' 170, top 100.
                                If triangle14_1.top - ctrl.top <= 10 And triangle14_1.top - ctrl.top >= -10 And triangle14_1.left - (ctrl.left - 30) <= 10 And triangle14_1.left - (ctrl.left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is paired with the piece's chiffre1d in the
                                        ' first row.
                                        chiffre2g = chiffreg
                                        triangle14_1.top = ctrl.top
                                        triangle14_1.left = ctrl.left - 30
                                        triangle14_1.enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case and is not read in this
                                        ' handler.
                                        gauche = 1
                                    Else
                                        triangle14_1.top = triangle14_2.top
                                        triangle14_1.left = triangle14_2.left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' Case 2 second neighbour: exactly 30 to the left at the same top, with its "d" edge
            ' in colour 1 or 4; its number goes to chiffre3d and is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle14_1.left - 30 = ctrl2.left And triangle14_1.top = ctrl2.top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle14_1.top = triangle14_2.top
                                            triangle14_1.left = triangle14_2.left
                                            triangle14_1.enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The case 2 third neighbour follows the same rule as in case 1: 53 lower at the same
            ' left, with an "h" edge of colour 2 or 4 and its number stored in chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle14_1.top + 53 = ctrl3.top And triangle14_1.left = ctrl3.left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle14_1.top = triangle14_2.top
                                            triangle14_1.left = triangle14_2.left
                                            triangle14_1.enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' This is the same overlap check as in case 1, now for the position chosen by case 2;
            ' when case 2 did not snap, it tests the drop position as it is.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle14_1.top = ctrl4.top And triangle14_1.left = ctrl4.left And ctrl4.name <> "triangle14_1" Then
                                    triangle14_1.enabled = True
                                    triangle14_1.top = triangle14_2.top
                                    triangle14_1.left = triangle14_2.left
                                    triangle14_1.enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' The case 2 exercise window is built like the one above, but from chiffre2g with
            ' chiffre1d, chiffre3d with chiffre1g, and chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calc As New calculseul()
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() ' maj 22/06/2010
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() ' maj 22/06/2010
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() ' maj 22/06/2010
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Case 3, tried only when neither side case snapped, fits the piece 53 above a placed
        ' control, judged by that control's "h" edge with colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls ' parcours des triangles sur le plateau
                        If ctrl.name = triangle Then
                            If ctrl.enabled = False And ctrl.top < socle1.top - triangle1_1.height Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The tolerance test uses top - ctrl.top + 53. For example, with
                                ' the control at top 300, left 80 and the piece dropped at top
                                ' 240, left 85, the values are 240 - 300 + 53 = -7 and 5, both
                                ' inside ±10, so the piece is set to top 247, left 80.
                                If triangle14_1.top - ctrl.top + 53 <= 10 And triangle14_1.top - ctrl.top + 53 >= -10 And triangle14_1.left - ctrl.left <= 10 And triangle14_1.left - ctrl.left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is paired with the piece's chiffre1b in the
                                        ' first row.
                                        chiffre2h = chiffreh
                                        triangle14_1.top = ctrl.top - 53
                                        triangle14_1.left = ctrl.left
                                        triangle14_1.enabled = False
                                        trg3 = 1
                                    Else
                                        triangle14_1.top = triangle14_2.top
                                        triangle14_1.left = triangle14_2.left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' After the snap above a control, the neighbour to the left is checked first: it must
            ' be exactly 30 to the left at the same top, with a "d" edge of colour 1 or 4, and its
            ' number goes into chiffre3d.
            If trg3 = 1 Then ' on examine d'abord si la grand-mère en bas 
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle14_1.left - 30 = ctrl2.left And triangle14_1.top = ctrl2.top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle14_1.top = triangle14_2.top
                                            triangle14_1.left = triangle14_2.left
                                            triangle14_1.enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The neighbour to the right is checked next: 30 to the right with a "g" edge of
            ' colour 3 or 4. Its number goes to chiffre3g, but it raises the same trd3 flag as the
            ' left neighbour, and the second row below reads chiffre3d and chiffre1g.
            If trg3 = 1 Then ' on examine ensuite si la grand-mère à gauche
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle14_1.left + 30 = ctrl3.left And triangle14_1.top = ctrl3.top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle14_1.top = triangle14_2.top
                                            triangle14_1.left = triangle14_2.left
                                            triangle14_1.enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' This overlap check for the case 3 position is identical to the two before it.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle14_1.top = ctrl4.top And triangle14_1.left = ctrl4.left And ctrl4.name <> "triangle14_1" Then
                                    triangle14_1.enabled = True
                                    triangle14_1.top = triangle14_2.top
                                    triangle14_1.left = triangle14_2.left
                                    triangle14_1.enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Case 3 exercise window: the first row is chiffre2h against chiffre1b, and the second
            ' row is chiffre3d against chiffre1g when trd3 is set.
            If trg3 = 1 Then
                Dim calc As New calculseul()
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2h
                    calc.chiffre2.Text = chiffre1b
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() ' maj 22/06/2010
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() ' maj 22/06/2010
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If
                ' trh3 is only ever set to 0 at the top of the handler, so in case 3 this block is
                ' skipped and the third row is filled with "/" below.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() ' maj 22/06/2010
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter rises once per successful fit, whichever case snapped, and compteur shows
        ' the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' When no case snapped, the piece is moved back to triangle14_2's position, so a drop away
        ' from every placed piece does not leave it where it was released.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then ' correction 27-12-2009
            triangle14_1.top = triangle14_2.top
            triangle14_1.left = triangle14_2.left
        End If
    End Sub

End Class
