' Handles releasing the triangle42_4 piece on the form's Panel1. A right-button release swaps the
' piece for triangle42_5; a left-button release tries to snap the piece beside a placed piece, on
' its other side, or on top of it. The three tries run in order and each later one runs only if
' the earlier ones failed. After a snap, placed pieces directly around the new spot are checked by
' exact position, and any overlap sends the piece back to triangle42_1's position. On success a
' calculseul form is filled with number pairs for the chosen operation, and the placed-piece
' counter goes up by one.
Option Strict Off
Option Explicit On

Imports System.Math
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form
#Region "Code généré par le Concepteur Windows Form "
    ''' <summary>
    ''' Control comes back to triangle42_1's position on every rejection. A snap leaves the piece
    ''' disabled at its new spot, and each accepted neighbour is recorded in the trg/trd/trh flags
    ''' and the chiffre fields declared outside this method.
    ''' </summary>
    Private Sub triangle42_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_4.MouseUpEvent
        ' One form variable per placement branch; only the branch that snaps creates and shows its
        ' form.
        Dim calculer1, calculer2, calculer3 As calculseul


        ' The right button shows triangle42_5 instead and brings it to the front so it draws over
        ' the panel's other controls. The placement checks below do not run for triangle42_4.
        If e.button = 2 Then
            triangle42_4.Visible = False
            triangle42_5.Visible = True
            triangle42_5.BringToFront()
            Exit Sub
        End If

        ' A left-button release ends the drag that _mouseDown tracks, then the placement logic
        ' below runs.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ''''''Initialisation des variables''''''
        trg1 = 0 : trd1 = 0 : trh1 = 0
        ' The nine flags are shared fields, so each release clears them first; otherwise a flag
        ' from an earlier drop would wrongly add rows to this drop's calculation form.
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0


        ' Fixed values for this piece's three sides; each one is paired with the number read from
        ' a touching neighbour when the calculation rows are built.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1h = 7
        ''''''Si le triangle 42 passe au-dessus d'un triangle, le triangle central ne pourra pas s'y poser''''''
        For a = 1 To 61
            ' The step of 2 limits the suffix to 1, 3 and 5, so only names like triangle12_3 are
            ' tried in this first snap scan.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each name is looked up by walking every control in Panel1, so a name with no
                ' matching control is skipped.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces, which this code treats as already placed, can be
                        ' snapped to. The drop must also be higher than socle1.Top minus
                        ' triangle1_1.Height, so a drop at or below that line never snaps.
                        If ctrl.Enabled = False And triangle42_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d"; the final letter picks
                            ' the neighbour's side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'coul est égal à coul(couleur)+triangle(position,ex:2_12)
                            ' The test below reads couleur right after this call, so the call is
                            ' relied on to set couleur from the couleur1 name built just before
                            ' it.
                            couleur_triangle()

                            '''''Si la base du triangle 42 est en contact avec un autre triangle vert ou jaune''''''
                            If triangle42_4.Top - ctrl.Top <= 10 And triangle42_4.Top - ctrl.Top >= -10 And triangle42_4.Left - (ctrl.Left + 30) <= 10 And triangle42_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' The window test above allows 10 pixels each way around
                                ' (ctrl.Left + 30, ctrl.Top). For a neighbour at Left 100, Top
                                ' 200, a drop at Left 135, Top 205 gives 5 and 5, so it snaps to
                                ' Left 130, Top 200. Only codes 2 and 4 are accepted on this side.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the name put in chiffre, and chiffred is
                                    ' taken from it on the next line as the neighbour's number.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap puts the piece exactly on the offset. Later checks
                                    ' use strict equality, and they would miss if the piece kept
                                    ' its rough drop position.
                                    triangle42_4.Top = ctrl.Top
                                    triangle42_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same way every
                                    ' other placed piece is detected in these scans.
                                    triangle42_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong code next to a matching neighbour rejects the whole
                                    ' drop at once; no other branch is tried.
                                    triangle42_4.Top = triangle42_1.Top 'Le triangle repart sur lui-même
                                    triangle42_4.Left = triangle42_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ''''''Si le triangle a été catché avec la couleur verte ou jaune'''''
        If trg1 = 1 Then
            '''''S'il y a déjà un triangle à droite, on ne peut pas se placer à gauche.''''''
            For c = 1 To 61
                ' Runs only after a snap, so exact equality is enough: a neighbour counts only if
                ' it sits exactly 30 to the right at the same height.
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The "g" suffix reads the neighbour's other side, the one that
                                ' faces this piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle42_4.Left + 30 = ctrl2.Left And triangle42_4.Top = ctrl2.Top Then
                                    ' Any code from 1 to 4 is accepted on this side. Any other
                                    ' value rejects the placement.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second row of the calculation form,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1 'trd1=triangledroite1
                                    Else
                                        ' The piece was disabled when it snapped, so a rejection
                                        ' here also enables it again, or it would stay marked as
                                        ' placed at its home position.
                                        triangle42_4.Top = triangle42_1.Top
                                        triangle42_4.Left = triangle42_1.Left
                                        triangle42_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ''''''Si le triangle a été catché avec la couleur bleue ou rouge''''''
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' An upper neighbour must sit exactly 53 pixels above with the
                                ' same Left; only codes 1 and 4 are accepted there, and its number
                                ' goes to chiffre4b.
                                If triangle42_4.Top - 53 = ctrl3.Top And triangle42_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle42_4.Top = triangle42_1.Top
                                        triangle42_4.Left = triangle42_1.Left
                                        triangle42_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '''''si le triangle42 est pris sur un triangle, les autres ne sont plus enable
        For h = 1 To 61
            ' Even suffixes 2, 4 and 6 cover pieces like this one, so this pass catches another
            ' piece of that kind lying on exactly the same spot.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle42_4 itself is in this range and is now disabled, so without
                            ' the name test the piece would always match itself and be sent back.
                            ' This pass also runs when nothing snapped.
                            If triangle42_4.Top = ctrl4.Top And triangle42_4.Left = ctrl4.Left And ctrl4.Name <> "triangle42_4" Then
                                triangle42_4.Enabled = True
                                triangle42_4.Top = triangle42_1.Top
                                triangle42_4.Left = triangle42_1.Left
                                triangle42_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '''''Si un chiffre est caché...''''''
        If trg1 = 1 Then
            ' One new calculseul form per successful drop; its chiffre, signe, resultat, total and
            ' m controls are filled below.
            calculer1 = New calculseul
            calculer1.Show()

            ' Operation 1 shows the first pair as they are with a plus sign, whatever their order.
            If operation = 1 Then
                calculer1.chiffre1.Text = chiffre2d
                calculer1.chiffre2.Text = chiffre1g
                calculer1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first, so chiffre2d = 4 with chiffre1g = 7
                ' shows "7 - 4" and the expected difference is never negative.
                If chiffre2d > chiffre1g Then
                    calculer1.chiffre1.Text = chiffre2d
                    calculer1.chiffre2.Text = chiffre1g
                Else
                    calculer1.chiffre1.Text = chiffre1g
                    calculer1.chiffre2.Text = chiffre2d
                End If
                calculer1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd() is in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2, and the order of the two
                ' factors is random.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculer1.chiffre1.Text = chiffre2d
                    calculer1.chiffre2.Text = chiffre1g
                Else
                    calculer1.chiffre1.Text = chiffre1g
                    calculer1.chiffre2.Text = chiffre2d
                End If
                calculer1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, as subtraction does.
                If chiffre2d > chiffre1g Then
                    calculer1.chiffre1.Text = chiffre2d
                    calculer1.chiffre2.Text = chiffre1g
                Else
                    calculer1.chiffre1.Text = chiffre1g
                    calculer1.chiffre2.Text = chiffre2d
                End If
                calculer1.signe1.Text = ":"
            End If
            ' The second row is filled only when a neighbour was found exactly 30 to the right; it
            ' pairs that neighbour's number with chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculer1.chiffre3.Text = chiffre3g
                    calculer1.chiffre4.Text = chiffre1d
                    calculer1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculer1.chiffre3.Text = chiffre3g
                        calculer1.chiffre4.Text = chiffre1d
                    Else
                        calculer1.chiffre3.Text = chiffre1d
                        calculer1.chiffre4.Text = chiffre3g
                    End If
                    calculer1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculer1.chiffre3.Text = chiffre3g
                        calculer1.chiffre4.Text = chiffre1d
                    Else
                        calculer1.chiffre3.Text = chiffre1d
                        calculer1.chiffre4.Text = chiffre3g
                    End If
                    calculer1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculer1.chiffre3.Text = chiffre3g
                        calculer1.chiffre4.Text = chiffre1d
                    Else
                        calculer1.chiffre3.Text = chiffre1d
                        calculer1.chiffre4.Text = chiffre3g
                    End If
                    calculer1.signe2.Text = ":"
                End If
            End If
            ' The third row uses the upper neighbour's number chiffre4b against chiffre1h, under
            ' the same operation rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculer1.chiffre5.Text = chiffre4b
                    calculer1.chiffre6.Text = chiffre1h
                    calculer1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculer1.chiffre5.Text = chiffre4b
                        calculer1.chiffre6.Text = chiffre1h
                    Else
                        calculer1.chiffre5.Text = chiffre1h
                        calculer1.chiffre6.Text = chiffre4b
                    End If
                    calculer1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculer1.chiffre5.Text = chiffre4b
                        calculer1.chiffre6.Text = chiffre1h
                    Else
                        calculer1.chiffre5.Text = chiffre1h
                        calculer1.chiffre6.Text = chiffre4b
                    End If
                    calculer1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculer1.chiffre5.Text = chiffre4b
                        calculer1.chiffre6.Text = chiffre1h
                    Else
                        calculer1.chiffre5.Text = chiffre1h
                        calculer1.chiffre6.Text = chiffre4b
                    End If
                    calculer1.signe3.Text = ":"
                End If
            End If

            ' Rows with no neighbour are shown as "/" and their result box is disabled, so only
            ' real pairs can be answered.
            If trd1 = 0 Then
                calculer1.chiffre3.Text = "/"
                calculer1.chiffre4.Text = "/"
                calculer1.resultat2.Text = "/"
                calculer1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculer1.chiffre5.Text = "/"
                calculer1.chiffre6.Text = "/"
                calculer1.resultat3.Text = "/"
                calculer1.resultat3.Enabled = False
            End If
            ' With only the first row present the total box is disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculer1.total.Text = "/"
                calculer1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' its m labels; rows shown as "/" are left alone.
            If chiffremultiple = 1 Then
                calculer1.m1.Text = nombrechiffre & " x"
                calculer1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculer1.m3.Text = nombrechiffre & " x"
                    calculer1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculer1.m5.Text = nombrechiffre & " x"
                    calculer1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        '''''Si le triangle a été catché avec la couleur rouge ou jaune'''''
        If trg1 = 0 Then
            ' Second branch, tried only when no "d"-side snap happened. It scans the same names
            ' but reads each neighbour's "g" side and aims 30 pixels to its left.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle42_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: for a neighbour at Left 100, Top 200, the target is
                                ' Left 70; a drop at Left 62, Top 193 gives -8 and -7, both within
                                ' the 10-pixel window, so it snaps to Left 70, Top 200.
                                If triangle42_4.Top - ctrl.Top <= 10 And triangle42_4.Top - ctrl.Top >= -10 And triangle42_4.Left - (ctrl.Left - 30) <= 10 And triangle42_4.Left - (ctrl.Left - 30) >= -10 Then

                                    ' This side takes any code from 1 to 4, like the "g" checks of
                                    ' the first branch.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle42_4.Top = ctrl.Top
                                        triangle42_4.Left = ctrl.Left - 30
                                        triangle42_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this branch and is not read in
                                        ' this method.
                                        gauche = 1
                                    Else
                                        triangle42_4.Top = triangle42_1.Top 'Le triangle repart sur lui-même
                                        triangle42_4.Left = triangle42_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            '''''Idem pour les triangle à droite avec la couleur rouge ou jaune''''''
            If trg2 = 1 Then
                ' With the piece snapped 30 to the left of its neighbour, this pass looks exactly
                ' 30 further left, reads that piece's "d" side and accepts codes 2 or 4.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' The exact test relies on the snap done above; a piece that
                                    ' is a pixel off is ignored, not rejected.
                                    If triangle42_4.Left - 30 = ctrl2.Left And triangle42_4.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle42_4.Top = triangle42_1.Top
                                            triangle42_4.Left = triangle42_1.Left
                                            triangle42_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ''''''Idem pour les triangle au-dessus avec la couleur rouge ou bleu'''''
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' The upper-neighbour test is the same as in the first branch:
                                    ' exactly 53 above, same Left, codes 1 or 4.
                                    If triangle42_4.Top - 53 = ctrl3.Top And triangle42_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle42_4.Top = triangle42_1.Top
                                            triangle42_4.Left = triangle42_1.Left
                                            triangle42_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '''''si le triangle42 est pris sur un triangle, les autres ne sont plus enable
            For h = 1 To 61
                ' Same overlap pass as in the first branch; it clears the Enabled flag that the
                ' snap set and sends the piece home if another piece already sits there.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_4.Top = ctrl4.Top And triangle42_4.Left = ctrl4.Left And ctrl4.Name <> "triangle42_4" Then
                                    triangle42_4.Enabled = True
                                    triangle42_4.Top = triangle42_1.Top
                                    triangle42_4.Left = triangle42_1.Left
                                    triangle42_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '''''Si un chiffre est caché...''''''
            If trg2 = 1 Then
                ' Rows here pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4b
                ' with chiffre1h.
                calculer2 = New calculseul
                calculer2.Show()

                ' The "+" row keeps the neighbour's number first, as in the first branch.
                If operation = 1 Then
                    calculer2.chiffre1.Text = chiffre2g
                    calculer2.chiffre2.Text = chiffre1d
                    calculer2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger value first, so the difference is never negative.
                    If chiffre2g > chiffre1d Then
                        calculer2.chiffre1.Text = chiffre2g
                        calculer2.chiffre2.Text = chiffre1d
                    Else
                        calculer2.chiffre1.Text = chiffre1d
                        calculer2.chiffre2.Text = chiffre2g
                    End If
                    calculer2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Again a random 1 or 2 picks which factor comes first.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculer2.chiffre1.Text = chiffre2g
                        calculer2.chiffre2.Text = chiffre1d
                    Else
                        calculer2.chiffre1.Text = chiffre1d
                        calculer2.chiffre2.Text = chiffre2g
                    End If
                    calculer2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculer2.chiffre1.Text = chiffre2g
                        calculer2.chiffre2.Text = chiffre1d
                    Else
                        calculer2.chiffre1.Text = chiffre1d
                        calculer2.chiffre2.Text = chiffre2g
                    End If
                    calculer2.signe1.Text = ":"
                End If

                ' The second row exists only if the piece found exactly 30 to the left was
                ' accepted.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculer2.chiffre3.Text = chiffre3d
                        calculer2.chiffre4.Text = chiffre1g
                        calculer2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculer2.chiffre3.Text = chiffre3d
                            calculer2.chiffre4.Text = chiffre1g
                        Else
                            calculer2.chiffre3.Text = chiffre1g
                            calculer2.chiffre4.Text = chiffre3d
                        End If
                        calculer2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculer2.chiffre3.Text = chiffre3d
                            calculer2.chiffre4.Text = chiffre1g
                        Else
                            calculer2.chiffre3.Text = chiffre1g
                            calculer2.chiffre4.Text = chiffre3d
                        End If
                        calculer2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculer2.chiffre3.Text = chiffre3d
                            calculer2.chiffre4.Text = chiffre1g
                        Else
                            calculer2.chiffre3.Text = chiffre1g
                            calculer2.chiffre4.Text = chiffre3d
                        End If
                        calculer2.signe2.Text = ":"
                    End If
                End If


                ' The third row exists only if an upper neighbour was accepted in this branch.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculer2.chiffre5.Text = chiffre4b
                        calculer2.chiffre6.Text = chiffre1h
                        calculer2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculer2.chiffre5.Text = chiffre4b
                            calculer2.chiffre6.Text = chiffre1h
                        Else
                            calculer2.chiffre5.Text = chiffre1h
                            calculer2.chiffre6.Text = chiffre4b
                        End If
                        calculer2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculer2.chiffre5.Text = chiffre4b
                            calculer2.chiffre6.Text = chiffre1h
                        Else
                            calculer2.chiffre5.Text = chiffre1h
                            calculer2.chiffre6.Text = chiffre4b
                        End If
                        calculer2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculer2.chiffre5.Text = chiffre4b
                            calculer2.chiffre6.Text = chiffre1h
                        Else
                            calculer2.chiffre5.Text = chiffre1h
                            calculer2.chiffre6.Text = chiffre4b
                        End If
                        calculer2.signe3.Text = ":"
                    End If
                End If


                ' The "/" rows and disabled result boxes follow the same rules as in the first
                ' branch.
                If trd2 = 0 Then
                    calculer2.chiffre3.Text = "/"
                    calculer2.chiffre4.Text = "/"
                    calculer2.resultat2.Text = "/"
                    calculer2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculer2.chiffre5.Text = "/"
                    calculer2.chiffre6.Text = "/"
                    calculer2.resultat3.Text = "/"
                    calculer2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculer2.total.Text = "/"
                    calculer2.total.Enabled = False
                End If
                ' The multiplier labels are added only on rows that have real numbers.
                If chiffremultiple = 1 Then
                    calculer2.m1.Text = nombrechiffre & " x"
                    calculer2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculer2.m3.Text = nombrechiffre & " x"
                        calculer2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculer2.m5.Text = nombrechiffre & " x"
                        calculer2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        '''''Idem avec le triangle vert ou bleu''''''
        If trg1 = 0 And trg2 = 0 Then
            ' Third branch, tried only if both side snaps failed. It looks for a neighbour's "b"
            ' side and places this piece 53 pixels below it, at the same Left.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle42_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a neighbour at Top 200, Left 100 and a drop at Top 258,
                                ' Left 96 give 258 - 200 - 53 = 5 and -4, so the piece snaps to
                                ' Top 253, Left 100.
                                If triangle42_4.Top - ctrl.Top - 53 <= 10 And triangle42_4.Top - ctrl.Top - 53 >= -10 And triangle42_4.Left - ctrl.Left <= 10 And triangle42_4.Left - ctrl.Left >= -10 Then
                                    ' Only codes 1 or 4 are accepted for this contact; other codes
                                    ' send the piece home at once.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle42_4.Top = ctrl.Top + 53
                                        triangle42_4.Left = ctrl.Left
                                        triangle42_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle42_4.Top = triangle42_1.Top
                                        triangle42_4.Left = triangle42_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '''''Idem pour les triangle à droite avec le vert ou bleu'''''
            If trg3 = 1 Then
                ' After the snap below a neighbour, the side neighbours are checked: a piece
                ' exactly 30 to the left, read on its "d" side with codes 2 or 4.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle42_4.Left - 30 = ctrl2.Left And triangle42_4.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle42_4.Top = triangle42_1.Top
                                            triangle42_4.Left = triangle42_1.Left
                                            triangle42_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            '''''Idem pour les triangles à gauche avec le vert ou bleu''''''
            If trg3 = 1 Then
                ' And a piece exactly 30 to the right, read on its "g" side with any code from 1
                ' to 4; its number is kept in chiffre4g and marked by trh3.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle42_4.Left + 30 = ctrl3.Left And triangle42_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle42_4.Top = triangle42_1.Top
                                            triangle42_4.Left = triangle42_1.Left
                                            triangle42_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '''''idem avec les triangles pris sur le 42
            For h = 1 To 61
                ' The overlap pass repeats here because this branch moves the piece to a new exact
                ' spot.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_4.Top = ctrl4.Top And triangle42_4.Left = ctrl4.Left And ctrl4.Name <> "triangle42_4" Then
                                    triangle42_4.Enabled = True
                                    triangle42_4.Top = triangle42_1.Top
                                    triangle42_4.Left = triangle42_1.Left
                                    triangle42_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                calculer3 = New calculseul
                calculer3.Show()

                ' Rows here pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g
                ' with chiffre1d.
                If operation = 1 Then
                    calculer3.chiffre1.Text = chiffre2b
                    calculer3.chiffre2.Text = chiffre1h
                    calculer3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger value first for subtraction.
                    If chiffre2b > chiffre1h Then
                        calculer3.chiffre1.Text = chiffre2b
                        calculer3.chiffre2.Text = chiffre1h
                    Else
                        calculer3.chiffre1.Text = chiffre1h
                        calculer3.chiffre2.Text = chiffre2b
                    End If
                    calculer3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculer3.chiffre1.Text = chiffre2b
                        calculer3.chiffre2.Text = chiffre1h
                    Else
                        calculer3.chiffre1.Text = chiffre1h
                        calculer3.chiffre2.Text = chiffre2b
                    End If
                    calculer3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculer3.chiffre1.Text = chiffre2b
                        calculer3.chiffre2.Text = chiffre1h
                    Else
                        calculer3.chiffre1.Text = chiffre1h
                        calculer3.chiffre2.Text = chiffre2b
                    End If
                    calculer3.signe1.Text = ":"
                End If
                ' The second row exists only when the left-hand neighbour was accepted.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculer3.chiffre3.Text = chiffre3d
                        calculer3.chiffre4.Text = chiffre1g
                        calculer3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculer3.chiffre3.Text = chiffre3d
                            calculer3.chiffre4.Text = chiffre1g
                        Else
                            calculer3.chiffre3.Text = chiffre1g
                            calculer3.chiffre4.Text = chiffre3d
                        End If
                        calculer3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculer3.chiffre3.Text = chiffre3d
                            calculer3.chiffre4.Text = chiffre1g
                        Else
                            calculer3.chiffre3.Text = chiffre1g
                            calculer3.chiffre4.Text = chiffre3d
                        End If
                        calculer3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculer3.chiffre3.Text = chiffre3d
                            calculer3.chiffre4.Text = chiffre1g
                        Else
                            calculer3.chiffre3.Text = chiffre1g
                            calculer3.chiffre4.Text = chiffre3d
                        End If
                        calculer3.signe2.Text = ":"
                    End If
                End If

                ' The third row exists only when the right-hand neighbour was accepted.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculer3.chiffre5.Text = chiffre4g
                        calculer3.chiffre6.Text = chiffre1d
                        calculer3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculer3.chiffre5.Text = chiffre4g
                            calculer3.chiffre6.Text = chiffre1d
                        Else
                            calculer3.chiffre5.Text = chiffre1d
                            calculer3.chiffre6.Text = chiffre4g
                        End If
                        calculer3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculer3.chiffre5.Text = chiffre4g
                            calculer3.chiffre6.Text = chiffre1d
                        Else
                            calculer3.chiffre5.Text = chiffre1d
                            calculer3.chiffre6.Text = chiffre4g
                        End If
                        calculer3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculer3.chiffre5.Text = chiffre4g
                            calculer3.chiffre6.Text = chiffre1d
                        Else
                            calculer3.chiffre5.Text = chiffre1d
                            calculer3.chiffre6.Text = chiffre4g
                        End If
                        calculer3.signe3.Text = ":"
                    End If
                End If

                ' Missing rows become "/" and their result boxes are disabled, as in the other
                ' branches.
                If trd3 = 0 Then
                    calculer3.chiffre3.Text = "/"
                    calculer3.chiffre4.Text = "/"
                    calculer3.resultat2.Text = "/"
                    calculer3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculer3.chiffre5.Text = "/"
                    calculer3.chiffre6.Text = "/"
                    calculer3.resultat3.Text = "/"
                    calculer3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculer3.total.Text = "/"
                    calculer3.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule as in the other branches.
                If chiffremultiple = 1 Then
                    calculer3.m1.Text = nombrechiffre & " x"
                    calculer3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculer3.m3.Text = nombrechiffre & " x"
                        calculer3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculer3.m5.Text = nombrechiffre & " x"
                        calculer3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        '''''Si un triangle n'a pas été posé et qu'il est au-dessus d'un pointillé, le triangle42 retourne sur lui-même
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' With no snap at all, including a drop at or below the height limit, the piece goes
            ' back to triangle42_1's position; its Enabled state was not changed in that case.
            triangle42_4.Top = triangle42_1.Top 'Le triangle repart sur lui-même
            triangle42_4.Left = triangle42_1.Left
        End If
        '''''On compte le nombre de trinagles posés''''''
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter rises only on a successful snap, since every rejection left the method
            ' earlier through Exit Sub.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
#End Region
End Class
