' Handles the release of the draggable triangle piece triangle60_5 on Panel1. It tries to dock the
' piece against an already placed piece, checks that the touching edges carry accepted colour
' codes, and then opens a calculseul window with one arithmetic row per matched edge. Three anchor
' cases are tried in turn: a placed piece 30 px to the left, 30 px to the right, then 53 px below.
' Each later case runs only when no earlier one docked. Each edge lookup builds a key such as
' "coul12_4d", calls couleur_triangle to obtain couleur, then calls chiffrage to obtain the edge
' number. The tr* flags, chiffre* values and counters are form-level fields shared with other
' handlers, and a rejected drop puts the piece back at triangle60_2's position.
Imports System.Runtime.InteropServices

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per button release on the ActiveX picture control. The e.button codes follow the
    ''' VB6 convention, where 1 is the left button and 2 is the right button; any other code falls
    ''' through to the placement logic without clearing _mouseDown.
    ''' </summary>
    Private Sub triangle60_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_5.MouseUpEvent
        ' The right button hides this piece and shows triangle60_6 in front. The handler leaves
        ' here, so the placement checks below do not run on triangle60_5.
        If e.button = 2 Then
            triangle60_5.Visible = False
            triangle60_6.Visible = True
            triangle60_6.BringToFront()
            Exit Sub
        End If
        'quitter la souris
        If e.button = 1 Then
            ' Clears the shared press flag on a left release so that later mouse moves no longer
            ' treat the piece as held.
            _mouseDown = False
        End If


        ' These flags are form fields, not locals, so they keep the values from the previous
        ' release of this or any other piece. Without this reset a stale 1 would skip the
        ' left-anchor phase or open a calculation window for a piece that was never docked.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are triangle60_5's own edge numbers for its g, d and b sides. They are fixed for
        ' this piece, and each one becomes the second operand paired with the matching neighbour
        ' edge's number.
        chiffre1g = 7
        chiffre1d = 5
        chiffre1b = 2
        '----------------------------------------------------------
        '----------------------------------------------------------
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Only even suffixes 2, 4 and 6 are scanned here, so triangle60_5 (suffix 5) can
                ' never match itself. With a = 12 and b = 4, the name is "triangle12_4".
                triangle = "triangle" + a.ToString + "_" + b.ToString
                '-----------------------------------
                'coins gauche trou vide
                'toujours le meme couleur donc chiffre
                '------------------

                For Each ctrl In Me.Panel1.Controls

                    ' Every control in Panel1 is walked for each of the 183 candidate names. The
                    ' matching is done by Name string, so a control that is renamed or moved out
                    ' of Panel1 silently drops out of all these checks.
                    If ctrl.Name = triangle Then
                        ' A disabled piece counts as already placed on the board. The Top test
                        ' excludes pieces that sit within one piece height (triangle1_1.Height)
                        ' above socle1's top edge, so pieces still resting at the base cannot act
                        ' as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" is 8 characters long, so Mid from position 9 returns the
                            ' rest of the name. For "triangle12_4" the key becomes "coul12_4d",
                            ' which names that piece's d edge.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle receives its input through the shared couleur1
                            ' field. The code then reads the shared couleur field as the colour
                            ' code of that edge, so couleur1 must be set before the call.
                            couleur_triangle()

                            ' Snap window of ±10 px on both axes around the anchor's Left + 30.
                            ' For example, with an anchor at Left 100, Top 200 and a drop at Left
                            ' 135, Top 195, the horizontal gap is 135 − 130 = 5 and the vertical
                            ' gap is −5, so the piece docks.
                            If triangle60_5.Top - ctrl.Top <= 10 And triangle60_5.Top - ctrl.Top >= -10 And (triangle60_5.Left - (ctrl.Left + 30) <= 10 And triangle60_5.Left - (ctrl.Left + 30) >= -10) Then

                                ' Only colour codes 3 and 4 are accepted on a d edge. Any other
                                ' code rejects the drop straight away.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage takes the same key through the shared chiffre
                                    ' field, and its result is read back from chiffred. chiffre2d
                                    ' is the left operand of the first calculation row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps to exactly Top and Left + 30. The later
                                    ' neighbour and overlap tests rely on this, because they
                                    ' compare coordinates with strict equality.
                                    triangle60_5.Top = ctrl.Top
                                    triangle60_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. Other pieces'
                                    ' release handlers that scan for disabled controls will then
                                    ' see it as an anchor.
                                    triangle60_5.Enabled = False
                                    ' The scan does not stop here, so another disabled even-suffix
                                    ' piece further along in the scan order could still re-snap
                                    ' the piece.
                                    trg1 = 1
                                Else
                                    ' Reject path: the piece goes back to triangle60_2's spot.
                                    ' Enabled is left unchanged because the piece has not been
                                    ' disabled by this phase's snap.
                                    triangle60_5.Top = triangle60_2.Top
                                    triangle60_5.Left = triangle60_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If

                Next



            Next


        Next

        ' Looks for a second placed piece exactly 30 px to the right of the snapped position, so
        ' that the piece's d side also meets that neighbour's g edge.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Comparing the Boolean Enabled with 0 works because VB converts False
                            ' to 0, so this test is true for placed (disabled) pieces.
                            If ctrl2.Enabled = 0 Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()


                                ' An exact match suffices here because both this piece and any
                                ' placed neighbour sit on snapped coordinates.
                                If triangle60_5.Left + 30 = ctrl2.Left And triangle60_5.Top = ctrl2.Top Then
                                    ' A g edge accepts colour codes 2 or 4. The neighbour's number
                                    ' is kept in chiffre3g for the second row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Reject after a snap: besides moving the piece back, it
                                        ' must be re-enabled, otherwise it would stay marked as
                                        ' placed at the spare position.
                                        triangle60_5.Top = triangle60_2.Top
                                        triangle60_5.Left = triangle60_2.Left
                                        triangle60_5.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a placed piece exactly 53 px lower in the same column. That is the vertical
        ' pitch used throughout this handler for the lower neighbour.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()


                                If triangle60_5.Top + 53 = ctrl3.Top And triangle60_5.Left = ctrl3.Left Then
                                    ' Every colour code from 1 to 4 is accepted on an h edge, so
                                    ' only a code outside that range rejects the drop here.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre4h is shared by all three phases as the third-row
                                        ' operand and is paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle60_5.Top = triangle60_2.Top
                                        triangle60_5.Left = triangle60_2.Left
                                        triangle60_5.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check against odd-suffix pieces (1, 3, 5). It runs whether or not anything
        ' docked, so a drop onto a spot already held by another placed odd-suffix piece is undone.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then

                            ' The name test is needed because this scan includes "triangle60_5"
                            ' itself, which is disabled after a successful snap and would always
                            ' coincide with its own position.
                            If triangle60_5.Top = ctrl4.Top And triangle60_5.Left = ctrl4.Left And ctrl4.Name <> "triangle60_5" Then
                                triangle60_5.Enabled = True
                                triangle60_5.Top = triangle60_2.Top
                                triangle60_5.Left = triangle60_2.Left
                                triangle60_5.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next

        '-------------------------------------
        '-------------------------------------
        If trg1 = 1 Then
            ' A new calculseul window is created and shown for each successful dock, and nothing
            ' here closes earlier ones.
            Dim calculseul2 = New calculseul
            calculseul2.Show()
            ' operation selects the arithmetic. 1 is addition and keeps the order neighbour value,
            ' then own value.
            If operation = 1 Then
                calculseul2.chiffre1.Text = chiffre2d
                calculseul2.chiffre2.Text = chiffre1g
                calculseul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so that the difference is never
                ' negative. For example, chiffre2d = 3 with chiffre1g = 7 shows 7 − 3. When the
                ' two are equal, the Else branch runs and the order does not matter.
                If chiffre2d > chiffre1g Then

                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2, which picks the
                ' operand order for multiplication at random. Randomize reseeds from the system
                ' timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, as subtraction does. For example, 2
                ' and 8 display as 8 : 2.
                If chiffre2d > chiffre1g Then

                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = ":"
            End If
            ' The second row is filled only when a right-hand neighbour was matched. Its neighbour
            ' value is chiffre3g and its own value is chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul2.chiffre3.Text = (chiffre3g)
                    calculseul2.chiffre4.Text = (chiffre1d)
                    calculseul2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then

                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then

                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the lower neighbour's chiffre4h with this piece's chiffre1b,
            ' using the same operand-order rules as above.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul2.chiffre5.Text = chiffre4h
                    calculseul2.chiffre6.Text = chiffre1b
                    calculseul2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul2.chiffre5.Text = (chiffre4h)
                        calculseul2.chiffre6.Text = (chiffre1b)
                    Else
                        calculseul2.chiffre5.Text = (chiffre1b)
                        calculseul2.chiffre6.Text = (chiffre4h)
                    End If
                    calculseul2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                    Else
                        calculseul2.chiffre5.Text = chiffre1b
                        calculseul2.chiffre6.Text = chiffre4h
                    End If

                    calculseul2.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                    Else
                        calculseul2.chiffre5.Text = chiffre1b
                        calculseul2.chiffre6.Text = chiffre4h
                    End If

                    calculseul2.signe3.Text = ":"
                End If
            End If


            ' Rows without a matched neighbour are filled with "/" and their answer box is
            ' disabled so that nothing can be typed there.
            If trd1 = 0 Then
                calculseul2.chiffre3.Text = "/"
                calculseul2.chiffre4.Text = "/"
                calculseul2.resultat2.Text = "/"
                calculseul2.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul2.chiffre5.Text = "/"
                calculseul2.chiffre6.Text = "/"
                calculseul2.resultat3.Text = "/"
                calculseul2.resultat3.Enabled = False
            End If
            ' The total box is disabled only when the first row is the sole row, because there is
            ' nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                calculseul2.total.Text = "/"
                calculseul2.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand gets a multiplier prefix built from
            ' nombrechiffre. The prefix is applied only to rows that are in use.
            If chiffremultiple = 1 Then
                calculseul2.m1.Text = nombrechiffre & " x"
                calculseul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul2.m3.Text = nombrechiffre & " x"
                    calculseul2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul2.m5.Text = nombrechiffre & " x"
                    calculseul2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '----------------------------------------------------------
        '----------------------------------------------------------
        If trg1 = 0 Then
            ' Second phase, reached only when no left anchor docked: the same scan, but looking
            ' for an anchor 30 px to the right, matched through its g edge.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    '-----------------------------------
                    'coins gauche trou vide
                    'toujours le meme couleur donc chiffre
                    '------------------

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' The window is centred on the anchor's Left − 30. For example, an
                                ' anchor at Left 200 with a drop at Left 176 gives 176 − 170 = 6,
                                ' which lies within ±10, so the piece docks.
                                If triangle60_5.Top - ctrl.Top <= 10 And triangle60_5.Top - ctrl.Top >= -10 And (triangle60_5.Left - (ctrl.Left - 30) <= 10 And triangle60_5.Left - (ctrl.Left - 30) >= -10) Then


                                    ' The g edge accepts colour codes 2 or 4, as in the
                                    ' right-neighbour check of the first phase.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle60_5.Top = ctrl.Top
                                        triangle60_5.Left = ctrl.Left - 30
                                        triangle60_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this phase. It is a shared field,
                                        ' and this handler never resets it.
                                        gauche = 1
                                    Else
                                        triangle60_5.Top = triangle60_2.Top
                                        triangle60_5.Left = triangle60_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next


                Next
            Next
            ' With the anchor on the right, the other horizontal side is checked: a placed piece
            ' exactly 30 px to the left, through its d edge.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()


                                    ' The d edge again needs colour code 3 or 4. The result lands
                                    ' in chiffre3d, which is the second-row operand for this
                                    ' phase.
                                    If triangle60_5.Left - 30 = ctrl2.Left And triangle60_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle60_5.Top = triangle60_2.Top
                                            triangle60_5.Left = triangle60_2.Left
                                            triangle60_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The lower-neighbour test is the same as in the first phase, but it sets trh2 instead
            ' of trh1.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()


                                    If triangle60_5.Top + 53 = ctrl3.Top And triangle60_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle60_5.Top = triangle60_2.Top
                                            triangle60_5.Left = triangle60_2.Left
                                            triangle60_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap check as in the first phase, repeated because the piece may
            ' have been snapped by this phase.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then

                                If triangle60_5.Top = ctrl4.Top And triangle60_5.Left = ctrl4.Left And ctrl4.Name <> "triangle60_5" Then
                                    triangle60_5.Enabled = True
                                    triangle60_5.Top = triangle60_2.Top
                                    triangle60_5.Left = triangle60_2.Left
                                    triangle60_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' The window pairs chiffre2g with chiffre1d, then chiffre3d with chiffre1g, then
            ' chiffre4h with chiffre1b. These are the mirror images of the first phase's pairs.
            If trg2 = 1 Then
                Dim calculseul3 = New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2g
                    calculseul3.chiffre2.Text = chiffre1d
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then

                        calculseul3.chiffre1.Text = chiffre2g
                        calculseul3.chiffre2.Text = chiffre1d
                    Else
                        calculseul3.chiffre1.Text = chiffre1d
                        calculseul3.chiffre2.Text = chiffre2g
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        calculseul3.chiffre1.Text = chiffre2g
                        calculseul3.chiffre2.Text = chiffre1d
                    Else
                        calculseul3.chiffre1.Text = chiffre1d
                        calculseul3.chiffre2.Text = chiffre2g
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then

                        calculseul3.chiffre1.Text = chiffre2g
                        calculseul3.chiffre2.Text = chiffre1d
                    Else
                        calculseul3.chiffre1.Text = chiffre1d
                        calculseul3.chiffre2.Text = chiffre2g
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                ' The second row is filled only when the left-hand neighbour was matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If


                ' The third row is built the same way as in the first phase, driven here by trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then

                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If

                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then

                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If

                        calculseul3.signe3.Text = ":"
                    End If
                End If


                ' Unused rows are blanked with "/" as in the first phase, keyed on this phase's
                ' trd2 and trh2 flags.
                If trd2 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' The multiplier prefixes follow the same rule, limited to the rows matched in
                ' this phase.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        '----------------------------------------------------------
        '----------------------------------------------------------

        If trg1 = 0 And trg2 = 0 Then
            ' Last phase, reached only when neither horizontal anchor docked: it looks for a
            ' placed piece below, matched through its h edge.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    '-----------------------------------
                    'coins gauche trou vide
                    'toujours le meme couleur donc chiffre
                    '------------------

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()

                                ' Adding 53 re-centres the ±10 window on the anchor's Top − 53.
                                ' For example, an anchor at Top 300 with a drop at Top 250 gives
                                ' 250 − 300 + 53 = 3, so the piece docks and snaps to Top 247.
                                If triangle60_5.Top - ctrl.Top + 53 <= 10 And triangle60_5.Top - ctrl.Top + 53 >= -10 And (triangle60_5.Left - ctrl.Left <= 10 And triangle60_5.Left - ctrl.Left >= -10) Then


                                    ' Any colour code from 1 to 4 is accepted on the anchor's h
                                    ' edge. The number goes to chiffre2h for the first row.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle60_5.Top = ctrl.Top - 53
                                        triangle60_5.Left = ctrl.Left
                                        triangle60_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle60_5.Top = triangle60_2.Top
                                        triangle60_5.Left = triangle60_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next


                Next
            Next
            ' With the anchor below, both horizontal sides are checked next, starting with a
            ' placed piece 30 px to the left through its d edge.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()


                                    If triangle60_5.Left - 30 = ctrl2.Left And triangle60_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle60_5.Top = triangle60_2.Top
                                            triangle60_5.Left = triangle60_2.Left
                                            triangle60_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The right-hand side is checked through the neighbour's g edge, with colour codes 2
            ' or 4.
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' A match on this side also sets trd3, so trd3 = 1 means that
                                    ' at least one horizontal neighbour matched. Its number,
                                    ' however, goes to chiffre3g rather than chiffre3d.
                                    If triangle60_5.Left + 30 = ctrl3.Left And triangle60_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle60_5.Top = triangle60_2.Top
                                            triangle60_5.Left = triangle60_2.Left
                                            triangle60_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the overlap check again, applied after the downward snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then

                                If triangle60_5.Top = ctrl4.Top And triangle60_5.Left = ctrl4.Left And ctrl4.Name <> "triangle60_5" Then
                                    triangle60_5.Enabled = True
                                    triangle60_5.Top = triangle60_2.Top
                                    triangle60_5.Left = triangle60_2.Left
                                    triangle60_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' The first row pairs the lower anchor's chiffre2h with this piece's chiffre1b.
            If trg3 = 1 Then
                Dim calculseul4 = New calculseul
                calculseul4.Show()
                If operation = 1 Then
                    calculseul4.chiffre1.Text = chiffre2h
                    calculseul4.chiffre2.Text = chiffre1b
                    calculseul4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then

                        calculseul4.chiffre1.Text = chiffre2h
                        calculseul4.chiffre2.Text = chiffre1b
                    Else
                        calculseul4.chiffre1.Text = chiffre1b
                        calculseul4.chiffre2.Text = chiffre2h
                    End If
                    calculseul4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        calculseul4.chiffre1.Text = chiffre2h
                        calculseul4.chiffre2.Text = chiffre1b
                    Else
                        calculseul4.chiffre1.Text = chiffre1b
                        calculseul4.chiffre2.Text = chiffre2h
                    End If
                    calculseul4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then

                        calculseul4.chiffre1.Text = chiffre2h
                        calculseul4.chiffre2.Text = chiffre1b
                    Else
                        calculseul4.chiffre1.Text = chiffre1b
                        calculseul4.chiffre2.Text = chiffre2h
                    End If
                    calculseul4.signe1.Text = ":"
                End If

                ' The second row always displays chiffre3d with chiffre1g, whichever horizontal
                ' side set trd3.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul4.chiffre3.Text = chiffre3d
                        calculseul4.chiffre4.Text = chiffre1g
                        calculseul4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = ":"
                    End If
                End If
                ' No check in this phase sets trh3, so after the reset at the top of the handler
                ' this block is skipped and the third row is blanked below.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul4.chiffre5.Text = chiffre4h
                        calculseul4.chiffre6.Text = chiffre1b
                        calculseul4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul4.chiffre5.Text = chiffre4h
                            calculseul4.chiffre6.Text = chiffre1b
                        Else
                            calculseul4.chiffre5.Text = chiffre1b
                            calculseul4.chiffre6.Text = chiffre4h
                        End If
                        calculseul4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul4.chiffre5.Text = chiffre4h
                            calculseul4.chiffre6.Text = chiffre1b
                        Else
                            calculseul4.chiffre5.Text = chiffre1b
                            calculseul4.chiffre6.Text = chiffre4h
                        End If

                        calculseul4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul4.chiffre5.Text = chiffre4h
                            calculseul4.chiffre6.Text = chiffre1b
                        Else
                            calculseul4.chiffre5.Text = chiffre1b
                            calculseul4.chiffre6.Text = chiffre4h
                        End If

                        calculseul4.signe3.Text = ":"
                    End If
                End If


                ' Unused rows are blanked as in the other phases, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calculseul4.chiffre3.Text = "/"
                    calculseul4.chiffre4.Text = "/"
                    calculseul4.resultat2.Text = "/"
                    calculseul4.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul4.chiffre5.Text = "/"
                    calculseul4.chiffre6.Text = "/"
                    calculseul4.resultat3.Text = "/"
                    calculseul4.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul4.total.Text = "/"
                    calculseul4.total.Enabled = False
                End If
                ' The multiplier prefixes are applied here too, to the rows in use.
                If chiffremultiple = 1 Then
                    calculseul4.m1.Text = nombrechiffre & " x"
                    calculseul4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul4.m3.Text = nombrechiffre & " x"
                        calculseul4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul4.m5.Text = nombrechiffre & " x"
                        calculseul4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The placed-piece counter goes up once per release that docked in any phase, and it is
        ' shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
        ' Nothing docked, so the piece is sent back to triangle60_2's position. This runs after
        ' the overlap checks, which have already returned for the pieces they rejected.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle60_5.Top = triangle60_2.Top
            triangle60_5.Left = triangle60_2.Left
            Exit Sub
        End If
    End Sub

End Class
