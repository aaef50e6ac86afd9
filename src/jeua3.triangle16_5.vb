' Handles the release of the draggable tile triangle16_5 on Panel1. A right release swaps it for
' triangle16_6, and any other release tries to snap it beside a placed, disabled tile. Three
' placements are tried in order (right of an anchor, left of it, then above it), each only when
' the ones before found no anchor. Each placement checks colour codes through couleur_triangle and
' reads numbers through chiffrage, both driven by the shared fields couleur1 and chiffre. After a
' snap the tile's other sides are checked against touching tiles, and a colour mismatch or an
' overlap sends it back to triangle16_2's position. A kept snap opens a calculseul form with up to
' three operations built from this tile's fixed numbers and its neighbours' numbers, then bumps
' the counter.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class jeua3
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' None of the flags, numbers or loop controls used here are declared in this method. Values
    ''' from an earlier release therefore persist until the resets below overwrite them, and
    ''' couleur_triangle and chiffrage exchange data with this code only through them.
    ''' </summary>
    Private Sub triangle16_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_5.MouseUpEvent

        ' A right click swaps this tile for triangle16_6 and brings that one to the front. The rest
        ' of the handler does not run after a right release.
        If e.button = 2 Then
            triangle16_5.Visible = False
            triangle16_6.Visible = True
            triangle16_6.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A middle or other button still falls through and
        ' runs all of the snap logic below.
        If e.button = 1 Then _mouseDown = False
        ' Each trio of flags belongs to one placement attempt. trg is set when the tile snapped,
        ' and trd and trh are set when a touching tile passes its colour check. They must be reset
        ' here because later blocks test trg1 = 0 and trg2 = 0 to decide whether to try the next
        ' placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own numbers, one per side. Each is paired with the number read
        ' from the touching side of a neighbour. For example, chiffre1g = 8 faces the anchor when
        ' the tile snaps to its right.
        chiffre1g = 8
        chiffre1d = 5
        chiffre1b = 2
        'début rond 1 gauche

        For a = 1 To 61 Step 1
            ' Candidate anchors are triangle1_2 through triangle61_6, with only even second
            ' numbers (2, 4, 6). A name that matches no control in Panel1 simply finds nothing.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Every candidate name walks the whole control list, so one scan makes 61 × 3 =
                ' 183 full passes over Panel1.Controls.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only disabled tiles count as anchors. They must also have a Top smaller
                        ' than socle1.Top minus triangle1_1.Height; a disabled tile lower than
                        ' that is ignored.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight characters of "triangle". So
                            ' "triangle16_4" gives "16_4", and couleur1 becomes "coul16_4d". The
                            ' length 12 only needs to reach past the end of any such name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The colour test a few lines below reads couleur after this call, so
                            ' couleur1 has to be set before it.
                            couleur_triangle()

                            ' This is the snap window: Top within 10 pixels of the anchor's Top,
                            ' and Left within 10 of anchor.Left + 30. For an anchor at Left 100, a
                            ' drop at Left 137 gives 137 - 130 = 7 and snaps, while a drop at Left
                            ' 141 gives 11 and is ignored.
                            If triangle16_5.Top - ctrl.Top <= 10 And triangle16_5.Top - ctrl.Top >= -10 And triangle16_5.Left - (ctrl.Left + 30) <= 10 And triangle16_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 3 or 4 are accepted on the anchor's "d" side; any other
                                ' code rejects the drop.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre uses the same "d" key as couleur1, so the number
                                    ' comes from the side whose colour was just checked. The
                                    ' result is then taken from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The tile is moved exactly onto the grid spot. The neighbour
                                    ' and overlap tests below compare positions with = and no
                                    ' tolerance, so only this exact placement lets them match.
                                    triangle16_5.Top = ctrl.Top
                                    triangle16_5.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed. Every anchor, neighbour
                                    ' and overlap scan in this handler considers only disabled
                                    ' tiles.
                                    triangle16_5.Enabled = False
                                    trg1 = 1

                                Else

                                    ' On a colour mismatch the tile goes back to triangle16_2's
                                    ' position and the handler ends. trg1 stays 0, and no form or
                                    ' counter change happens. Enabled is left as it is here,
                                    ' unlike the rejections that follow a snap.
                                    triangle16_5.Top = triangle16_2.Top
                                    triangle16_5.Left = triangle16_2.Left
                                    Exit Sub

                                End If
                            End If

                        End If
                    End If

                Next ctrl

            Next b
        Next a

        '-__________________________________________________________________________________________________________  TRIANGLE GAUCHE 1
        If trg1 = 1 Then


            ' This runs only after a snap to the right. It looks for a disabled tile exactly 30
            ' pixels further right at the same Top, which is the tile this one now touches on its
            ' other side.
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' The "g" key is used because that is the neighbour's side facing
                                ' this tile.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works here only because the tile was just set to
                                ' grid coordinates.
                                If triangle16_5.Left + 30 = ctrl2.Left And triangle16_5.Top = ctrl2.Top Then
                                    ' Codes 1 or 4 are accepted. Code 4 passes every colour check
                                    ' in this handler.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' This value is kept for the second row of the calculation
                                        ' form, where it is paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        ' trd1 turns on the second row; if it stays 0, that row
                                        ' shows "/".
                                        trd1 = 1
                                    Else
                                        ' A mismatch on a touching tile undoes the snap. The tile
                                        ' is moved back and re-enabled so it can be dragged again.
                                        ' trg1 stays 1, but nothing after the Exit runs, so no
                                        ' form opens and the counter is unchanged.
                                        triangle16_5.Top = triangle16_2.Top
                                        triangle16_5.Left = triangle16_2.Left
                                        triangle16_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next ctrl2
                Next d
            Next c
        End If
        '_____________________________________________________________________________________________________________________ trinangle gauche haut 1
        If trg1 = 1 Then


            ' Looks for a disabled tile 53 pixels lower at the same Left, which is the neighbour
            ' under this tile's third side.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                ' The lower tile's "h" key is used. Its colour must be 2 or 4, and
                                ' its number goes to the third row.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle16_5.Top + 53 = ctrl3.Top And triangle16_5.Left = ctrl3.Left Then


                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' Paired with chiffre1b in the third row when trh1 is set.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else

                                        ' Same undo as for the side neighbour: back to
                                        ' triangle16_2's spot, enabled, and no further steps.
                                        triangle16_5.Top = triangle16_2.Top
                                        triangle16_5.Left = triangle16_2.Left
                                        triangle16_5.Enabled = True

                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next ctrl3
                Next g
            Next f

        End If
        '______________________________________________________________________________________________________________________ DISABLED TRIANGLE 1
        For h = 1 To 61 Step 1
            ' Odd-numbered tiles (second number 1, 3, 5) are checked for sitting at exactly this
            ' tile's spot. This check runs whether or not the scan above snapped the tile.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test stops the tile from matching itself. triangle16_5 is
                            ' one of the odd names scanned, and after a snap it is disabled like
                            ' the others.
                            If triangle16_5.Top = ctrl4.Top And triangle16_5.Left = ctrl4.Left And ctrl4.Name <> "triangle16_5" Then
                                ' An overlap cancels the placement. The tile is re-enabled and
                                ' sent back, and the form and counter steps are skipped even when
                                ' trg1 is 1.
                                triangle16_5.Enabled = True
                                triangle16_5.Top = triangle16_2.Top
                                triangle16_5.Left = triangle16_2.Left
                                triangle16_5.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i

        Next h
        '_____________________________________________________________________________________________________________________  affichage traingle 1
        If trg1 = 1 Then

            ' A new calculseul form is created and shown for every kept snap, and its fields are
            ' filled in after Show.
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' Any other value leaves the first row's numbers and sign as the form created them.
            If operation = 1 Then
                ' Integers are assigned to Text through the implicit conversion that Option Strict
                ' Off allows.
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For "-" the larger number goes first, so the shown difference is never negative.
                ' With chiffre2d = 3 and chiffre1g = 8 the row reads 8 - 3. Equal numbers take the
                ' Else branch, which gives the same row.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Because Rnd returns a value in [0, 1), Int(2 *
                ' Rnd() + 1) is 1 or 2, and it decides which factor is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' ":" uses the same larger-first comparison. Nothing checks divisibility, so a row
                ' such as 8 : 3 can appear.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"

            End If

            ' The second row is filled only when the tile on the far side passed its colour check.
            If trd1 = 1 Then

                If operation = 1 Then
                    ' The neighbour's number is paired with chiffre1d, the side of this tile that
                    ' it touches.
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"

                ElseIf operation = 2 Then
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
                    mul = Int(2 * Rnd() + 1)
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

            ' The third row is filled only when the tile below passed its check. It pairs
            ' chiffre4h with chiffre1b, using the same sign rules as the first row.
            If trh1 = 1 Then

                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then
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
                    mul = Int(2 * Rnd() + 1)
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

            ' A row without a neighbour shows "/" in both numbers and in its answer box, and that
            ' box is disabled so nothing can be typed there.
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
            ' The total box is disabled only when both extra rows are empty. With one extra row it
            ' stays open.
            If trd1 = 0 And trh1 = 0 Then

                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled number gets a label such as "3 x" for
            ' nombrechiffre = 3. Labels for empty rows are left unset.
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
        '-___________________________________________________________________________________________________________________________  triangle gauche 2
        If trg1 = 0 Then
            ' The second placement is tried only when the first found no anchor. Here the tile
            ' snaps to the left of an anchor, at anchor.Left - 30.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's "g" side now faces this tile, so the "g" key is
                                ' used, and codes 1 or 4 are accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10-pixel window is centred on anchor.Left - 30. With an
                                ' anchor at Left 100, a drop at Left 64 gives 64 - 70 = -6 and
                                ' snaps.
                                If triangle16_5.Top - ctrl.Top <= 10 And triangle16_5.Top - ctrl.Top >= -10 And triangle16_5.Left - (ctrl.Left - 30) <= 10 And triangle16_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' Paired with chiffre1d in the first row of this form.
                                        chiffre2g = chiffreg
                                        triangle16_5.Top = ctrl.Top
                                        triangle16_5.Left = ctrl.Left - 30

                                        triangle16_5.Enabled = False

                                        trg2 = 1
                                        gauche = 1
                                    Else

                                        ' On a mismatch the tile goes back without a snap, so trg2
                                        ' stays 0 and the above-placement further down is then
                                        ' tried on a later release only.
                                        triangle16_5.Top = triangle16_2.Top
                                        triangle16_5.Left = triangle16_2.Left
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If

                    Next ctrl

                Next b
            Next a

            '-__________________________________________________________________________________________________________________ TRIANGLE GAUCHE 2

            If trg2 = 1 Then

                ' Looks 30 pixels to the left of the snapped tile for a neighbour whose "d" side
                ' touches it; that side must have code 3 or 4.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle16_5.Left - 30 = ctrl2.Left And triangle16_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' The second row pairs this value with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            ' A mismatch undoes the snap and re-enables the tile,
                                            ' skipping the form and the counter.
                                            triangle16_5.Top = triangle16_2.Top
                                            triangle16_5.Left = triangle16_2.Left
                                            triangle16_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If

                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            '_____________________________________________________________________________________________________________ triangle gauche haut 2
            If trg2 = 1 Then

                ' This is the same lower-neighbour check as in the first placement, and it writes
                ' chiffre4h and trh2.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle16_5.Top + 53 = ctrl3.Top And triangle16_5.Left = ctrl3.Left Then


                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else

                                            ' A mismatch under the tile undoes the snap in the
                                            ' same way.
                                            triangle16_5.Top = triangle16_2.Top
                                            triangle16_5.Left = triangle16_2.Left
                                            triangle16_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If

                            End If
                        Next ctrl3
                    Next g
                Next f
            End If


            '_________________________________________________________________________________________________________________ DISABLED TRIANGLE 2
            For h = 1 To 61 Step 1
                ' Same overlap check against odd-numbered tiles, now after the left placement.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                ' As before, the name test keeps the tile from matching its own
                                ' disabled position.
                                If triangle16_5.Top = ctrl4.Top And triangle16_5.Left = ctrl4.Left And ctrl4.Name <> "triangle16_5" Then
                                    triangle16_5.Enabled = True
                                    triangle16_5.Top = triangle16_2.Top
                                    triangle16_5.Left = triangle16_2.Left
                                    triangle16_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h


            ' The form mirrors the first placement with the sides swapped. Row one uses chiffre2g
            ' against chiffre1d, row two uses chiffre3d against chiffre1g, and row three uses
            ' chiffre4h against chiffre1b.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger number first for "-", as in the first form.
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
                    mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Empty rows are blanked and disabled by the same rules as in the first form.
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

                ' Multiplier labels follow the same rule, set only for rows that are filled.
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

        '------------------------------------------------------ triangle haut

        If trg1 = 0 And trg2 = 0 Then
            ' The third placement runs only when neither side placement found an anchor. The tile
            ' snaps 53 pixels above an anchor, so the anchor's "h" side meets the side that
            ' carries chiffre1b.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The window is Top within 10 of anchor.Top - 53 and Left within
                                ' 10 of anchor.Left. For an anchor at Top 300 the target is 247,
                                ' and a drop at Top 255 gives 255 - 300 + 53 = 8, so it snaps.
                                If triangle16_5.Top - ctrl.Top + 53 <= 10 And triangle16_5.Top - ctrl.Top + 53 >= -10 And (triangle16_5.Left) - ctrl.Left <= 10 And triangle16_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' Exact grid placement here is what lets the
                                        ' equality-based side checks below match.
                                        triangle16_5.Top = ctrl.Top - 53
                                        triangle16_5.Left = ctrl.Left

                                        triangle16_5.Enabled = False
                                        trg3 = 1
                                    Else


                                        ' A colour mismatch sends the tile back, and trg3 stays 0,
                                        ' so the final block also returns it to triangle16_2's
                                        ' spot.
                                        triangle16_5.Top = triangle16_2.Top
                                        triangle16_5.Left = triangle16_2.Left
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If

                    Next ctrl
                Next b
            Next a

            '-__________________________________________________________________________________________________________  TRIANGLE GAUCHE 3
            If trg3 = 1 Then


                ' Looks 30 pixels to the left for a tile whose "d" side touches this one. Codes 3
                ' or 4 are accepted, and trd3 is set.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle16_5.Left - 30 = ctrl2.Left And triangle16_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' A mismatch undoes the snap, re-enables the tile and
                                            ' ends the handler.
                                            triangle16_5.Top = triangle16_2.Top
                                            triangle16_5.Left = triangle16_2.Left
                                            triangle16_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If

                        Next ctrl2
                    Next d
                Next c
            End If
            '_____________________________________________________________________________________________________________________ trinangle gauche haut 3
            If trg3 = 1 Then


                ' Looks 30 pixels to the right for a tile whose "g" side touches this one,
                ' accepting codes 1 or 4. This check also sets trd3, so both side checks feed the
                ' same flag.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle16_5.Left + 30 = ctrl3.Left And triangle16_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            ' Same undo on a mismatch with the right-hand tile.
                                            triangle16_5.Top = triangle16_2.Top
                                            triangle16_5.Left = triangle16_2.Left
                                            triangle16_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If

                        Next ctrl3
                    Next g
                Next f

            End If
            '______________________________________________________________________________________________________________________ DISABLED TRIANGLE 3
            For h = 1 To 61 Step 1
                ' Overlap check after the above-placement. It also runs when no anchor was found
                ' and trg3 is 0.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' An exact match with another disabled odd-numbered tile cancels
                                ' the snap before the form is built.
                                If triangle16_5.Top = ctrl4.Top And triangle16_5.Left = ctrl4.Left And ctrl4.Name <> "triangle16_5" Then
                                    triangle16_5.Enabled = True
                                    triangle16_5.Top = triangle16_2.Top
                                    triangle16_5.Left = triangle16_2.Left
                                    triangle16_5.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i

            Next h
            '_____________________________________________________________________________________________________________________  affichage traingle 3
            If trg3 = 1 Then

                ' Row one pairs chiffre2h, read from the anchor below, with chiffre1b.
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' For "-" and ":" the larger of the two goes first, as in the other forms.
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
                    mul = Int(2 * Rnd() + 1)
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

                ' Row two pairs chiffre3d with chiffre1g, using the same sign rules.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Row three is filled only when trh3 is 1, with chiffre4h against chiffre1b.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' The same blanking rules apply to rows without a flag set.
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

                ' The same multiplier labels are set, again only for filled rows.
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

        '                            compteur                                                             compteur

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' Only kept snaps are counted. A snap undone by a neighbour or overlap check exits
            ' earlier and never reaches this point. The count is shown in compteur through
            ' implicit conversion.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No placement found an anchor, so the tile returns to triangle16_2's position. Its
            ' Enabled state is not changed here.
            triangle16_5.Top = triangle16_2.Top
            triangle16_5.Left = triangle16_2.Left
        End If

    End Sub

End Class
