' Handles the release of a dragged triangle tile on Panel1. It decides whether the tile may stay
' where it was dropped and, if it stays, opens a calculation window built from the digits of the
' tiles it now touches. Up to three placement passes run in order, each only when the earlier ones
' found no anchor: beside a disabled even-numbered tile on one side, beside one on the other side,
' then above one. Each pass snaps the tile within a 10-pixel tolerance and then checks the exact
' neighbouring spots for accepted colours; a wrong colour or an overlap with a disabled
' odd-numbered tile returns it to triangle33_2's position. Data moves through shared form fields:
' couleur1 and chiffre are set before couleur_triangle and chiffrage are called, and couleur and
' chiffred, chiffreg or chiffreh are read right after.
Imports AxTransPicture
Imports System.Media

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Any button other than 2 runs the placement logic. Every rejection path restores
    ''' triangle33_2's Top and Left and leaves with Exit Sub, before the counter update and before
    ''' any calculation window is opened. So a rejected drop never counts and never opens a window,
    ''' even if a pass had already snapped the tile.
    ''' </summary>
    Private Sub triangle33_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_3.MouseUpEvent
        ' The right button hides this tile and shows triangle33_4 in its place. The placement checks
        ' below do not run on triangle33_3.
        If e.button = 2 Then
            ' The integers 0 and 1 convert to the Boolean False and True for Visible.
            triangle33_3.Visible = 0
            triangle33_4.Visible = 1
            ' Bringing triangle33_4 to the front keeps it drawn above the other controls that
            ' share its spot.
            triangle33_4.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Any other non-2 button still goes through every check
        ' below with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All match flags are cleared on each release, so a result from an earlier drop cannot
        ' carry over. trg marks that a pass found its anchor, and trd and trh mark the later
        ' neighbour matches.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These fixed values (9, 9 and 6) are the second operands paired with each neighbour's
        ' digit in the calculation rows: chiffre1g in the first row, chiffre1d in the second and
        ' chiffre1b in the third.
        chiffre1g = 9
        chiffre1d = 9
        chiffre1b = 6
        ' The windows are only created inside the pass that finds an anchor, so at most one of the
        ' three is shown per release.
        Dim calc1 As calculseul
        Dim calc2 As calculseul
        Dim calc3 As calculseul

        ' First pass. It builds every name from triangle1_2 to triangle61_6 with even suffixes
        ' only, and finds each name by walking all of Panel1's controls. A name with no matching
        ' control is passed over without error.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as anchors. Their Top must also lie more than
                        ' one triangle1_1 height above socle1's Top.
                        If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", and the
                            ' length 12 simply takes the rest. For example, "triangle12_4" gives
                            ' "12_4", so couleur1 becomes "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The dropped tile must sit within 10 pixels, both ways, of the spot
                            ' 30 pixels right of the anchor. Example: anchor at Left 100 and Top
                            ' 200, tile dropped at Left 135 and Top 205. Then 135 - 130 = 5 and
                            ' 205 - 200 = 5, both in range, so the tile snaps to Left 130 and Top
                            ' 200.
                            If triangle33_3.Top - ctrl.Top <= 10 And triangle33_3.Top - ctrl.Top >= -10 And triangle33_3.Left - (ctrl.Left + 30) <= 10 And triangle33_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour 2 or 4 is accepted on this side. Any other value rejects
                                ' the drop at once, before any neighbour is checked.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap writes exact coordinates, which lets the neighbour
                                    ' and overlap checks below use strict equality. Enabled = 0
                                    ' marks this tile as placed, which is the same test these
                                    ' scans apply to other tiles.
                                    triangle33_3.Top = ctrl.Top
                                    triangle33_3.Left = ctrl.Left + 30
                                    triangle33_3.Enabled = 0
                                    ' The scan does not stop after a snap. A later tile in name
                                    ' order that also lies within tolerance can snap it again and
                                    ' replace chiffre2d.
                                    trg1 = 1

                                Else
                                    triangle33_3.Top = triangle33_2.Top
                                    triangle33_3.Left = triangle33_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' These neighbour checks run only after an anchor was found. They look for disabled
        ' even-numbered tiles at exact offsets from the snapped position.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The neighbour must be exactly 30 pixels to the right at the same
                                ' Top, and its colour must be 1 or 4.
                                If triangle33_3.Left + 30 = ctrl2.Left And triangle33_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle33_3.Top = triangle33_2.Top
                                        triangle33_3.Left = triangle33_2.Left
                                        ' Enabled is set back to 1 here because the anchor step
                                        ' disabled the tile. Otherwise the rejected tile would
                                        ' stay locked.
                                        triangle33_3.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The neighbour must sit exactly 53 pixels lower at the same Left,
                                ' and its colour must be 3 or 4.
                                If triangle33_3.Top + 53 = ctrl3.Top And triangle33_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1


                                    Else
                                        triangle33_3.Top = triangle33_2.Top
                                        triangle33_3.Left = triangle33_2.Left
                                        triangle33_3.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check against disabled tiles with odd suffixes (1, 3, 5) at exactly the same Top
        ' and Left. The name test is needed because triangle33_3 itself has an odd suffix and was
        ' just disabled, so it would otherwise match itself. This check also runs when no anchor
        ' was found, which then tests the raw drop point.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then
                            If triangle33_3.Top = ctrl4.Top And triangle33_3.Left = ctrl4.Left And ctrl4.Name <> "triangle33_3" Then
                                triangle33_3.Enabled = 1
                                triangle33_3.Top = triangle33_2.Top
                                triangle33_3.Left = triangle33_2.Left
                                triangle33_3.Enabled = 1
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new window is created and shown for each successful anchor. Its rows are filled
        ' directly through the window's controls.
        If trg1 = 1 Then
            calc1 = New calculseul
            calc1.Show()
            'les calculs
            If operation = 1 Then
                calc1.chiffre1.Text = chiffre2d
                calc1.chiffre2.Text = chiffre1g
                calc1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Whichever value compares greater goes first, and a tie puts chiffre1g first.
                ' Example: chiffre2d = 4 and chiffre1g = 9 gives "9 - 4".
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d

                End If
                calc1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd, and Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1)
                ' is 1 or 2. Example: Rnd = 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
                Randomize()
                mul = (Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If

                calc1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the operands the same way as subtraction, with the larger value
                ' first.
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If

                calc1.signe1.Text = ":"
            End If
            ' The second row pairs the right-hand neighbour's digit (chiffre3g) with chiffre1d,
            ' and is filled only if that neighbour matched.
            If trd1 = 1 Then
                If operation = 1 Then

                    calc1.chiffre3.Text = chiffre3g
                    calc1.chiffre4.Text = chiffre1d
                    calc1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If
                    calc1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If

                    calc1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If

                    calc1.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the lower neighbour's digit (chiffre4h) with chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then

                    calc1.chiffre5.Text = chiffre4h
                    calc1.chiffre6.Text = chiffre1b
                    calc1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calc1.chiffre5.Text = chiffre4h
                        calc1.chiffre6.Text = chiffre1b
                    Else
                        calc1.chiffre5.Text = chiffre1b
                        calc1.chiffre6.Text = chiffre4h
                    End If
                    calc1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calc1.chiffre5.Text = chiffre4h
                        calc1.chiffre6.Text = chiffre1b
                    Else
                        calc1.chiffre5.Text = chiffre1b
                        calc1.chiffre6.Text = chiffre4h
                    End If

                    calc1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calc1.chiffre5.Text = chiffre4h
                        calc1.chiffre6.Text = chiffre1b
                    Else
                        calc1.chiffre5.Text = chiffre1b
                        calc1.chiffre6.Text = chiffre4h
                    End If

                    calc1.signe3.Text = ":"
                End If
            End If
            If trd1 = 0 Then 'rend non utilisable la zone de calcul si on n'a pas utilisé 1 triangle pour la 2ième operation
                calc1.chiffre3.Text = "/"
                calc1.chiffre4.Text = "/"
                calc1.resultat2.Text = "/"
                calc1.resultat2.Enabled = 0
            End If
            If trh1 = 0 Then 'rend non utilisable la zone de calcul si on n'a pas utilisé 1 triangle pour la 3ième operation
                calc1.chiffre5.Text = "/"
                calc1.chiffre6.Text = "/"
                calc1.resultat3.Text = "/"
                calc1.resultat3.Enabled = 0
            End If
            ' This test is separate from the two above. The total is disabled only when both extra
            ' rows are missing, so one active extra row keeps it usable.
            If trd1 = 0 And trh1 = 0 Then 'rend non utilisable le total si on n'a utilisé aucun triangle pour les 2ième et 3ième operations
                calc1.total.Text = "/"
                calc1.total.Enabled = 0
            End If
            ' With nombrechiffre = 3, each label shows "3 x". m1 and m2 are always set, while m3
            ' to m6 are set only for rows whose neighbour matched.
            If chiffremultiple = 1 Then 'multiplication par le chiffre utilisé
                calc1.m1.Text = nombrechiffre & " x"

                calc1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    calc1.m3.Text = nombrechiffre & " x"

                    calc1.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    calc1.m5.Text = nombrechiffre & " x"

                    calc1.m6.Text = nombrechiffre & " x"

                End If
            End If
        End If

        ' Second pass, tried only when the first found no anchor. It uses the same even-numbered
        ' scan, but this time the tile must land 30 pixels to the left of the anchor.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Tolerance example: anchor at Left 100 and Top 200, tile dropped
                                ' at Left 65 and Top 196. Then 65 - 70 = -5 and 196 - 200 = -4,
                                ' both within ±10, so the tile snaps to Left 70 and Top 200.
                                If triangle33_3.Top - ctrl.Top <= 10 And triangle33_3.Top - ctrl.Top >= -10 And triangle33_3.Left - (ctrl.Left - 30) <= 10 And triangle33_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' On this side colour 1 or 4 is accepted. The digit is read
                                    ' from the anchor's "g" entry instead of "d".
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle33_3.Top = ctrl.Top
                                        triangle33_3.Left = ctrl.Left - 30
                                        triangle33_3.Enabled = 0
                                        trg2 = 1
                                        ' gauche is set to 1 only in this pass and is never reset
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle33_3.Top = triangle33_2.Top
                                        triangle33_3.Left = triangle33_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The neighbour must be exactly 30 pixels to the left at the
                                    ' same Top, with colour 2 or 4. Its digit goes into chiffre3d.
                                    If triangle33_3.Left - 30 = ctrl2.Left And triangle33_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle33_3.Top = triangle33_2.Top
                                            triangle33_3.Left = triangle33_2.Left
                                            triangle33_3.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' As in the first pass, the lower neighbour must sit exactly
                                    ' 53 pixels down with colour 3 or 4. chiffre4h is shared with
                                    ' the first pass's third row.
                                    If triangle33_3.Top + 53 = ctrl3.Top And triangle33_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1


                                        Else
                                            triangle33_3.Top = triangle33_2.Top
                                            triangle33_3.Left = triangle33_2.Left
                                            triangle33_3.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same odd-suffix overlap rejection as before, now applied to the position chosen in
            ' this pass.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle33_3.Top = ctrl4.Top And triangle33_3.Left = ctrl4.Left And ctrl4.Name <> "triangle33_3" Then
                                    triangle33_3.Enabled = 1
                                    triangle33_3.Top = triangle33_2.Top
                                    triangle33_3.Left = triangle33_2.Left
                                    triangle33_3.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The first row pairs chiffre2g with chiffre1d, and the second pairs chiffre3d with
            ' chiffre1g. This mirrors the first pass, with the sides swapped.
            If trg2 = 1 Then
                calc2 = New calculseul
                calc2.Show()

                'les calculs
                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If

                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then

                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If

                        calc2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If

                        calc2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then

                    If operation = 1 Then

                        calc2.chiffre5.Text = chiffre4h
                        calc2.chiffre6.Text = chiffre1b
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If

                        calc2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If

                        calc2.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then 'rend non utilisable la zone de calcul si on n'a pas utilisé 1 triangle pour la 2ième operation
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = 0
                End If
                If trh2 = 0 Then 'rend non utilisable la zone de calcul si on n'a pas utilisé 1 triangle pour la 3ième operation
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = 0
                End If
                If trd2 = 0 And trh2 = 0 Then 'rend non utilisable le total si on n'a utilisé aucun triangle pour les 2ième et 3ième operations
                    calc2.total.Text = "/"
                    calc2.total.Enabled = 0
                End If
                ' The multiplier labels follow the same rule as in the first window, keyed to trd2
                ' and trh2.
                If chiffremultiple = 1 Then 'multiplication par le chiffre utilisé
                    calc2.m1.Text = nombrechiffre & " x"

                    calc2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        calc2.m3.Text = nombrechiffre & " x"


                        calc2.m4.Text = nombrechiffre & " x"


                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"


                        calc2.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If

        End If

        ' Third pass, tried only when both side passes failed. The tile must land roughly 53
        ' pixels above an even-numbered anchor at about the same Left.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: anchor at Top 300 and tile dropped at Top 250. Then 250
                                ' - 300 + 53 = 3, which is within ±10; with a Left difference
                                ' inside ±10 too, the tile snaps to Top 247 at the anchor's Left.
                                If triangle33_3.Top - ctrl.Top + 53 <= 10 And triangle33_3.Top - ctrl.Top + 53 >= -10 And triangle33_3.Left - ctrl.Left <= 10 And triangle33_3.Left - ctrl.Left >= -10 Then
                                    ' Colour 3 or 4 is accepted here, and the digit comes from the
                                    ' anchor's "h" entry.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle33_3.Top = ctrl.Top - 53
                                        triangle33_3.Left = ctrl.Left
                                        triangle33_3.Enabled = 0
                                        trg3 = 1

                                    Else
                                        triangle33_3.Top = triangle33_2.Top
                                        triangle33_3.Left = triangle33_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The left neighbour is checked at exactly 30 pixels to the
                                    ' left and must have colour 2 or 4.
                                    If triangle33_3.Left - 30 = ctrl2.Left And triangle33_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle33_3.Top = triangle33_2.Top
                                            triangle33_3.Left = triangle33_2.Left
                                            triangle33_3.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right neighbour is checked at exactly 30 pixels to the
                                    ' right with colour 1 or 4. Its digit is stored in chiffre3g.
                                    If triangle33_3.Left + 30 = ctrl3.Left And triangle33_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle33_3.Top = triangle33_2.Top
                                            triangle33_3.Left = triangle33_2.Left
                                            triangle33_3.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap rejection is repeated for the position chosen by this pass.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle33_3.Top = ctrl4.Top And triangle33_3.Left = ctrl4.Left And ctrl4.Name <> "triangle33_3" Then
                                    triangle33_3.Enabled = 1
                                    triangle33_3.Top = triangle33_2.Top
                                    triangle33_3.Left = triangle33_2.Left
                                    triangle33_3.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row pairs chiffre2h with chiffre1b, and the second pairs chiffre3d with
            ' chiffre1g.
            If trg3 = 1 Then
                calc3 = New calculseul
                calc3.Show()

                'les calculs
                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2h
                    calc3.chiffre2.Text = chiffre1b
                    calc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If

                    calc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then

                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If

                        calc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If

                        calc3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then

                    If operation = 1 Then

                        calc3.chiffre5.Text = chiffre4h
                        calc3.chiffre6.Text = chiffre1b
                        calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If

                        calc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If

                        calc3.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then 'rend non utilisable la zone de calcul si on n'a pas utilisé 1 triangle pour la 2ième operation
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = 0
                End If
                If trh3 = 0 Then 'rend non utilisable la zone de calcul si on n'a pas utilisé 1 triangle pour la 3ième operation
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = 0
                End If
                If trd3 = 0 And trh3 = 0 Then 'rend non utilisable le total si on n'a utilisé aucun triangle pour les 2ième et 3ième operations
                    calc3.total.Text = "/"
                    calc3.total.Enabled = 0
                End If
                ' The multiplier labels follow the same rule as in the other windows, keyed to
                ' trd3 and trh3.
                If chiffremultiple = 1 Then 'multiplication par le chiffre utilisé
                    calc3.m1.Text = nombrechiffre & " x"

                    calc3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        calc3.m3.Text = nombrechiffre & " x"

                        calc3.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"

                        calc3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' This point is reached only when no rejection exited early, so exactly one pass anchored
        ' the tile. Example: compteurtriangle = 4 becomes 5, and compteur shows 5.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no pass found an anchor, the tile goes back to triangle33_2's position and the
        ' counter is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle33_3.Top = triangle33_2.Top
            triangle33_3.Left = triangle33_2.Left
        End If
    End Sub

End Class
