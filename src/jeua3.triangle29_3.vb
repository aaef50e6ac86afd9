' Handles the mouse release on the piece triangle29_3. A right click swaps it for triangle29_4. A
' left release tries to snap it next to a piece already placed on Panel1, trying three placements
' in order: right of an anchor, left of an anchor, then above one. Each placement needs the
' anchor's edge colour code to match, and then checks the other touching edges the same way. Any
' colour mismatch, or landing on an occupied spot, sends the piece back to triangle29_2's
' position. On success a new calculseul window shows one arithmetic row per touching edge and the
' placed-piece counter goes up; the flags and numbers involved are class members, so they are
' reset on entry.
Imports System.Console
Imports System.Math
Imports System.Media
Imports System
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The button arrives as an integer: 2 is the right button and 1 the left, as tested below. Any
    ''' other value skips both branches and still runs the full placement logic.
    ''' </summary>
    Private Sub triangle29_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_3.MouseUpEvent

        ' At most one of these windows is opened per drop, one for each of the three placement
        ' passes. Each is a fresh calculseul instance, so every successful drop opens a new
        ' window.
        Dim calcul As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul

        ' on annule le bouton droit
        If e.button = 2 Then

            ' The right button swaps this piece for triangle29_4. The handler leaves here, so the
            ' placement checks below do not run for triangle29_3.
            triangle29_3.Visible = False
            triangle29_4.Visible = True
            ' BringToFront raises triangle29_4 in Panel1's z-order so it is drawn over any piece
            ' it overlaps.
            triangle29_4.BringToFront()
            Exit Sub

        End If
        'on annule le bouton gauche
        If e.button = 1 Then

            ' A left release clears _mouseDown. Everything below then works from the Top and Left
            ' where the piece was released.
            _mouseDown = False

        End If

        ' trg1, trg2 and trg3 record which pass found an anchor; trd* and trh* record the side
        ' neighbour and the lower or side contacts for that pass. They are not locals, so they are
        ' zeroed on every drop; otherwise a match from an earlier drop would fill rows in a new
        ' window.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' This piece's own numbers for its g, d and b edges: 3, 7 and 3. Each is paired with a
        ' neighbour's number in a calculation row. In pass 1, for example, chiffre1g meets the
        ' anchor on the left and chiffre1d meets the piece on the right.
        chiffre1g = 3
        chiffre1d = 7
        chiffre1b = 3

        ' Pass 1 looks for a placed anchor with this piece landing on its right. Candidate names
        ' run from triangle1_2 to triangle61_6, using only the even suffixes 2, 4 and 6.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                ' Each generated name is looked up by walking every control in Panel1. A name that
                ' matches no control is simply skipped.
                For Each ctrl As Control In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only disabled pieces count, since a piece is disabled when it snaps.
                        ' Only pieces whose Top is above socle1.Top by more than one piece height
                        ' (triangle1_1.Height) can serve as anchors in this pass.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_4" yields "12_4" and couleur1 becomes "coul12_4d". A
                            ' length of 12 is more than any suffix here needs. The test below
                            ' reads couleur after couleur_triangle has run on this name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'on recupere la couleur du triangle
                            couleur_triangle()

                            ' A drop counts when Top is within 10 px of the anchor's Top and Left
                            ' is within 10 px of anchor Left + 30, the horizontal step between
                            ' neighbours. For example, with the anchor at Left 200 and Top 100, a
                            ' drop at Left 236 and Top 95 gives 6 and -5, both accepted.
                            If triangle29_3.Top - ctrl.Top <= 10 And triangle29_3.Top - ctrl.Top >= -10 And triangle29_3.Left - (ctrl.Left + 30) <= 10 And triangle29_3.Left - (ctrl.Left + 30) >= -10 Then 'si le triangle se trouve a droite du clic

                                ' Across this method, code 4 is accepted on every edge, while 1
                                ' goes with the d side, 2 with the g side and 3 with the h side.
                                If couleur = 1 Or couleur = 4 Then  'on chiffre le triangle 1

                                    ' chiffrage runs on the same coul name. The value then read
                                    ' from chiffred becomes the anchor's number in row 1 of the
                                    ' first window.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The piece is snapped to the exact slot and disabled, so it
                                    ' counts as placed just like its anchor. The loop does not
                                    ' stop here: a later anchor that still fits around the new
                                    ' position would re-snap the piece and overwrite chiffre2d.
                                    triangle29_3.Top = ctrl.Top 'on met le triangle au dessus du socle 1
                                    triangle29_3.Left = ctrl.Left + 30 'on met le triangle au dessus du socle 1
                                    triangle29_3.Enabled = False
                                    trg1 = 1
                                Else

                                    ' A colour mismatch returns the piece to triangle29_2's
                                    ' position and ends the handler. No window opens and the
                                    ' counter is unchanged.
                                    triangle29_3.Top = triangle29_2.Top
                                    triangle29_3.Left = triangle29_2.Left

                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With an anchor found, this looks for a placed piece exactly 30 px to the right at the
        ' same Top. Exact equality is used instead of the ±10 tolerance because this piece has
        ' just been snapped.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 As Control In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'on recupere la couleur du triangle
                                couleur_triangle()


                                If triangle29_3.Left + 30 = ctrl2.Left And triangle29_3.Top = ctrl2.Top Then 'si le triangle se trouve a droite du clic

                                    ' The right neighbour's g code must be 2 or 4. A mismatch
                                    ' undoes the whole placement, even though the anchor itself
                                    ' matched.
                                    If couleur = 2 Or couleur = 4 Then  'on chiffre le triangle 1

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is the right neighbour's number, later paired
                                        ' with this piece's right number chiffre1d in row 2.
                                        chiffre3g = chiffreg

                                        trd1 = 1


                                    Else
                                        ' Reverting here must also set Enabled back to True,
                                        ' because the piece was disabled when it snapped to the
                                        ' anchor.
                                        triangle29_3.Top = triangle29_2.Top 'sinon
                                        triangle29_3.Left = triangle29_2.Left
                                        triangle29_3.Enabled = True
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

            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 As Control In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" 'on recupere la couleur du triangle
                                couleur_triangle()

                                ' The third contact is a placed piece exactly 53 px lower at the
                                ' same Left, 53 px being the vertical step used throughout. Its h
                                ' code must be 3 or 4.
                                If triangle29_3.Top + 53 = ctrl3.Top And triangle29_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then  'on chiffre le triangle 1

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()

                                        ' chiffre4h is the lower piece's number, paired with this
                                        ' piece's bottom number chiffre1b in row 3.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle29_3.Top = triangle29_2.Top
                                        triangle29_3.Left = triangle29_2.Left
                                        triangle29_3.Enabled = True
                                        Exit Sub

                                    End If

                                End If


                            End If

                        End If
                    Next
                Next
            Next

        End If

        ' Overlap check over the odd-suffixed names triangle1_1 to triangle61_5. If a placed piece
        ' already occupies exactly this position, the drop is refused. This check runs whether or
        ' not pass 1 matched.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 As Control In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test excludes triangle29_3 itself. Its suffix 3 falls in
                            ' this loop, and once the snap has disabled it, it would always match
                            ' its own position, so every drop would be refused.
                            If triangle29_3.Top = ctrl4.Top And triangle29_3.Left = ctrl4.Left And ctrl4.Name <> "triangle29_3" Then

                                triangle29_3.Enabled = True

                                triangle29_3.Top = triangle29_2.Top
                                triangle29_3.Left = triangle29_2.Left
                                triangle29_3.Enabled = True

                                Exit Sub

                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' Pass 1 succeeded. The new window's row 1 pairs the anchor's number chiffre2d with this
        ' piece's left number chiffre1g, laid out according to operation.
        If trg1 = 1 Then

            calcul = New calculseul
            calcul.Show()

            ' Addition keeps the anchor's number first.
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d

                calcul.chiffre2.Text = chiffre1g

                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' Subtraction shows the larger number first so the expected answer is not
                ' negative. For example, chiffre2d 2 against chiffre1g 3 takes the Else branch and
                ' shows 3 - 2; equal numbers also take the Else branch and show the same pair.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Multiplication picks the order at random. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3), and Int gives 1 or 2 with roughly equal chance.
                ' Randomize reseeds from the system timer each time.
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

                ' Division uses the same larger-first rule as subtraction; for example, 7 and 3 is
                ' shown as 7 : 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If


            ' Row 2 is filled only when the right neighbour matched. Its number chiffre3g meets
            ' this piece's right number chiffre1d, with the same ordering rule for each operation.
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


            ' Row 3 pairs the lower piece's number chiffre4h with this piece's bottom number
            ' chiffre1b, under the same rules.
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

            ' Unused rows show "/" and have their result box disabled, so only matched edges ask
            ' for an answer. Row 1 is always live here, because this whole block needs trg1 = 1.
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
            ' When only row 1 is live, total is blanked and disabled too. If row 2 or row 3 is
            ' live, total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each live row's two labels get nombrechiffre followed by
            ' " x"; a nombrechiffre of 4 shows "4 x". Labels of unused rows are left as they were.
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
        ' Pass 2 runs only when pass 1 placed nothing. It mirrors pass 1 with the piece on the
        ' left of its anchor: the anchor's g code must be 2 or 4, the left neighbour's d code must
        ' be 1 or 4, and the lower piece is checked as before.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl As Control In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'on recupere la couleur du triangle
                                couleur_triangle()
                                ' The target slot is anchor Left - 30. For example, with the
                                ' anchor at Left 200, the slot is 170; a drop at Left 163 gives
                                ' -7, which is accepted.
                                If triangle29_3.Top - ctrl.Top <= 10 And triangle29_3.Top - ctrl.Top >= -10 And triangle29_3.Left - (ctrl.Left - 30) <= 10 And triangle29_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then  'on chiffre le triangle 1
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is the anchor's number; in the second window's
                                        ' row 1 it meets this piece's right number chiffre1d,
                                        ' since that is the edge touching the anchor.
                                        chiffre2g = chiffreg
                                        triangle29_3.Top = ctrl.Top
                                        triangle29_3.Left = ctrl.Left - 30
                                        triangle29_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only here, on a pass 2 snap. It is
                                        ' not read anywhere in this method.
                                        gauche = 1
                                    Else
                                        triangle29_3.Top = triangle29_2.Top
                                        triangle29_3.Left = triangle29_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The left neighbour must sit exactly 30 px to the left at the same Top. Its number
            ' chiffre3d later meets this piece's left number chiffre1g in row 2.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 As Control In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'on recupere la couleur du triangle
                                    couleur_triangle()
                                    If triangle29_3.Left - 30 = ctrl2.Left And triangle29_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then  'on chiffre le triangle 1
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle29_3.Top = triangle29_2.Top
                                            triangle29_3.Left = triangle29_2.Left
                                            triangle29_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-piece check is the same as in pass 1, but it records into trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 As Control In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" 'on recupere la couleur du triangle
                                    couleur_triangle()
                                    If triangle29_3.Top + 53 = ctrl3.Top And triangle29_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then  'on chiffre le triangle 1
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle29_3.Top = triangle29_2.Top
                                            triangle29_3.Left = triangle29_2.Left
                                            triangle29_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap refusal as in pass 1, now tested against the pass 2 snap position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 As Control In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_3.Top = ctrl4.Top And triangle29_3.Left = ctrl4.Left And ctrl4.Name <> "triangle29_3" Then
                                    triangle29_3.Enabled = True

                                    triangle29_3.Top = triangle29_2.Top
                                    triangle29_3.Left = triangle29_2.Left
                                    triangle29_3.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second window uses the mirrored pairs: row 1 is chiffre2g with chiffre1d, row 2
            ' is chiffre3d with chiffre1g, and row 3 is chiffre4h with chiffre1b. The ordering
            ' rule for each operation is the same as in the first window.
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g

                    calcul2.chiffre2.Text = chiffre1d

                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, with chiffre2g 9 and operation 2, 9 > 7 so row 1 reads 9 - 7.
                    ' With chiffre2g 5, the Else branch shows 7 - 5.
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

                ' Unused rows, the total box and the multiplier labels follow the same rules as in
                ' the first window.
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
        ' Pass 3 runs only when neither side placement matched. The piece is meant to sit directly
        ' above a placed piece, and that piece's h code must be 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl As Control In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" 'on recupere la couleur du triangle
                                couleur_triangle()

                                ' Adding 53 puts the target at ctrl.Top - 53. For example, with
                                ' ctrl at Top 300 the target is 247; a drop at Top 252 gives 5,
                                ' which is accepted, and Left must also be within ±10 of
                                ' ctrl.Left.
                                If triangle29_3.Top - ctrl.Top + 53 <= 10 And triangle29_3.Top - ctrl.Top + 53 >= -10 And triangle29_3.Left - ctrl.Left <= 10 And triangle29_3.Left - ctrl.Left >= -10 Then


                                    If couleur = 3 Or couleur = 4 Then  'on chiffre le triangle 1

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is the lower piece's number, paired with this
                                        ' piece's bottom number chiffre1b in row 1 of the third
                                        ' window.
                                        chiffre2h = chiffreh

                                        triangle29_3.Top = ctrl.Top - 53
                                        triangle29_3.Left = ctrl.Left
                                        triangle29_3.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle29_3.Top = triangle29_2.Top
                                        triangle29_3.Left = triangle29_2.Left

                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If
                    Next
                Next
            Next
            ' Side neighbours of the pass 3 position: the piece 30 px to the left must have a d
            ' code of 1 or 4, with its number going into chiffre3d. The piece 30 px to the right
            ' must have a g code of 2 or 4, with its number going into chiffre3g. Both checks set
            ' trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 As Control In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'on recupere la couleur du triangle
                                    couleur_triangle()
                                    If triangle29_3.Left - 30 = ctrl2.Left And triangle29_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then  'on chiffre le triangle 1
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle29_3.Top = triangle29_2.Top
                                            triangle29_3.Left = triangle29_2.Left
                                            triangle29_3.Enabled = True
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
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 As Control In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" 'on recupere la couleur du triangle
                                    couleur_triangle()
                                    If triangle29_3.Left + 30 = ctrl3.Left And triangle29_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then  'on chiffre le triangle 1
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle29_3.Top = triangle29_2.Top
                                            triangle29_3.Left = triangle29_2.Left
                                            triangle29_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap refusal, tested against the pass 3 position above the lower piece.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 As Control In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_3.Top = ctrl4.Top And triangle29_3.Left = ctrl4.Left And ctrl4.Name <> "triangle29_3" Then
                                    triangle29_3.Enabled = True

                                    triangle29_3.Top = triangle29_2.Top
                                    triangle29_3.Left = triangle29_2.Left
                                    triangle29_3.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' on met a jour le triangle qui a l'envers
            If trg3 = 1 Then
                ' The third window's row 1 pairs chiffre2h with chiffre1b and its row 2 pairs
                ' chiffre3d with chiffre1g. Each operation uses the same ordering rules as in the
                ' other windows.
                calcul3 = New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, with operation 2, chiffre2h 1 against chiffre1b 3 takes the
                    ' Else branch and shows 3 - 1.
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

                ' Row 3 is filled only when trh3 is 1, pairing chiffre4h with chiffre1b.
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

                ' Unused rows, the total box and the multiplier labels are blanked as in the other
                ' windows.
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

        ' A placement was made, so the placed-piece counter rises by one and is shown in compteur.
        ' Refused drops leave through Exit Sub earlier and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If


        ' No pass found an anchor in range, so the piece goes back to triangle29_2's position.
        ' This is the same position every refusal above returns it to.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle29_3.Top = triangle29_2.Top
            triangle29_3.Left = triangle29_2.Left

        End If

    End Sub

End Class
