' Handles the release of the draggable tile triangle60_3 on Panel1. A right release sways it for
' triangle60_4; any other release tries to snap it next to a tile already placed whose edge code
' fits. Three layouts are tried in order: tile right of an anchor, tile left of an anchor, tile
' above an anchor. Each later layout runs only when the earlier ones found nothing. After a snap,
' the code looks for exact neighbours 30 px to the side and 53 px below to collect more edge
' pairs. Edge codes and values come from couleur_triangle and chiffrage through shared form
' fields. A snap opens a calculseul window with the paired numbers and bumps the tile counter; a
' code mismatch or an overlap sends the tile back to triangle60_2's position.
Imports System.Math
Imports System.Drawing.Color
Imports System.Media
Imports Microsoft

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' This runs on every release over triangle60_3. The placement logic below does not run after a
    ''' right release.
    ''' </summary>
    Private Sub triangle60_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_3.MouseUpEvent
        'bouton droit pour echanger les triangles
        If e.button = 2 Then
            ' Button value 2 is the right button here, and 1 is the left button tested below. The
            ' swap hides this tile and shows triangle60_4, and BringToFront keeps it above its
            ' Panel1 siblings. The handler returns before the flags are reset, so the trg/trd/trh
            ' values from the previous release are left as they were.
            triangle60_3.Visible = False
            triangle60_4.Visible = True
            triangle60_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only a left release clears the drag flag. Any other button that is not 2 still runs
            ' the placement below, with _mouseDown unchanged.
            _mouseDown = False
        End If

        ' These form-level flags record what this release found. trg marks the anchor snap, trd
        ' the sideways neighbour and trh the neighbour below; suffixes 1, 2 and 3 match the three
        ' layouts. They must be cleared on every release, or values left from an earlier drop
        ' would select the wrong layout and rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the tile's own edge numbers: left 5, right 2 and bottom 7. Every value read
        ' from a neighbour is paired with one of them in the calculseul window. 1g pairs with
        ' whatever touches the left edge, 1d with the right edge and 1b with whatever lies below.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1b = 7

        '*********************************************************************************************
        'placement du triangle
        For a = 1 To 61
            ' Only names ending in an even index (_2, _4, _6) are scanned as anchors, so
            ' triangle60_3 itself can never be its own anchor. Each of the 61 x 3 names is
            ' compared with every Panel1 control, so the cost grows with the control count.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed, and this handler disables
                        ' the tile when it snaps. Anchors must also lie above a line one
                        ' triangle1_1 height over socle1's top. For example, with socle1.Top 500
                        ' and height 53, only tiles with Top below 447 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 removes the 8-letter "triangle" prefix:
                            ' "triangle12_4" yields "12_4", so couleur1 becomes "coul12_4d", the
                            ' key for that tile's right edge. couleur_triangle reads couleur1 and
                            ' leaves its result in couleur, so the key must be assigned before the
                            ' call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            'triangle gauche
                            If triangle60_3.Top - ctrl.Top <= 10 And triangle60_3.Top - ctrl.Top >= -10 And triangle60_3.Left - (ctrl.Left + 30) <= 10 And triangle60_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' This point is reached only when the drop lies within 10 px, in
                                ' both axes, of the spot 30 px right of the anchor. An anchor at
                                ' Left 100, Top 200 accepts a drop at (137, 195) but rejects one
                                ' at (145, 200). Only anchor right-edge codes 2 and 4 let the tile
                                ' attach on this side.
                                If couleur = 2 Or couleur = 4 Then
                                    'chiffrage du triangle
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the key in chiffre, and the "d" result
                                    ' is read from chiffred straight after. It is copied to
                                    ' chiffre2d at once because every later chiffrage call reuses
                                    ' the same fields.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile snaps to exactly +30 px on the anchor's Top, and
                                    ' the neighbour tests below compare these exact coordinates.
                                    ' The scan keeps running after a match, so another anchor
                                    ' within tolerance of the new position can snap again and
                                    ' overwrite chiffre2d.
                                    triangle60_3.Top = ctrl.Top
                                    triangle60_3.Left = ctrl.Left + 30
                                    triangle60_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a code mismatch the tile returns to triangle60_2's spot
                                    ' and the handler ends. Layouts two and three are never tried,
                                    ' no window opens and the counter does not move.
                                    triangle60_3.Top = triangle60_2.Top
                                    triangle60_3.Left = triangle60_2.Left
                                    Exit Sub 'desactive le triangle si la couleur ne correspond pas
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'triangle droite
        If trg1 = 1 Then
            ' The sideways search runs only after a snap. A placed even-indexed tile exactly 30 px
            ' further right on the same Top supplies its left-edge "g" value. Exact equality only
            ' matches tiles that were snapped to the same 30 px / 53 px grid.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle60_3.Left + 30 = ctrl2.Left And triangle60_3.Top = ctrl2.Top Then
                                    ' Any code from 1 to 4 is accepted on this edge. Any other
                                    ' code sends the tile back and re-enables it, because the snap
                                    ' above had disabled it.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        'chiffrage du triangle
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with the tile's own right edge
                                        ' chiffre1d in row two of the window.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle60_3.Top = triangle60_2.Top
                                        triangle60_3.Left = triangle60_2.Left
                                        triangle60_3.Enabled = True
                                        Exit Sub 'desactive le triangle si la couleur ne correspond pas
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'triangle haut
        If trg1 = 1 Then

            ' The below-neighbour search looks for a placed tile with the same Left and a Top
            ' exactly 53 px greater. Its "h" code must be 3 or 4, and its value goes to chiffre4h,
            ' paired with the tile's bottom chiffre1b.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' The 53 px vertical step here matches the offset the third layout
                                ' uses when it snaps a tile above an anchor.
                                If triangle60_3.Top + 53 = ctrl3.Top And triangle60_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        'chiffrage du triangle
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle60_3.Top = triangle60_2.Top
                                        triangle60_3.Left = triangle60_2.Left
                                        triangle60_3.Enabled = True
                                        Exit Sub 'desactive le triangle si la couleur ne correspond pas
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'repositionner le triangle à sa place apres placement
        For h = 1 To 61
            ' The overlap check scans odd-indexed names (_1, _3, _5), which include triangle60_3,
            ' so its own name is excluded. If a placed odd tile has exactly the same Top and Left,
            ' the tile goes back and is re-enabled. The handler then returns before any window or
            ' counter update, even if trg1 is already 1. This check runs whether or not a snap
            ' happened.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle60_3.Top = ctrl4.Top And triangle60_3.Left = ctrl4.Left And ctrl4.Name <> "triangle60_3" Then
                                triangle60_3.Enabled = True
                                triangle60_3.Top = triangle60_2.Top
                                triangle60_3.Left = triangle60_2.Left
                                triangle60_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        '**************************************************************************************************
        'calcul total
        If trg1 = 1 Then
            ' A new calculseul window opens for each successful snap in this layout. It is shown
            ' first and filled afterwards. Row one holds the anchor pair, row two the
            ' right-neighbour pair and row three the pair below. operation selects the sign; a
            ' value outside 1–4 leaves row one's numbers and sign untouched.
            Dim calcul As New calculseul()
            calcul.Show()
            'addition
            If operation = 1 Then
                ' For addition, the anchor's value comes first and the tile's own left number
                ' second.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

                'soustraction
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first, so the difference shown is not
                ' negative. For example, chiffre2d 3 against chiffre1g 5 shows "5 - 3". On a tie
                ' the else branch runs, and both fields show the same number anyway.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"

                'multiplication
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns values in [0,1), so Int(2 *
                ' Rnd() + 1) is 1 or 2. For example, Rnd 0.7 gives Int(2.4) = 2, which puts the
                ' tile's own number first. Only the display order changes.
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

                'division
            ElseIf operation = 4 Then
                ' Division also shows the larger number first, so 2 and 7 appear as "7 : 2".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row two is filled only when a right neighbour was found. The ordering rules per
            ' operation are the same as for row one, using chiffre3g and chiffre1d.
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
                    'multiplication
                    Randomize()
                    ' Each row draws its own random order, so rows one and two can show their
                    ' pairs in opposite orders.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"

                    'division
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

            ' Row three pairs the neighbour below (chiffre4h) with the tile's bottom edge
            ' chiffre1b, with the same ordering per operation.
            If trh1 = 1 Then
                'addition
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"

                    'sousstraction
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
                    'multiplication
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

                    'division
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
            ' A pair that was not found shows "/" and its result box is disabled so it cannot be
            ' answered. When both extra rows are missing, the total box is disabled too, leaving
            ' only row one active.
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
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row gets a multiplier prefix on both labels.
            ' For example, nombrechiffre 3 gives "3 x". Rows showing "/" get no prefix.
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

        '*************************************************************************************
        'placement du triangle a gauche
        If trg1 = 0 Then
            ' The second layout runs only when the first found no anchor. Here the tile's right
            ' edge meets the anchor's left edge, so the target spot is 30 px left of the anchor
            ' and the anchor's "g" key is used.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                'triangle gauche
                                If triangle60_3.Top - ctrl.Top <= 10 And triangle60_3.Top - ctrl.Top >= -10 And triangle60_3.Left - (ctrl.Left - 30) <= 10 And triangle60_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The drop must be within 10 px of that target. An anchor at
                                    ' Left 100 gives a target Left of 70, so a drop at 78 passes
                                    ' and one at 85 fails. Any code from 1 to 4 is accepted.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        'chiffrage du triangle
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is paired with the tile's own right edge
                                        ' chiffre1d in row one. gauche is set only in this layout.
                                        chiffre2g = chiffreg
                                        triangle60_3.Top = ctrl.Top
                                        ' The snap offset is -30 here, mirroring the +30 used by
                                        ' the first layout.
                                        triangle60_3.Left = ctrl.Left - 30
                                        triangle60_3.Enabled = False
                                        trg2 = 1
                                        'pour la detection de la gauche
                                        gauche = 1
                                    Else
                                        triangle60_3.Top = triangle60_2.Top
                                        triangle60_3.Left = triangle60_2.Left
                                        Exit Sub 'desactive le triangle si la couleur ne correspond pas
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'triangle droite
            If trg2 = 1 Then
                ' With the anchor on the right, the sideways neighbour is searched exactly 30 px
                ' to the left. Its right-edge "d" code must be 2 or 4.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle60_3.Left - 30 = ctrl2.Left And triangle60_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            'chiffrage du triangle
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is paired with the tile's own left edge
                                            ' chiffre1g in row two.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle60_3.Top = triangle60_2.Top
                                            triangle60_3.Left = triangle60_2.Left
                                            triangle60_3.Enabled = True
                                            Exit Sub 'desactive le triangle si la couleur ne correspond pas
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle haut
            If trg2 = 1 Then
                ' The below-neighbour search is the same as in the first layout and fills the same
                ' chiffre4h field.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle60_3.Top + 53 = ctrl3.Top And triangle60_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            'chiffrage du triangle
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle60_3.Top = triangle60_2.Top
                                            triangle60_3.Left = triangle60_2.Left
                                            triangle60_3.Enabled = True
                                            Exit Sub 'desactive le triangle si la couleur ne correspond pas
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap check as in the first layout. A match undoes the snap and
            ' returns before this layout's window opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_3.Top = ctrl4.Top And triangle60_3.Left = ctrl4.Left And ctrl4.Name <> "triangle60_3" Then
                                    triangle60_3.Enabled = True
                                    triangle60_3.Top = triangle60_2.Top
                                    triangle60_3.Left = triangle60_2.Left
                                    triangle60_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'calcul total
            If trg2 = 1 Then
                ' Row one of this window pairs the anchor's left-edge value chiffre2g with the
                ' tile's right number chiffre1d.
                Dim calcul As New calculseul()
                calcul.Show()
                'addition
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                    'soustraction
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"

                    'multiplication
                ElseIf operation = 3 Then
                    'multiplication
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

                    'division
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


                ' Row two pairs the left neighbour's chiffre3d with the tile's left number
                ' chiffre1g, with the larger-first and random rules as before.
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
                        'multiplication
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

                        'division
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

                ' Row three is the same as in the first layout: chiffre4h against chiffre1b.
                If trh2 = 1 Then
                    'addition
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"

                        'sousstraction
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
                        'multiplication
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

                        'division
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
                ' Rows without a pair are shown as "/" and locked, as in the first layout.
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

                ' Multiplier prefixes are added only to the rows this layout actually filled.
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


        '*****************************************************************************
        'placement du triangle bas
        If trg1 = 0 And trg2 = 0 Then
            ' The third layout runs only when neither sideways layout found an anchor. The tile
            ' sits 53 px above an anchor whose "h" code must be 3 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The sum Top - ctrl.Top + 53 is zero exactly at ctrl.Top - 53. An
                                ' anchor at Top 300 gives a target of 247, so a drop at 255 passes
                                ' (255 - 300 + 53 = 8) and one at 265 fails.
                                If triangle60_3.Top - ctrl.Top + 53 <= 10 And triangle60_3.Top - ctrl.Top + 53 >= -10 And triangle60_3.Left - ctrl.Left <= 10 And triangle60_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        'chiffrage du triangle
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h pairs the anchor's value with the tile's
                                        ' bottom chiffre1b. The tile then snaps exactly 53 px
                                        ' above the anchor, on the same Left.
                                        chiffre2h = chiffreh
                                        triangle60_3.Top = ctrl.Top - 53
                                        triangle60_3.Left = ctrl.Left
                                        triangle60_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle60_3.Top = triangle60_2.Top
                                        triangle60_3.Left = triangle60_2.Left
                                        Exit Sub 'desactive le triangle si la couleur ne correspond pas
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'triangle droite
            If trg3 = 1 Then
                ' After this snap, a placed tile exactly 30 px to the left supplies its "d" value
                ' if its code is 2 or 4. The value goes to chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle60_3.Left - 30 = ctrl2.Left And triangle60_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            'chiffrage du triangle
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle60_3.Top = triangle60_2.Top
                                            triangle60_3.Left = triangle60_2.Left
                                            triangle60_3.Enabled = True
                                            Exit Sub 'desactive le triangle si la couleur ne correspond pas
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle gauche
            If trg3 = 1 Then
                ' A tile exactly 30 px to the right is checked next with its "g" key. Any code
                ' from 1 to 4 is accepted, and the result is read into chiffre3g.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle60_3.Left + 30 = ctrl3.Left And triangle60_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            'chiffrage du triangle
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle60_3.Top = triangle60_2.Top
                                            triangle60_3.Left = triangle60_2.Left
                                            triangle60_3.Enabled = True
                                            Exit Sub 'desactive le triangle si la couleur ne correspond pas
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap check as the other layouts. A coinciding placed odd tile
            ' cancels this snap before any window opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_3.Top = ctrl4.Top And triangle60_3.Left = ctrl4.Left And ctrl4.Name <> "triangle60_3" Then
                                    triangle60_3.Enabled = True
                                    triangle60_3.Top = triangle60_2.Top
                                    triangle60_3.Left = triangle60_2.Left
                                    triangle60_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'calcul total
            If trg3 = 1 Then
                ' Row one of this window pairs the anchor's value chiffre2h with the tile's bottom
                ' number chiffre1b.
                Dim calcul As New calculseul()
                calcul.Show()
                'addition
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"

                    'soustraction
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"

                    'multiplication
                ElseIf operation = 3 Then
                    'multiplication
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

                    'division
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


                ' Row two is shown when trd3 is set and displays chiffre3d against the tile's left
                ' number chiffre1g.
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
                        'multiplication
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

                        'division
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

                ' Row three is filled only when trh3 is 1 and uses chiffre4h against chiffre1b.
                If trh3 = 1 Then
                    'addition
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"

                        'sousstraction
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
                        'multiplication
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

                        'division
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
                ' Rows without a pair are shown as "/" and locked, and the total is locked when
                ' both extra rows are missing.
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

                ' Prefixes go only on row one and on the rows this layout filled.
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
        ' The counter goes up by one per release that snapped in any layout. Releases that ended
        ' early through a mismatch or an overlap never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When none of the three attempts found an anchor, the tile returns to triangle60_2's
        ' position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle60_3.Top = triangle60_2.Top
            triangle60_3.Left = triangle60_2.Left
        End If
    End Sub

End Class
