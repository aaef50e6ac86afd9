' Handles the mouse release on the picture control triangle59_1 in Panel1. It tries to snap the
' control next to a tile already laid, checks that each touching edge has an accepted colour, and
' on success opens a calculseul form with one arithmetic row per matched edge. Three placements
' are tried in turn: right of an anchor, left of it, then above it, each only if the earlier ones
' found no anchor. Each placement snaps to the anchor, looks for more neighbours at exact offsets,
' rejects an exact overlap, then fills the form. Shared fields carry data between these steps:
' couleur1 and chiffre are set before couleur_triangle and chiffrage are called, and couleur and
' the chiffre fields are read after.
Imports System.Math
Imports System.Media


Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only buttons 1 and 2 are tested by value; any other button skips both tests below and still
    ''' runs the whole placement logic.
    ''' </summary>
    Private Sub triangle59_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_1.MouseUpEvent


        'dans ce programme numéro 1,2,3 correspond à la structure globale du triangle,en haut à gauche,à droite,en bas ,le6 chiffre au centre

        If e.button = 2 Then
            ' A right click hides this tile and shows triangle59_2 in front. The rest of the handler
            ' does not run after that.
            triangle59_1.Visible = False
            triangle59_2.Visible = True
            triangle59_2.BringToFront()
            Exit Sub
        End If

        ' _mouseDown is cleared only for the left button, yet the placement logic below runs for
        ' every button except the right one.
        If e.button = 1 Then _mouseDown = False

        ' All nine flags are reset on each release so nothing from an earlier drop carries over.
        ' The trg flags say which placement found an anchor; the trd and trh flags say whether its
        ' side neighbour and its lower neighbour matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are triangle59_1's own edge numbers: chiffre1g is paired with a tile on its left,
        ' chiffre1d with a tile on its right, and chiffre1b with a tile 53 pixels lower. Each calc
        ' row pairs one of them with the number read from the touching edge of the other tile.
        chiffre1g = 1
        chiffre1d = 3
        chiffre1b = 9

        ' Placement 1 walks the 183 names triangle1_2 to triangle61_6 with an even suffix (2, 4 or
        ' 6). For each name it scans every control in Panel1, so a drop costs many passes over the
        ' panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls can be anchors, and this handler disables
                        ' triangle59_1 when it snaps it. The Top test also keeps anchors above a
                        ' band one tile high over socle1: with socle1.Top at 500 and
                        ' triangle1_1.Height at 53, only tiles with Top below 447 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives "coul12_4d". The last letter picks which edge of
                            ' the anchor is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 must already name
                            ' the edge being tested.
                            couleur_triangle()
                            ' The window is 10 pixels each way around the spot 30 pixels right of
                            ' the anchor. For an anchor at Left 100, Top 200, a drop with Left 120
                            ' to 140 and Top 190 to 210 is accepted.
                            If triangle59_1.Top - ctrl.Top <= 10 And triangle59_1.Top - ctrl.Top >= -10 And triangle59_1.Left - (ctrl.Left + 30) <= 10 And triangle59_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any couleur from 1 to 4 accepts the anchor's d edge; any other
                                ' value cancels the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffre names the same edge for chiffrage, and its chiffred
                                    ' value is saved in chiffre2d for row 1 of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap to the exact offset matters because the neighbour
                                    ' searches below compare positions with = and no tolerance.
                                    ' The snap happens inside the loop, so any later candidate
                                    ' anchor is tested against the snapped position.
                                    triangle59_1.Top = ctrl.Top
                                    triangle59_1.Left = ctrl.Left + 30
                                    ' Disabling marks triangle59_1 as laid. The neighbour and
                                    ' overlap reject paths below set Enabled back to True.
                                    triangle59_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle59_2's Top and Left serve as the return spot. A
                                    ' positioned anchor with the wrong colour ends the handler
                                    ' here without trying placements 2 or 3.
                                    triangle59_1.Top = triangle59_2.Top
                                    triangle59_1.Left = triangle59_2.Left
                                    Exit Sub
                                End If
                                'jusqu'ici j'ai vérifié le triangle de gauche,maintenant je cherche les autres
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Right-hand neighbour, searched only once an anchor was found: a disabled even-numbered
        ' tile exactly 30 pixels to the right on the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g edge faces triangle59_1's right side, and only
                                ' colour 3 or 4 is accepted there.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle59_1.Left + 30 = ctrl2.Left And triangle59_1.Top = ctrl2.Top Then
                                    ' Any other colour sends the tile back and leaves before the
                                    ' form opens, so a mismatched neighbour also cancels the
                                    ' anchor match.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds row 2 of the form, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle59_1.Top = triangle59_2.Top
                                        triangle59_1.Left = triangle59_2.Left
                                        triangle59_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Lower neighbour: a disabled even-numbered tile exactly 53 pixels lower at the same Left.
        ' Its h edge must have colour 2 or 4, and its number chiffre4h feeds row 3 against
        ' chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle59_1.Top + 53 = ctrl3.Top And triangle59_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle59_1.Top = triangle59_2.Top
                                        triangle59_1.Left = triangle59_2.Left
                                        triangle59_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If



        ' Overlap guard: a disabled odd-numbered tile (suffix 1, 3 or 5) at exactly the same Top
        ' and Left cancels the drop. The name test keeps triangle59_1 from matching itself, since
        ' it has suffix 1 and may have just been disabled. This guard runs even when no anchor was
        ' found.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle59_1.Top = ctrl4.Top And triangle59_1.Left = ctrl4.Left And ctrl4.Name <> "triangle59_1" Then
                                triangle59_1.Enabled = True
                                triangle59_1.Top = triangle59_2.Top
                                triangle59_1.Left = triangle59_2.Left
                                triangle59_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul form is created and shown for each successful drop, and its fields are
        ' filled after Show. The sign follows operation: 1 is +, 2 is -, 3 is x and 4 is :. Any
        ' other value leaves the row empty.
        If trg1 = 1 Then
            Dim calc As New calculseul
            calc.Show()
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - and :, the operand that is larger by the > comparison is written first, so
                ' chiffre2d 7 against chiffre1g 1 reads 7 - 1. A tie puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is 1 or 2 with even odds. For example, Rnd 0.7 gives Int(2.4)
                ' = 2, which puts chiffre1g first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If

            ' Row 2 is filled only if the right-hand neighbour matched. It pairs chiffre3g with
            ' chiffre1d using the same sign and ordering rules as row 1.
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
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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

            ' Row 3 uses the lower neighbour's chiffre4h against chiffre1b, with the same rules.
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
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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

            ' A row with no neighbour shows "/" for both operands and the result, and its result
            ' box is disabled so it takes no input.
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

            ' The total box is blanked and disabled only when rows 2 and 3 are both absent.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If


            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by " x", so nombrechiffre 3 gives "3 x". Labels of absent rows are left as
            ' they were.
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

        ' Placement 2 runs only if placement 1 found no anchor. Here triangle59_1 lies 30 pixels
        ' left of an even-numbered anchor whose g edge must have colour 3 or 4. Apart from the
        ' mirrored offset and the edge letter, its filters match placement 1.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For an anchor at Left 100, Top 200, a drop with Left 60 to 80
                                ' and Top 190 to 210 is accepted, and the tile snaps to Left 70,
                                ' Top 200.
                                If triangle59_1.Top - ctrl.Top <= 10 And triangle59_1.Top - ctrl.Top >= -10 And triangle59_1.Left - (ctrl.Left - 30) <= 10 And triangle59_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is the anchor's number for row 1, where it is
                                        ' paired with chiffre1d, the edge of triangle59_1 that
                                        ' faces the anchor.
                                        chiffre2g = chiffreg
                                        triangle59_1.Top = ctrl.Top
                                        triangle59_1.Left = ctrl.Left - 30
                                        triangle59_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle59_1.Top = triangle59_2.Top
                                        triangle59_1.Left = triangle59_2.Left
                                        Exit Sub
                                    End If
                                    'jusqu'ici j'ai vérifié le triangle de gauche,maintenant je cherche les autres
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Left-hand neighbour for placement 2: a tile exactly 30 pixels left of the snapped
            ' tile. Any colour from 1 to 4 is accepted on its d edge, and chiffre3d goes to row 2
            ' against chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle59_1.Left - 30 = ctrl2.Left And triangle59_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle59_1.Top = triangle59_2.Top
                                            triangle59_1.Left = triangle59_2.Left
                                            triangle59_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Lower neighbour, found by the same exact 53-pixel test as in placement 1; trh2 and
            ' chiffre4h drive row 3.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle59_1.Top + 53 = ctrl3.Top And triangle59_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle59_1.Top = triangle59_2.Top
                                            triangle59_1.Left = triangle59_2.Left
                                            triangle59_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The same overlap guard as after placement 1, reached only when placement 1 found no
            ' anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_1.Top = ctrl4.Top And triangle59_1.Left = ctrl4.Left And ctrl4.Name <> "triangle59_1" Then
                                    triangle59_1.Enabled = True
                                    triangle59_1.Top = triangle59_2.Top
                                    triangle59_1.Left = triangle59_2.Left
                                    triangle59_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This form is filled like placement 1's form, but row 1 uses chiffre2g with chiffre1d
            ' and row 2 uses chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calc As New calculseul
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
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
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

                ' Row 3 reuses chiffre4h and chiffre1b, and is filled only when trh2 is set.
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
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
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

                ' Rows without a neighbour are blanked with "/" and disabled, exactly as in
                ' placement 1.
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

                ' The multiplier prefix again applies only to rows that are filled.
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

        ' Placement 3 is tried only when neither side placement found an anchor. triangle59_1 goes
        ' 53 pixels above an even-numbered anchor whose h edge must have colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 measures against the spot one row above the anchor.
                                ' With anchor Top 200 and tile Top 140, 140 - 200 + 53 = -7 lies
                                ' inside the ±10 window, and the tile snaps to Top 147 at the
                                ' anchor's Left.
                                If triangle59_1.Top - ctrl.Top + 53 <= 10 And triangle59_1.Top - ctrl.Top + 53 >= -10 And triangle59_1.Left - ctrl.Left <= 10 And triangle59_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is the anchor's number, paired with chiffre1b
                                        ' in row 1 because the anchor sits below triangle59_1.
                                        chiffre2h = chiffreh
                                        triangle59_1.Top = ctrl.Top - 53
                                        triangle59_1.Left = ctrl.Left
                                        triangle59_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle59_1.Top = triangle59_2.Top
                                        triangle59_1.Left = triangle59_2.Left
                                        Exit Sub
                                    End If
                                    'jusqu'ici j'ai vérifié le triangle de gauche,maintenant je cherche les autres
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-hand neighbour for placement 3, found by the same exact 30-pixel test as in
            ' placement 2; chiffre3d goes to row 2 against chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle59_1.Left - 30 = ctrl2.Left And triangle59_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle59_1.Top = triangle59_2.Top
                                            triangle59_1.Left = triangle59_2.Left
                                            triangle59_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right-hand neighbour for placement 3: exactly 30 pixels right, with colour 3 or 4 on
            ' its g edge. A match sets trd3, the same flag the left-hand search sets, and any
            ' other colour cancels the drop.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle59_1.Left + 30 = ctrl3.Left And triangle59_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle59_1.Top = triangle59_2.Top
                                            triangle59_1.Left = triangle59_2.Left
                                            triangle59_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard again, run after placement 3's neighbour searches and before the
            ' form opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_1.Top = ctrl4.Top And triangle59_1.Left = ctrl4.Left And ctrl4.Name <> "triangle59_1" Then
                                    triangle59_1.Enabled = True
                                    triangle59_1.Top = triangle59_2.Top
                                    triangle59_1.Left = triangle59_2.Left
                                    triangle59_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs chiffre2h with chiffre1b. Rows 2 and 3 are keyed on trd3 and trh3 and
            ' use the same ordering, random order for x, "/" blanking and multiplier rules as the
            ' other placements.
            If trg3 = 1 Then
                Dim calc As New calculseul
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
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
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
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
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

        ' The counter advances only when control reaches this point, that is, when an anchor was
        ' found and no colour or overlap check ended the handler earlier. Its value is written
        ' into compteur.Text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If


        ' No placement found an anchor, so the tile returns to triangle59_2's position, even if it
        ' was released far from any tile.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle59_1.Top = triangle59_2.Top
            triangle59_1.Left = triangle59_2.Left
            Exit Sub
        End If
    End Sub
End Class
