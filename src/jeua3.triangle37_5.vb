' Handles the mouse release on the picture control triangle37_5 in Panel1. The handler tries to
' snap it against a triangle control that is already placed, meaning disabled and even-numbered,
' and on success opens a calculseul form filled with arithmetic exercises built from the numbers
' on the touching edges. Three placement attempts run in order, each only when the earlier ones
' snapped nothing: a neighbour to the left, then one to the right, then one below. After a snap,
' exact-position checks look for extra neighbours, and each one adds an exercise row. Every
' rejection path moves triangle37_5 to the Top and Left of triangle37_2. All the state (the tr*
' flags, the chiffre* numbers, couleur, operation and the counter) lives in form-level fields
' shared with couleur_triangle and chiffrage.
Imports System.Media
Imports Microsoft.VisualBasic.FileIO
Imports System.Data.OleDb

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per button release. The right button swaps this control for triangle37_6 and
    ''' stops. Any other button goes through the placement attempts below, which may move, disable
    ''' or return triangle37_5, open one calculseul form and bump the counter. Only the right button
    ''' skips them.
    ''' </summary>
    Private Sub triangle37_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_5.MouseUpEvent


        ' A right click hides this piece and brings triangle37_6 to the front. The rest of the
        ' handler does not run for triangle37_5.
        If (e.button = 2) Then
            triangle37_5.Visible = False
            triangle37_6.Visible = True
            triangle37_6.BringToFront()
            Exit Sub
        End If
        ' Button value 1 is the left button; clearing _mouseDown ends the drag state that the move
        ' handling relies on. Other buttons, such as the middle one, leave _mouseDown unchanged
        ' but still run the placement logic below.
        If (e.button = 1) Then
            _mouseDown = False
        End If
        ' The nine flags are form fields that keep their values between calls, so they must be
        ' cleared before every attempt. Otherwise a flag left over from another piece's handler
        ' could open a form or count a placement that did not happen here. In each pair, the g
        ' flag marks the first snap, d a side neighbour and h a neighbour below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge numbers of this piece: 4 on its g side, 1 on its d side and 7 on its b side.
        ' Each exercise pairs one of these with the number on the edge of the neighbour that
        ' touches it.
        chiffre1g = 4
        chiffre1d = 1
        chiffre1b = 7
        ' First attempt: look for a placed control that triangle37_5 was dropped just to the right
        ' of. Names run from triangle1_2 to triangle61_6, and each name is matched by a linear
        ' search of Panel1.Controls. The scan does not stop at a match, so a later match can move
        ' the piece again.
        For a = 1 To 61

            ' Only even suffixes 2, 4 and 6 are scanned as snap targets; odd suffixes are checked
            ' separately further down for overlap.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = triangle Then 'Trouver le contrôle correspondant à mon triangle et qui doit être en place:
                        ' Enabled = False marks a control as already placed; this handler sets it
                        ' the same way when it snaps. The Top test skips controls lying within one
                        ' triangle1_1 height above socle1. For example, if socle1.Top is 500 and
                        ' the height is 50, only controls with Top below 450 count.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'vérifier si c'est occupé
                            ' Mid from position 9 drops the 8-letter prefix "triangle", so
                            ' triangle37_4 gives "coul37_4d": the name of the d edge of that
                            ' neighbour. The trailing letter picks the edge, and here it is d
                            ' because the neighbour's d side touches this piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The test two lines down reads couleur right after this call, with
                            ' couleur1 naming the edge just built. The call must therefore come
                            ' after couleur1 is set.
                            couleur_triangle()
                            ' Tolerance of ±10 pixels around the slot 30 pixels right of the
                            ' neighbour. Example: with ctrl.Left at 100 and ctrl.Top at 200, a
                            ' drop at Left 135 and Top 195 gives differences of 5 and -5 and
                            ' snaps. A drop at Left 145 gives 15 and does not.
                            If triangle37_5.Top - ctrl.Top <= 10 And triangle37_5.Top - ctrl.Top >= -10 And triangle37_5.Left - (ctrl.Left + 30) <= 10 And triangle37_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' For a d edge only couleur 3 or 4 fits. Any other value rejects
                                ' the drop at once, even if a later control in the scan would have
                                ' fitted.
                                If couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is given the same edge name in chiffre, and
                                    ' chiffred is read right after it as the neighbour's number
                                    ' for this edge.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the later
                                    ' neighbour and overlap checks use strict equality instead of
                                    ' a tolerance.
                                    triangle37_5.Top = ctrl.Top
                                    triangle37_5.Left = ctrl.Left + 30
                                    ' Disabling makes this piece count as placed for later scans
                                    ' in this and other handlers. It also stops further clicks on
                                    ' it until a rejection path enables it again.
                                    triangle37_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected drop goes back to triangle37_2's position. Exit
                                    ' Sub skips the form and the counter, and trg1 stays 0.
                                    triangle37_5.Top = triangle37_2.Top
                                    triangle37_5.Left = triangle37_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If


                Next
            Next
        Next
        ' Only after a left-side snap: look for a placed control exactly 30 pixels to the right on
        ' the same row. Its g edge, which touches this piece's d edge, gives the second exercise.
        If trg1 = 1 Then
            For c = 1 To 61

                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then 'Trouver le contrôle correspondant à mon triangle et qui doit être en place:
                            If ctrl2.Enabled = False Then 'vérifier si c'est occupé
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Strict equality works because triangle37_5 was just snapped. A
                                ' neighbour 1 pixel off is ignored rather than rejected.
                                If triangle37_5.Left + 30 = ctrl2.Left And triangle37_5.Top = ctrl2.Top Then
                                    ' A g edge accepts couleur 2 or 4. A mismatch undoes the snap:
                                    ' it returns the piece and re-enables it so it can be dragged
                                    ' again.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 tells the form-building step below to fill row two;
                                        ' without it that row shows "/".
                                        trd1 = 1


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
            Next
        End If

        ' Also only after a left-side snap: a placed control exactly 53 pixels lower in the same
        ' column. Its h edge is paired with chiffre1b for row three.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then 'Trouver le contrôle correspondant à mon triangle et qui doit être en place:
                            If ctrl3.Enabled = False Then 'vérifier si c'est occupé
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: with the piece snapped at Top 200 and Left 130, only a
                                ' control at Top 253 and Left 130 matches.
                                If triangle37_5.Top + 53 = ctrl3.Top And triangle37_5.Left = ctrl3.Left Then
                                    ' An h edge accepts couleur 1 or 4; any other value undoes the
                                    ' snap exactly as for the side neighbour.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1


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
            Next
        End If

        ' Overlap check over odd suffixes 1, 3 and 5: if another disabled odd-numbered control
        ' already sits at exactly this position, the drop is undone. It runs even when nothing
        ' snapped, and then compares against the unsnapped drop point.
        For h = 1 To 61

            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then 'Trouver le contrôle correspondant à mon triangle et qui doit être en place:
                        If ctrl4.Enabled = False Then
                            ' triangle37_5 is itself an odd-numbered name and may now be disabled
                            ' at this very spot, so it must be excluded or every snap would be
                            ' rejected.
                            If triangle37_5.Top = ctrl4.Top And triangle37_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle37_5" Then 'vu qu'on demande le nom du triangle ,du socle en dessous pas normal
                                triangle37_5.Enabled = True
                                triangle37_5.Top = triangle37_2.Top
                                triangle37_5.Left = triangle37_2.Left
                                triangle37_5.Enabled = True 'rendre à nouveau le triangle clickable
                                Exit Sub
                            End If
                        End If
                    End If


                Next
            Next
        Next
        ' Builds one calculseul exercise form for a left-side snap. Row one is always filled; rows
        ' two and three only when their flags are set. The form is shown first and its fields are
        ' filled afterwards.
        If trg1 = 1 Then
            Dim item3 As New calculseul
            item3.Show()
            ' operation picks the exercise type: 1 is addition, 2 subtraction, 3 multiplication
            ' and 4 division. Any other value leaves the row's numbers and sign as the form set
            ' them.
            If operation = 1 Then
                item3.chiffre1.Text = chiffre2d
                item3.chiffre2.text = chiffre1g
                item3.signe1.Text = "+"

            Else
                If operation = 2 Then


                    ' For subtraction the larger number goes first so the answer is not negative.
                    ' Example: chiffre2d 9 and chiffre1g 4 show "9 - 4", while chiffre2d 3 shows
                    ' "4 - 3". On a tie the piece's own number is written first.
                    If chiffre2d > chiffre1g Then
                        item3.chiffre1.Text = chiffre2d
                        item3.chiffre2.text = chiffre1g

                    Else
                        item3.chiffre1.Text = chiffre1g
                        item3.chiffre2.text = chiffre2d
                    End If
                    item3.signe1.Text = "-"
                Else
                    If operation = 3 Then

                        Randomize()
                        ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1
                        ' lies from 1 up to but not including 3, and Int gives 1 or 2. It picks
                        ' the factor order at random. Randomize reseeds from the timer before each
                        ' draw.
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            item3.chiffre1.Text = chiffre2d
                            item3.chiffre2.text = chiffre1g
                        Else
                            item3.chiffre1.Text = chiffre1g
                            item3.chiffre2.text = chiffre2d
                        End If
                        item3.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division also puts the larger number first. Whether it divides
                            ' evenly is not checked here.
                            If chiffre2d > chiffre1g Then
                                item3.chiffre1.Text = chiffre2d
                                item3.chiffre2.text = chiffre1g
                            Else
                                item3.chiffre1.Text = chiffre1g
                                item3.chiffre2.text = chiffre2d
                            End If
                            item3.signe1.Text = ":"
                        End If
                    End If

                End If
            End If
            ' Row two pairs the right neighbour's g number, chiffre3g, with this piece's d number.
            ' It uses the same four operation cases and the same ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    item3.chiffre3.Text = chiffre3g
                    item3.chiffre4.text = chiffre1d
                    item3.signe2.Text = "+"
                Else
                    If operation = 2 Then


                        If chiffre3g > chiffre1d Then
                            item3.chiffre3.Text = chiffre3g
                            item3.chiffre4.text = chiffre1d

                        Else
                            item3.chiffre3.Text = chiffre1d
                            item3.chiffre4.text = chiffre3g
                        End If
                        item3.signe2.Text = "-"
                    Else
                        If operation = 3 Then

                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                item3.chiffre3.Text = chiffre3g
                                item3.chiffre4.text = chiffre1d
                            Else
                                item3.chiffre3.Text = chiffre1d
                                item3.chiffre4.text = chiffre3g
                            End If
                            item3.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    item3.chiffre3.Text = chiffre3g
                                    item3.chiffre4.text = chiffre1d
                                Else
                                    item3.chiffre3.Text = chiffre1d
                                    item3.chiffre4.text = chiffre3g
                                End If
                                item3.signe2.Text = ":"
                            End If
                        End If

                    End If

                End If
            End If
            ' Row three pairs the lower neighbour's h number, chiffre4h, with this piece's b
            ' number, chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    item3.chiffre5.Text = chiffre4h
                    item3.chiffre6.text = chiffre1b
                    item3.signe3.Text = "+"
                Else
                    If operation = 2 Then


                        If chiffre4h > chiffre1b Then
                            item3.chiffre5.Text = chiffre4h
                            item3.chiffre6.text = chiffre1b

                        Else
                            item3.chiffre5.Text = chiffre1b
                            item3.chiffre6.text = chiffre4h
                        End If
                        item3.signe3.Text = "-"
                    Else
                        If operation = 3 Then

                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                item3.chiffre5.Text = chiffre4h
                                item3.chiffre6.text = chiffre1b
                            Else
                                item3.chiffre5.Text = chiffre1b
                                item3.chiffre6.text = chiffre4h
                            End If
                            item3.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    item3.chiffre5.Text = chiffre4h
                                    item3.chiffre6.text = chiffre1b
                                Else
                                    item3.chiffre5.Text = chiffre1b
                                    item3.chiffre6.text = chiffre4h
                                End If
                                item3.signe3.Text = ":"
                            End If
                        End If

                    End If

                End If
            End If
            ' With no right neighbour, row two is marked "/" and its answer box is disabled so it
            ' cannot be filled in.
            If trd1 = 0 Then
                item3.chiffre3.text = "/"
                item3.chiffre4.text = "/"
                item3.resultat2.text = "/"
                item3.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                item3.chiffre5.text = "/"
                item3.chiffre6.text = "/"
                item3.resultat3.text = "/"
                item3.resultat3.Enabled = False
            End If
            ' The total box is disabled only when row one is the sole exercise. With one or more
            ' extra rows it stays open.
            If trd1 = 0 And trh1 = 0 Then
                item3.total.text = "/"
                item3.total.Enabled = False
            End If

            ' When chiffremultiple is 1, every filled row gets a multiplier label built from
            ' nombrechiffre. Rows two and three are labelled only if they hold an exercise.
            If chiffremultiple = 1 Then

                item3.m1.Text = nombrechiffre & " x"

                item3.m2.Text = nombrechiffre & " x"


                If trd1 = 1 Then

                    item3.m3.Text = nombrechiffre & " x"
                    item3.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then


                    item3.m5.Text = nombrechiffre & " x"
                    item3.m6.Text = nombrechiffre & " x"


                End If
            End If

        End If

        ' Second attempt, run only when the first snapped nothing: look for a placed control that
        ' triangle37_5 was dropped just to the left of. The piece's d side then touches the
        ' neighbour's g edge, so the g colour and number are used.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then 'Trouver le contrôle correspondant à mon triangle et qui doit être en place:
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'vérifier si c'est occupé
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 pixel tolerance, now around the slot 30 pixels left of
                                ' the neighbour. Example: ctrl.Left 100 targets 70, so a drop at
                                ' Left 62 (difference -8) snaps.
                                If triangle37_5.Top - ctrl.Top <= 10 And triangle37_5.Top - ctrl.Top >= -10 And triangle37_5.Left - (ctrl.Left - 30) <= 10 And triangle37_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle37_5.Top = ctrl.Top
                                        triangle37_5.Left = ctrl.Left - 30
                                        triangle37_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this attempt and is not read in
                                        ' this handler.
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
            Next
            ' Only after a right-side snap: a placed control exactly 30 pixels further left. Its d
            ' edge meets this piece's g side, and a bad colour undoes the snap.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then 'Trouver le contrôle correspondant à mon triangle et qui doit être en place:
                                If ctrl2.Enabled = False Then 'vérifier si c'est occupé
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: snapped at Left 70, only a control at Left 40 on
                                    ' the same Top is considered.
                                    If triangle37_5.Left - 30 = ctrl2.Left And triangle37_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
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
                    Next
                Next
            End If

            ' The lower-neighbour check is identical to the first attempt's. It writes the same
            ' chiffre4h field, which row three reads.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then 'Trouver le contrôle correspondant à mon triangle et qui doit être en place:
                                If ctrl3.Enabled = False Then 'vérifier si c'est occupé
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
                Next
            End If

            ' The same overlap check as before. It protects against snapping onto a spot already
            ' taken by another odd-numbered piece.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then 'Trouver le contrôle correspondant à mon triangle et qui doit être en place:
                            If ctrl4.Enabled = False Then 'vérifier si c'est occupé
                                If triangle37_5.Top = ctrl4.Top And triangle37_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle37_5" Then 'vu qu'on demande le nom du triangle ,du socle en dessous pas normal
                                    triangle37_5.Enabled = True
                                    triangle37_5.Top = triangle37_2.Top
                                    triangle37_5.Left = triangle37_2.Left
                                    triangle37_5.Enabled = True 'rendre à nouveau le triangle clickable
                                    Exit Sub
                                End If
                            End If
                        End If


                    Next
                Next
            Next
            ' Exercise form for a right-side snap. Row one pairs chiffre2g with the piece's d
            ' number, row two chiffre3d with its g number, and row three chiffre4h with its b
            ' number. The operation cases are the same as in the first form.
            If trg2 = 1 Then
                Dim ite As New calculseul
                ite.Show()
                If operation = 1 Then
                    ite.chiffre1.Text = chiffre2g
                    ite.chiffre2.text = chiffre1d
                    ite.signe1.Text = "+"

                Else
                    If operation = 2 Then


                        ' Example: chiffre2g 2 against chiffre1d 1 shows "2 - 1". If chiffre2g is
                        ' 1, the tie puts chiffre1d first.
                        If chiffre2g > chiffre1d Then
                            ite.chiffre1.Text = chiffre2g
                            ite.chiffre2.text = chiffre1d

                        Else
                            ite.chiffre1.Text = chiffre1d
                            ite.chiffre2.text = chiffre2g
                        End If
                        ite.signe1.Text = "-"
                    Else
                        If operation = 3 Then

                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                ite.chiffre1.Text = chiffre2g
                                ite.chiffre2.text = chiffre1d
                            Else
                                ite.chiffre1.Text = chiffre1d
                                ite.chiffre2.text = chiffre2g
                            End If
                            ite.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    ite.chiffre1.Text = chiffre2g
                                    ite.chiffre2.text = chiffre1d
                                Else
                                    ite.chiffre1.Text = chiffre1d
                                    ite.chiffre2.text = chiffre2g
                                End If
                                ite.signe1.Text = ":"
                            End If
                        End If

                    End If
                End If
                ' Row two exists only if the left neighbour check set trd2.
                If trd2 = 1 Then
                    If operation = 1 Then
                        ite.chiffre3.Text = chiffre3d
                        ite.chiffre4.text = chiffre1g
                        ite.signe2.Text = "+"
                    Else
                        If operation = 2 Then


                            If chiffre3d > chiffre1g Then
                                ite.chiffre3.Text = chiffre3d
                                ite.chiffre4.text = chiffre1g

                            Else
                                ite.chiffre3.Text = chiffre1g
                                ite.chiffre4.text = chiffre3d
                            End If
                            ite.signe2.Text = "-"
                        Else
                            If operation = 3 Then

                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    ite.chiffre3.Text = chiffre3d
                                    ite.chiffre4.text = chiffre1g
                                Else
                                    ite.chiffre3.Text = chiffre1g
                                    ite.chiffre4.text = chiffre3d
                                End If
                                ite.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        ite.chiffre3.Text = chiffre3d
                                        ite.chiffre4.text = chiffre1g
                                    Else
                                        ite.chiffre3.Text = chiffre1g
                                        ite.chiffre4.text = chiffre3d
                                    End If
                                    ite.signe2.Text = ":"
                                End If
                            End If

                        End If

                    End If
                End If
                ' Row three exists only if the lower neighbour check set trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        ite.chiffre5.Text = chiffre4h
                        ite.chiffre6.text = chiffre1b
                        ite.signe3.Text = "+"
                    Else
                        If operation = 2 Then


                            If chiffre4h > chiffre1b Then
                                ite.chiffre5.Text = chiffre4h
                                ite.chiffre6.text = chiffre1b

                            Else
                                ite.chiffre5.Text = chiffre1b
                                ite.chiffre6.text = chiffre4h
                            End If
                            ite.signe3.Text = "-"
                        Else
                            If operation = 3 Then

                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    ite.chiffre5.Text = chiffre4h
                                    ite.chiffre6.text = chiffre1b
                                Else
                                    ite.chiffre5.Text = chiffre1b
                                    ite.chiffre6.text = chiffre4h
                                End If
                                ite.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        ite.chiffre5.Text = chiffre4h
                                        ite.chiffre6.text = chiffre1b
                                    Else
                                        ite.chiffre5.Text = chiffre1b
                                        ite.chiffre6.text = chiffre4h
                                    End If
                                    ite.signe3.Text = ":"
                                End If
                            End If

                        End If

                    End If
                End If
                ' Rows without a neighbour are blanked with "/" and locked, as in the first form.
                If trd2 = 0 Then
                    ite.chiffre3.text = "/"
                    ite.chiffre4.text = "/"
                    ite.resultat2.text = "/"
                    ite.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    ite.chiffre5.text = "/"
                    ite.chiffre6.text = "/"
                    ite.resultat3.text = "/"
                    ite.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    ite.total.text = "/"
                    ite.total.Enabled = False
                End If
                ' The multiplier labels follow the same row flags as the exercises.
                If chiffremultiple = 1 Then

                    ite.m1.Text = nombrechiffre & " x"

                    ite.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then


                        ite.m3.Text = nombrechiffre & " x"

                        ite.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then

                        ite.m5.Text = nombrechiffre & " x"

                        ite.m6.Text = nombrechiffre & " x"


                    End If
                End If

            End If
        End If

        ' Third attempt, only when neither side attempt snapped: look for a placed control that
        ' triangle37_5 was dropped just above. The neighbour's h edge meets this piece's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then 'Trouver le contrôle correspondant à mon triangle et qui doit être en place:
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'vérifier si c'est occupé
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The expression equals the piece's Top minus (ctrl.Top - 53), so
                                ' this is a ±10 window around the slot 53 pixels above the
                                ' neighbour. Example: ctrl.Top 200 and a drop at Top 150 give 3,
                                ' which snaps to Top 147.
                                If triangle37_5.Top - ctrl.Top + 53 <= 10 And triangle37_5.Top - ctrl.Top + 53 >= -10 And triangle37_5.Left - ctrl.Left <= 10 And triangle37_5.Left - ctrl.Left >= -10 Then
                                    ' For an h edge only couleur 1 or 4 fits; other values send
                                    ' the piece back without snapping.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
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
            Next


            ' After an upper snap, a placed control exactly 30 pixels to the left supplies its d
            ' edge for row two.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then 'Trouver le contrôle correspondant à mon triangle et qui doit être en place:
                                If ctrl2.Enabled = False Then 'vérifier si c'est occupé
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
                    Next
                Next
            End If

            ' A right-hand neighbour also sets trd3, but its number goes into chiffre3g. When both
            ' sides match, the same flag covers both.
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then 'Trouver le contrôle correspondant à mon triangle et qui doit être en place:
                                If ctrl3.Enabled = False Then 'vérifier si c'est occupé
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Strict equality again relies on the snap made a few lines
                                    ' above.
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
                Next
            End If

            ' Overlap check for the upper snap, identical to the other two attempts.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then 'Trouver le contrôle correspondant à mon triangle et qui doit être en place:
                            If ctrl4.Enabled = False Then
                                If triangle37_5.Top = ctrl4.Top And triangle37_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle37_5" Then 'vu qu'on demande le nom du triangle ,du socle en dessous pas normal
                                    triangle37_5.Enabled = True
                                    triangle37_5.Top = triangle37_2.Top
                                    triangle37_5.Left = triangle37_2.Left
                                    triangle37_5.Enabled = True 'rendre à nouveau le triangle clickable
                                    Exit Sub
                                End If
                            End If
                        End If


                    Next
                Next
            Next

            ' Exercise form for an upper snap. Row one pairs the neighbour's h number, chiffre2h,
            ' with this piece's b number.
            If trg3 = 1 Then
                Dim item4 As New calculseul
                item4.Show()

                If operation = 1 Then
                    item4.chiffre1.Text = chiffre2h
                    item4.chiffre2.text = chiffre1b
                    item4.signe1.Text = "+"

                Else
                    If operation = 2 Then


                        ' Example: chiffre2h 5 against chiffre1b 7 shows "7 - 5", because the
                        ' larger number goes first.
                        If chiffre2h > chiffre1b Then
                            item4.chiffre1.Text = chiffre2h
                            item4.chiffre2.text = chiffre1b

                        Else
                            item4.chiffre1.Text = chiffre1b
                            item4.chiffre2.text = chiffre2h
                        End If
                        item4.signe1.Text = "-"
                    Else
                        If operation = 3 Then

                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                item4.chiffre1.Text = chiffre2h
                                item4.chiffre2.text = chiffre1b
                            Else
                                item4.chiffre1.Text = chiffre1b
                                item4.chiffre2.text = chiffre2h
                            End If
                            item4.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    item4.chiffre1.Text = chiffre2h
                                    item4.chiffre2.text = chiffre1b
                                Else
                                    item4.chiffre1.Text = chiffre1b
                                    item4.chiffre2.text = chiffre2h
                                End If
                                item4.signe1.Text = ":"
                            End If
                        End If

                    End If
                End If
                ' Row two pairs chiffre3d with this piece's g number.
                If trd3 = 1 Then
                    If operation = 1 Then
                        item4.chiffre3.Text = chiffre3d
                        item4.chiffre4.text = chiffre1g
                        item4.signe2.Text = "+"
                    Else
                        If operation = 2 Then


                            If chiffre3d > chiffre1g Then
                                item4.chiffre3.Text = chiffre3d
                                item4.chiffre4.text = chiffre1g

                            Else
                                item4.chiffre3.Text = chiffre1g
                                item4.chiffre4.text = chiffre3d
                            End If
                            item4.signe2.Text = "-"
                        Else
                            If operation = 3 Then

                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    item4.chiffre3.Text = chiffre3d
                                    item4.chiffre4.text = chiffre1g
                                Else
                                    item4.chiffre3.Text = chiffre1g
                                    item4.chiffre4.text = chiffre3d
                                End If
                                item4.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        item4.chiffre3.Text = chiffre3d
                                        item4.chiffre4.text = chiffre1g
                                    Else
                                        item4.chiffre3.Text = chiffre1g
                                        item4.chiffre4.text = chiffre3d
                                    End If
                                    item4.signe2.Text = ":"
                                End If
                            End If

                        End If

                    End If
                End If
                ' Row three depends on trh3, which no check in this attempt sets, so its value is
                ' the one cleared at the top of the handler.
                If trh3 = 1 Then
                    If operation = 1 Then
                        item4.chiffre5.Text = chiffre4h
                        item4.chiffre6.text = chiffre1b
                        item4.signe3.Text = "+"
                    Else
                        If operation = 2 Then


                            If chiffre4h > chiffre1b Then
                                item4.chiffre5.Text = chiffre4h
                                item4.chiffre6.text = chiffre1b

                            Else
                                item4.chiffre5.Text = chiffre1b
                                item4.chiffre6.text = chiffre4h
                            End If
                            item4.signe3.Text = "-"
                        Else
                            If operation = 3 Then

                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    item4.chiffre5.Text = chiffre4h
                                    item4.chiffre6.text = chiffre1b
                                Else
                                    item4.chiffre5.Text = chiffre1b
                                    item4.chiffre6.text = chiffre4h
                                End If
                                item4.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        item4.chiffre5.Text = chiffre4h
                                        item4.chiffre6.text = chiffre1b
                                    Else
                                        item4.chiffre5.Text = chiffre1b
                                        item4.chiffre6.text = chiffre4h
                                    End If
                                    item4.signe3.Text = ":"
                                End If
                            End If

                        End If

                    End If
                End If
                ' Missing rows are marked "/" and locked, as in the other two forms.
                If trd3 = 0 Then
                    item4.chiffre3.text = "/"
                    item4.chiffre4.text = "/"
                    item4.resultat2.text = "/"
                    item4.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    item4.chiffre5.text = "/"
                    item4.chiffre6.text = "/"
                    item4.resultat3.text = "/"
                    item4.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    item4.total.text = "/"
                    item4.total.Enabled = False
                End If

                ' Multiplier labels, as in the other forms, limited to rows that were filled.
                If chiffremultiple = 1 Then

                    item4.m1.Text = nombrechiffre & " x"

                    item4.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then


                        item4.m3.Text = nombrechiffre & " x"

                        item4.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then

                        item4.m5.Text = nombrechiffre & " x"

                        item4.m6.Text = nombrechiffre & " x"


                    End If
                End If

            End If
        End If

        ' Exactly one attempt can snap per release, so the counter rises by at most one. It is
        ' reached only when no rejection path exited early.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' Nothing snapped, for example when the drop was too far from any placed control, so the
        ' piece returns to triangle37_2's position. Enabled is left unchanged here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle37_5.Top = triangle37_2.Top
            triangle37_5.Left = triangle37_2.Left

        End If
    End Sub

End Class
