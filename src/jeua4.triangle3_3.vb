' Handles the release of the triangle3_3 tile on the jeua4 form. It tries to snap the tile next to
' a placed even-numbered triangle, checks that each touching edge has an accepted couleur code,
' and, once the drop is accepted, opens a calculseul form with one arithmetic row per matched
' edge. Three placement attempts run in order: the tile to the right of a triangle, to its left,
' then above it. A later attempt runs only if no earlier one snapped. Shared fields carry the
' state: couleur1/couleur go through couleur_triangle, chiffre goes through chiffrage into
' chiffreg, chiffred or chiffreh, and operation picks the sign.
Imports System.Media
Imports AxTransPicture

Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' For this control, button 1 is the left button and 2 is the right one. A right click hides
    ''' this tile and brings triangle3_4 to the front, and the placement checks below do not run for
    ''' triangle3_3.
    ''' </summary>
    Private Sub triangle3_3_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle3_3.MouseUpEvent
        ' Right-button handling comes before the flag reset, so swapping to triangle3_4 leaves
        ' every tr* flag and chiffre value from the previous drop as it was.
        If e.button = 2 Then
            triangle3_3.Visible = False
            triangle3_4.Visible = True
            triangle3_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; any other button value falls through and still
        ' runs the placement checks with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags start at 0 on each release. Each attempt has a trg flag for the snap
        ' itself, a trd flag for a side neighbour and a trh flag for a neighbour below; later code
        ' reads them to choose which exercise rows to fill and whether the tile goes back.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These fixed values belong to triangle3_3's own edges: chiffre1g (1) is paired with a
        ' triangle on its left, chiffre1d (7) with one on its right and chiffre1b (6) with one
        ' below, as the offsets in the three attempts show.
        chiffre1g = 1
        chiffre1d = 7
        chiffre1b = 6
        ' Attempt 1 looks for a placed triangle on the tile's left. Names triangleA_B are built
        ' for A from 1 to 61 and B in 2, 4, 6, which gives 183 names, and Panel1.Controls is
        ' scanned in full for each, so only controls with one of these names are considered.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must be disabled, the state this handler gives triangle3_3
                        ' once it snaps, and its Top must be above socle1.Top minus
                        ' triangle1_1.Height; for example, with socle1.Top at 500 and a height of
                        ' 50, only Top values under 450 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starts at character 9, just after the eight letters of
                            ' "triangle", and takes up to 12 characters, so "triangle12_4" gives
                            ' "12_4" and couleur1 becomes "coul12_4d". couleur_triangle is called
                            ' with this value in couleur1, and its answer is read from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop is accepted within 10 pixels either way of the spot 30
                            ' pixels right of the candidate. With the candidate at Left 100, Top
                            ' 200, a tile at Left 137, Top 205 gives differences of 7 and 5 and
                            ' snaps to 130, 200; Left 141 gives 11 and is ignored.
                            If triangle3_3.Top - ctrl.Top <= 10 And triangle3_3.Top - ctrl.Top >= -10 And triangle3_3.Left - (ctrl.Left + 30) <= 10 And triangle3_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 1 and 4 are accepted for this edge. Attempt 2 accepts 3 or
                                ' 4 on a "g" code and attempt 3 accepts 2 or 4 on an "h" code, so
                                ' code 4 passes in every direction.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage is called with the name in chiffre, and the value
                                    ' used is taken from chiffred afterwards; it becomes the
                                    ' neighbour's operand in row one.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters because the neighbour
                                    ' checks below compare positions with = and fixed offsets of
                                    ' 30 and 53, so a tile that was not snapped would find no
                                    ' neighbours.
                                    triangle3_3.Top = ctrl.Top
                                    triangle3_3.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the state
                                    ' the candidate tests look for.
                                    triangle3_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A close drop onto an edge with a wrong code sends the tile
                                    ' back to triangle3_2's coordinates and ends the handler, so
                                    ' no later attempt and no counter update runs.
                                    triangle3_3.Top = triangle3_2.Top
                                    triangle3_3.Left = triangle3_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Side neighbour for attempt 1: a placed even-numbered triangle exactly 30 pixels right of
        ' the snapped tile, at the same Top. The socle1 height test does not apply here.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's "g" code is checked, since that edge
                                ' touches the tile's right side. The value stored in chiffre3g is
                                ' later paired with chiffre1d (7) in row two.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle3_3.Left + 30 = ctrl2.Left And triangle3_3.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour with a wrong code undoes the snap. It also
                                        ' re-enables the tile so it no longer counts as placed,
                                        ' and ends the handler with no exercise shown.
                                        triangle3_3.Top = triangle3_2.Top
                                        triangle3_3.Left = triangle3_2.Left
                                        triangle3_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Lower neighbour for attempt 1: it must sit exactly 53 pixels below the tile at the same
        ' Left, and its "h" code must be 2 or 4. Its value, taken through chiffreh, goes to
        ' chiffre4h for row three against chiffre1b (6).
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle3_3.Top + 53 = ctrl3.Top And triangle3_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle3_3.Top = triangle3_2.Top
                                        triangle3_3.Left = triangle3_2.Left
                                        triangle3_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check against odd-numbered triangles (B = 1, 3, 5): any placed one at exactly
        ' the tile's Top and Left undoes the drop. The name test leaves out triangle3_3, which is
        ' odd-numbered and was just disabled by the snap, so it would otherwise always match
        ' itself. The handler exits before any form is shown or the count changes.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle3_3.Top = ctrl4.Top And triangle3_3.Left = ctrl4.Left And ctrl4.Name <> "triangle3_3" Then
                                triangle3_3.Enabled = True
                                triangle3_3.Top = triangle3_2.Top
                                triangle3_3.Left = triangle3_2.Left
                                triangle3_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The exercise form opens only after every rejection path is passed. Row one is always
        ' filled; rows two and three are filled only when trd1 or trh1 is set.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' operation selects the sign: 1 gives "+", 2 "-", 3 "x" and 4 ":". Any other value
            ' leaves the row's operands and sign unset here.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the larger operand goes first, so chiffre2d 4 against chiffre1g 1 reads
                ' 4 - 1. When the two are equal, the else branch puts chiffre1g first, which shows
                ' the same numbers.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal odds. 1 keeps the neighbour's value first; 2 swaps the operands.
                ' Randomize reseeds from the system timer before each draw.
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger operand first; for example, chiffre2d 3 against
                ' chiffre1g 1 gives 3 : 1.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' Row two pairs the right-hand neighbour's chiffre3g with this tile's chiffre1d,
            ' following the same sign rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre1d fixed at 7, a neighbour value of 9 gives 9 - 7, while 5 gives
                    ' 7 - 5.
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the lower neighbour's chiffre4h with chiffre1b (6) in the same way.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre4h 2 against chiffre1b 6 falls to the else branch and
                    ' shows 6 - 2.
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If
            ' Rows with no matching neighbour are filled with "/" and their result box is
            ' disabled, so only rows backed by a real edge can be answered.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' With neither extra row, the total box is disabled too, leaving row one as the only
            ' answer field.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active operand gets a multiplier label built from
            ' nombrechiffre, so 3 gives "3 x". m3/m4 and m5/m6 follow the same trd1 and trh1 rules
            ' as the operands.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Attempt 2 runs only if attempt 1 did not snap. It looks for a placed triangle on the
        ' tile's right, aiming at the spot 30 pixels left of the candidate with the same 10-pixel
        ' margin.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The candidate's "g" code is checked here, since its edge faces
                                ' the tile's right side, and codes 3 and 4 are accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' With the candidate at Left 100, Top 200, the target is Left 70.
                                ' A tile at Left 64, Top 193 gives differences of -6 and -7 and
                                ' snaps to 70, 200.
                                If triangle3_3.Top - ctrl.Top <= 10 And triangle3_3.Top - ctrl.Top >= -10 And triangle3_3.Left - (ctrl.Left - 30) <= 10 And triangle3_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is later paired with chiffre1d (7) in row one
                                        ' of calcul2. gauche is set to 1 only on this path and is
                                        ' not reset at the start of the handler.
                                        chiffre2g = chiffreg
                                        triangle3_3.Top = ctrl.Top
                                        triangle3_3.Left = ctrl.Left - 30
                                        triangle3_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle3_3.Top = triangle3_2.Top
                                        triangle3_3.Left = triangle3_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbour for attempt 2: it sits exactly 30 pixels left of the snapped tile,
            ' and its "d" code must be 1 or 4. Its value, taken through chiffred, becomes
            ' chiffre3d for row two against chiffre1g (1).
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle3_3.Left - 30 = ctrl2.Left And triangle3_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle3_3.Top = triangle3_2.Top
                                            triangle3_3.Left = triangle3_2.Left
                                            triangle3_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour test is the same as in attempt 1 and reuses chiffre4h, this time
            ' setting trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle3_3.Top + 53 = ctrl3.Top And triangle3_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle3_3.Top = triangle3_2.Top
                                            triangle3_3.Left = triangle3_2.Left
                                            triangle3_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap test as after attempt 1: a snap onto the exact position of a placed
            ' odd-numbered triangle is undone.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_3.Top = ctrl4.Top And triangle3_3.Left = ctrl4.Left And ctrl4.Name <> "triangle3_3" Then
                                    triangle3_3.Enabled = True
                                    triangle3_3.Top = triangle3_2.Top
                                    triangle3_3.Left = triangle3_2.Left
                                    triangle3_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' calcul2 is built like calcul1, except that row one uses chiffre2g with chiffre1d and
            ' row two uses chiffre3d with chiffre1g; row three is unchanged.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre1d fixed at 7, a chiffre2g of 3 gives 7 - 3.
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
                    mul = CInt(Int((2 * Rnd()) + 1))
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
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Since chiffre1g is 1, any chiffre3d above 1 is written first; a
                        ' chiffre3d of 1 ties, and the else branch writes 1 - 1.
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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
                ' The "/" placeholders and disabled boxes follow trd2 and trh2 exactly as in
                ' calcul1.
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
        ' Attempt 3 runs only if neither earlier attempt snapped. It looks for a placed triangle
        ' below the tile, aiming at the spot 53 pixels above the candidate.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The candidate's "h" code is checked, with 2 or 4 accepted. Its
                                ' value, taken through chiffreh, becomes chiffre2h and is later
                                ' paired with chiffre1b (6).
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 measures the distance from the target Top. With the
                                ' candidate at Top 300, Left 100, a tile at Top 250, Left 104
                                ' gives 3 and 4 and snaps to Top 247, Left 100.
                                If triangle3_3.Top - ctrl.Top + 53 <= 10 And triangle3_3.Top - ctrl.Top + 53 >= -10 And triangle3_3.Left - ctrl.Left <= 10 And triangle3_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile sits 53 pixels above the candidate at the same
                                        ' Left, the same vertical offset the lower-neighbour
                                        ' checks use.
                                        triangle3_3.Top = ctrl.Top - 53
                                        triangle3_3.Left = ctrl.Left
                                        triangle3_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle3_3.Top = triangle3_2.Top
                                        triangle3_3.Left = triangle3_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Attempt 3 looks on both sides. This pass looks for a placed triangle exactly 30
            ' pixels left of the tile, reads it through its "d" code (1 or 4) and stores the value
            ' in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle3_3.Left - 30 = ctrl2.Left And triangle3_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle3_3.Top = triangle3_2.Top
                                            triangle3_3.Left = triangle3_2.Left
                                            triangle3_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right-hand neighbour is read through its "g" code, with 3 or 4 accepted, and
            ' stored in chiffre3g. It sets the same trd3 flag as the left-hand one.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle3_3.Left + 30 = ctrl3.Left And triangle3_3.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle3_3.Top = triangle3_2.Top
                                            triangle3_3.Left = triangle3_2.Left
                                            triangle3_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap test against placed odd-numbered triangles as in the other attempts.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_3.Top = ctrl4.Top And triangle3_3.Left = ctrl4.Left And ctrl4.Name <> "triangle3_3" Then
                                    triangle3_3.Enabled = True
                                    triangle3_3.Top = triangle3_2.Top
                                    triangle3_3.Left = triangle3_2.Left
                                    triangle3_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In calcul3, row one pairs chiffre2h with chiffre1b, and row two, when trd3 is set,
            ' pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2h 8 against chiffre1b 6 shows 8 - 6; a value of 6 ties,
                    ' and 6 - 6 is written.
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
                    mul = CInt(Int((2 * Rnd()) + 1))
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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
                ' Same placeholder rules as the other forms, driven by trd3 and trh3.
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
        ' No attempt snapped, because nothing was within 10 pixels or the candidates failed the
        ' height test, so the tile is put back on triangle3_2's coordinates without being
        ' disabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle3_3.Top = triangle3_2.Top
            triangle3_3.Left = triangle3_2.Left
        End If
        ' An accepted drop raises compteurtriangle by one and shows it in compteur. Every
        ' rejection path ends earlier with Exit Sub, so a rejected drop never reaches this
        ' counter.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
