' Decides, when the mouse is released over the dragged piece triangle46_1, whether it snaps next
' to a piece already fixed in Panel1, and if so opens a calculseul window filled with the sums to
' work out. A right click swaps it for triangle46_2 instead. Three placements are tried in a fixed
' order: to the right of an anchor, to its left, then above it. Each later try runs only when the
' earlier ones snapped nothing, so at most one window opens per release. Neighbour sides are
' checked by setting couleur1 or chiffre before calling couleur_triangle or chiffrage and reading
' couleur or chiffred/chiffreg/chiffreh back afterwards. A failed check sends the piece back to
' triangle46_2's position and leaves early; an accepted drop raises the placed-piece counter.
Imports System.Drawing.Imaging.ColorMatrix
Imports System.Net.Mime.MediaTypeNames
Imports System.Media
Imports System.Math
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle46_1. The values handed to couleur_triangle and
    ''' chiffrage, and read back from them, are not parameters. They travel through names such as
    ''' couleur1, couleur, chiffre, chiffred, chiffreg and chiffreh, which this method does not
    ''' declare.
    ''' </summary>
    Private Sub triangle46_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_1.MouseUpEvent

        ' Right button (value 2) hides this piece and shows triangle46_2 in front of the other
        ' controls. Nothing else runs, so a right click changes no flag, opens no window and
        ' leaves the counter alone.
        If e.button = 2 Then
            triangle46_1.Visible = False
            triangle46_2.Visible = True
            triangle46_2.BringToFront()
            Exit Sub
        End If
        ' Left button ends the drag. The placement checks below run for any button but the right
        ' one.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release. trg1, trg2 and trg3 say which of the three
        ' placements snapped; trd and trh for each say whether a second or third neighbour side
        ' also matched. The later blocks decide everything from these flags, so values left from
        ' an earlier drop would fill the wrong rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The values on this piece's own sides. chiffre1g is paired with a neighbour's d side,
        ' chiffre1d with a neighbour's g side, and chiffre1b with a neighbour's h side.
        chiffre1g = 2
        chiffre1d = 6
        chiffre1b = 3
        ' First placement: look for an anchor such that this piece lands 30 pixels to its right at
        ' the same height. Only names ending in _2, _4 or _6 are built here, so triangle46_1 and
        ' other odd-suffixed pieces never act as anchors. A built name with no matching control in
        ' Panel1 is simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled marks a piece already fixed in place. Anchors must also sit
                        ' higher than socle1.Top minus one triangle1_1 height; with socle1.Top 500
                        ' and a height of 50, only pieces with Top under 450 count.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "12_4" and couleur1 becomes "coul12_4d". The
                            ' length 12 just reaches past the end of any such suffix.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap tolerance is 10 pixels on both axes around the spot 30 pixels
                            ' right of the anchor. With an anchor at Left 100, Top 200, the target
                            ' is Left 130; a drop at Left 137, Top 205 is off by 7 and 5 and
                            ' snaps, while Left 141 (off by 11) does not.
                            If triangle46_1.Top - ctrl.Top <= 10 And triangle46_1.Top - ctrl.Top >= -10 And triangle46_1.Left - (ctrl.Left + 30) <= 10 And triangle46_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d side accepts colour values 1 to 4. chiffre is set
                                ' just before chiffrage is called, and chiffred is read right
                                ' after as the first operand of the first row.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then          'triangle bleu 
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()            'Triangle bien placé mais dessus d'un autre
                                    chiffre2d = chiffred
                                    ' Snap exactly onto the computed spot and disable the piece,
                                    ' so it now counts as fixed in the same Enabled tests used
                                    ' here. The scan keeps going, so when several anchors qualify,
                                    ' the last one in name order supplies chiffre2d.
                                    triangle46_1.Top = ctrl.Top
                                    triangle46_1.Left = ctrl.Left + 30
                                    triangle46_1.Enabled = False
                                    ' trg1 gates both neighbour scans below and the first window.
                                    trg1 = 1
                                Else          'mauvaise couleur et sur aucun autre triangle
                                    ' Colour out of range: the piece returns to where triangle46_2
                                    ' sits and the handler ends. Enabled is not touched in this
                                    ' branch, and no window or counter change follows.
                                    triangle46_1.Top = triangle46_2.Top         'triangle Mauvaise couleur 
                                    triangle46_1.Left = triangle46_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece fixed right of an anchor, look for a second neighbour exactly 30 pixels
        ' further right at the same Top. Snapped pieces sit on exact offsets, so no tolerance is
        ' used. Unlike the anchor scan, this one applies no height limit against socle1.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g side is the one that touches this piece's
                                ' right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Its g side must carry colour 2 or 4. Any other colour undoes the
                                ' placement, re-enables the piece and exits. trg1 stays set, but
                                ' no window opens and the counter does not change.
                                If triangle46_1.Left + 30 = ctrl2.Left And triangle46_1.Top = ctrl2.Top Then         'Triangle bien placé mais derriere un autre
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()                          'Triangle bien placé mais dessus d'un autre
                                        ' chiffre3g becomes the first operand of the second row,
                                        ' paired with this piece's chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else          'mauvaise couleur et sur aucun autre triangle
                                        triangle46_1.Top = triangle46_2.Top         'triangle Mauvaise couleur 
                                        triangle46_1.Left = triangle46_2.Left
                                        triangle46_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour check: a piece exactly 53 pixels lower at the same Left.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Its h side must be colour 1 or 4. A match fills chiffre4h for
                                ' the third row; a mismatch undoes the drop as above.
                                If triangle46_1.Top + 53 = ctrl3.Top And triangle46_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle46_1.Top = triangle46_2.Top         'triangle Mauvaise couleur 
                                        triangle46_1.Left = triangle46_2.Left
                                        triangle46_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Collision check against fixed odd-suffixed pieces: if one sits at exactly this piece's
        ' Top and Left, the drop is undone. triangle46_1 is odd-suffixed itself and disabled once
        ' snapped, hence the name test that stops it matching itself. This check runs even when
        ' nothing snapped.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle46_1.Top = ctrl4.Top And triangle46_1.Left = ctrl4.Left _
                            And ctrl4.Name <> "triangle46_1" Then
                                ' Enabled is set both before and after the move, leaving the piece
                                ' draggable again. Exit Sub skips the window and the counter.
                                triangle46_1.Enabled = True
                                triangle46_1.Top = triangle46_2.Top         'triangle Mauvaise couleur 
                                triangle46_1.Left = triangle46_2.Left
                                triangle46_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Builds the window for a right-of-anchor drop. Each row shows two operands and a sign
        ' chosen by operation: 1 add, 2 subtract, 3 multiply, 4 divide. Any other value leaves the
        ' row's text as the form sets it.
        If trg1 = 1 Then        'dès qu'un triangle est placé sur le triangle 46 gauche
            ' New runs on each accepted drop, so every accepted piece opens its own calculseul
            ' window. Show returns at once without waiting, so the labels are filled while the
            ' window is already visible.
            Dim calcul1 As New calculseul
            calcul1.Show()
            If operation = 1 Then       '1   'addition
                ' Addition keeps the anchor's value first: chiffre2d 4 and chiffre1g 2 show as 4 +
                ' 2.
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then       '2 'Soustraction
                ' Subtraction puts the larger value first, so 2 and 4 show as 4 - 2. When the
                ' values are equal the else branch runs, which shows the same numbers either way.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then       '3 'Multiplication
                ' Multiplication order is random. Rnd lies in [0, 1), so 2 * Rnd + 1 lies in [1,
                ' 3) and Int gives 1 or 2 with equal odds; 1 keeps the anchor's value first.
                ' Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = Int((2) * Rnd() + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then       '4 'division 
                ' Division also shows the larger value first, e.g. 6 and 3 as 6 : 3.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' Second row only when a neighbour matched on the right. Same operator rules, with
            ' chiffre3g against chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then       '1   'addition
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then       '2 'Soustraction
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then       '3 'Multiplication
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then       '4 'division 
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
            ' Third row only when a neighbour matched below, with chiffre4h against chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then       '1   'addition
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then       '2 'Soustraction
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then       '3 'Multiplication
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then       '4 'division 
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
            ' Rows with no neighbour are filled with "/" and their result boxes disabled, so only
            ' real sums can be answered.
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
            ' With just the first row in use, total is shown as "/" and disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each row in use gets nombrechiffre followed by " x" in
            ' both its m labels. Rows shown as "/" get none.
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

        ' Second placement, tried only if nothing snapped on the right. The target spot is 30
        ' pixels left of an anchor: an anchor at Left 100 gives target Left 70, so a drop at Left
        ' 62 (off by 8) snaps.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's g side is the one facing this piece, so the
                                ' suffix letter is "g".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle46_1.Top - ctrl.Top <= 10 And triangle46_1.Top - ctrl.Top >= -10 And triangle46_1.Left - (ctrl.Left - 30) <= 10 And triangle46_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Only colours 2 or 4 are accepted on that g side. The value
                                    ' goes to chiffre2g as the first operand.
                                    If couleur = 2 Or couleur = 4 Then          'triangle bleu 
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()            'Triangle bien placé mais dessus d'un autre
                                        chiffre2g = chiffreg
                                        ' Snap 30 pixels left of the anchor and fix the piece.
                                        ' gauche is set to 1 only on this kind of snap.
                                        triangle46_1.Top = ctrl.Top
                                        triangle46_1.Left = ctrl.Left - 30
                                        triangle46_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else          'mauvaise couleur et sur aucun autre triangle
                                        ' Wrong colour sends the piece back to triangle46_2's
                                        ' position and ends the handler, as in the first
                                        ' placement.
                                        triangle46_1.Top = triangle46_2.Top         'triangle Mauvaise couleur 
                                        triangle46_1.Left = triangle46_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Far-side neighbour: a piece exactly 30 pixels to the left. Its d side may be any
            ' colour from 1 to 4 and feeds chiffre3d, later paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle46_1.Left - 30 = ctrl2.Left And triangle46_1.Top = ctrl2.Top Then         'Triangle bien placé mais derriere un autre
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()                          'Triangle bien placé mais dessus d'un autre
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else          'mauvaise couleur et sur aucun autre triangle
                                            ' A mismatch undoes the snap and re-enables the piece,
                                            ' so trg2 stays set but nothing further happens.
                                            triangle46_1.Top = triangle46_2.Top         'triangle Mauvaise couleur 
                                            triangle46_1.Left = triangle46_2.Left
                                            triangle46_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same below-neighbour check as in the first placement, filling chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle46_1.Top + 53 = ctrl3.Top And triangle46_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle46_1.Top = triangle46_2.Top         'triangle Mauvaise couleur 
                                            triangle46_1.Left = triangle46_2.Left
                                            triangle46_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same collision check against fixed odd-suffixed pieces, run again because this
            ' branch may have moved the piece to a new spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_1.Top = ctrl4.Top And triangle46_1.Left = ctrl4.Left _
                                And ctrl4.Name <> "triangle46_1" Then
                                    triangle46_1.Enabled = True
                                    triangle46_1.Top = triangle46_2.Top         'triangle Mauvaise couleur 
                                    triangle46_1.Left = triangle46_2.Left
                                    triangle46_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for a left-of-anchor drop. The first row pairs chiffre2g with chiffre1d, the
            ' anchor's value first for addition.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then       '1   'addition
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then       '2 'Soustraction
                    ' Larger value first for subtraction, e.g. chiffre2g 1 and chiffre1d 6 show as
                    ' 6 - 1.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then       '3 'Multiplication
                    ' Same coin flip as before: Int(2 * Rnd + 1) gives 1 or 2, and 1 keeps
                    ' chiffre2g first.
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then       '4 'division 
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                ' Second row pairs the left neighbour's chiffre3d with this piece's chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then       '1   'addition
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then       '2 'Soustraction
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then       '3 'Multiplication
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then       '4 'division 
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
                ' Third row pairs chiffre4h from the piece below with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then       '1   'addition
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then       '2 'Soustraction
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then       '3 'Multiplication
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then       '4 'division 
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
                ' Unused rows become "/" with their result boxes disabled; total is disabled only
                ' when both extra rows are missing.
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
                ' Multiplier labels again follow nombrechiffre, only for the rows in use.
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

        ' Third placement, only when neither side placement snapped. The piece must land 53 pixels
        ' above an anchor at the same Left, within 10 pixels. With an anchor at Top 300 the target
        ' is 247; a drop at Top 255 gives 255 - 300 + 53 = 8 and snaps.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's h side faces this piece here.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle46_1.Top - ctrl.Top + 53 <= 10 And _
                                    triangle46_1.Top - ctrl.Top + 53 >= -10 And _
                                    triangle46_1.Left - ctrl.Left <= 10 And _
                                    triangle46_1.Left - ctrl.Left >= -10 Then
                                    ' The h side must be colour 1 or 4. Its value goes to
                                    ' chiffre2h, and the piece is moved to exactly 53 pixels above
                                    ' the anchor.
                                    If couleur = 1 Or couleur = 4 Then          'triangle bleu 
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()            'Triangle bien placé mais dessus d'un autre
                                        chiffre2h = chiffreh
                                        triangle46_1.Top = ctrl.Top - 53
                                        triangle46_1.Left = ctrl.Left
                                        triangle46_1.Enabled = False
                                        trg3 = 1
                                    Else          'mauvaise couleur et sur aucun autre triangle
                                        ' Wrong colour returns the piece to triangle46_2's
                                        ' position and stops.
                                        triangle46_1.Top = triangle46_2.Top         'triangle Mauvaise couleur 
                                        triangle46_1.Left = triangle46_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' From the raised spot, a piece exactly 30 pixels to the left is checked on its d
            ' side, accepting colours 1 to 4, and filling chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle46_1.Left - 30 = ctrl2.Left And triangle46_1.Top = ctrl2.Top Then         'Triangle bien placé mais derriere un autre
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()                          'Triangle bien placé mais dessus d'un autre
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else          'mauvaise couleur et sur aucun autre triangle
                                            triangle46_1.Top = triangle46_2.Top         'triangle Mauvaise couleur 
                                            triangle46_1.Left = triangle46_2.Left
                                            triangle46_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A piece exactly 30 pixels to the right is checked on its g side, accepting colours 2
            ' or 4, and filling chiffre3g. Both scans set the same flag, trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle46_1.Left + 30 = ctrl3.Left And triangle46_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            ' As in the other scans, a mismatch undoes the snap,
                                            ' re-enables the piece and exits before any window
                                            ' opens.
                                            triangle46_1.Top = triangle46_2.Top         'triangle Mauvaise couleur 
                                            triangle46_1.Left = triangle46_2.Left
                                            triangle46_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Collision check once more for the raised position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_1.Top = ctrl4.Top And triangle46_1.Left = ctrl4.Left _
                                And ctrl4.Name <> "triangle46_1" Then
                                    triangle46_1.Enabled = True
                                    triangle46_1.Top = triangle46_2.Top         'triangle Mauvaise couleur 
                                    triangle46_1.Left = triangle46_2.Left
                                    triangle46_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for an above-anchor drop. The first row pairs chiffre2h with chiffre1b under
            ' the same operator rules.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then       '1   'addition
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then       '2 'Soustraction
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then       '3 'Multiplication
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then       '4 'division 
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If
                ' When trd3 is set, the second row shows chiffre3d against chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then       '1   'addition
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then       '2 'Soustraction
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then       '3 'Multiplication
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then       '4 'division 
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
                ' When trh3 is set, the third row shows chiffre4h against chiffre1b with the usual
                ' ordering rules.
                If trh3 = 1 Then
                    If operation = 1 Then       '1   'addition
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then       '2 'Soustraction
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then       '3 'Multiplication
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then       '4 'division 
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
                ' Rows left empty are marked "/" with disabled result boxes, and total is disabled
                ' if only the first row remains.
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
                ' Multiplier labels for this window, again limited to rows in use.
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

        ' Reached only when no check exited early, so the counter grows by exactly one per
        ' accepted drop and compteur shows the new count. A rejected neighbour or collision leaves
        ' it unchanged.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' Nothing snapped, for example a drop far from every anchor: the piece goes back to
        ' triangle46_2's position. Enabled is left as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle46_1.Top = triangle46_2.Top
            triangle46_1.Left = triangle46_2.Left
        End If

    End Sub
End Class
