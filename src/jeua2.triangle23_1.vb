' Handles the mouse release on the draggable triangle23_1 piece in Panel1. A right click swaps it
' for triangle23_2. Any other release tests the drop against pieces already placed, which are
' disabled controls, and either snaps the piece beside one of them or returns it to triangle23_2's
' position. Three placement attempts run in order: beside a piece on its left, beside a piece on
' its right, then on top of a piece below. Each success looks for more neighbours at fixed
' 30-pixel sideways and 53-pixel vertical offsets, reads their numbers through couleur_triangle
' and chiffrage via shared fields, and shows the paired numbers as up to three exercises in a new
' calculseul window before counting the placement.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Partial Public Class jeua2
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every rejection ends the handler with Exit Sub, so a refused drop never opens a window or
    ''' increments the counter. Block order matters: the second attempt runs only while trg1 is
    ''' still 0, and the third only while both trg1 and trg2 are 0. So at most one calculseul window
    ''' opens per release.
    ''' </summary>
    Private Sub triangle23_1_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_1.MouseUpEvent
        ' All three variables are typed calculseul. Each one is assigned only inside its own
        ' attempt's block, and those blocks exclude each other through the trg flags.
        Dim Instance, Instance2, Instance3 As calculseul

        ' The right button hides triangle23_1 and shows triangle23_2, and the rest of the handler
        ' does not run for triangle23_1.
        If eventArgs.button = 2 Then
            triangle23_1.Visible = False
            triangle23_2.Visible = True
            ' BringToFront puts triangle23_2 at the top of Panel1's z-order, so it draws over any
            ' overlapping piece and gets the clicks there.
            triangle23_2.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. A button value other than 1 or 2 still goes through the
        ' placement logic, with _mouseDown left as it was.
        If eventArgs.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared in this method, so they are reset on every release. For
        ' attempt N, trgN means the piece was attached, trdN means a second neighbour was found
        ' and trhN a third. The window-building blocks below read them to decide which rows to
        ' fill.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are the piece's own edge numbers, assigned on every release. chiffre1g is paired
        ' with the "d" number of a piece on its left, chiffre1d with the "g" number of a piece on
        ' its right, and chiffre1b with an "h" number from the piece below or the piece it rests
        ' on.
        chiffre1g = 7 : chiffre1d = 8 : chiffre1b = 3

        ' First attempt: the piece goes to the right of an already placed piece. The scan builds
        ' every even-suffix name from triangle1_2 to triangle61_6, 183 names in all, and runs a
        ' full pass over Panel1.Controls for each name to find the matching control.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. A control whose Top is
                        ' within one piece height (triangle1_1.Height) above socle1.Top, or lower,
                        ' is ignored as an anchor. VB's And evaluates both sides, so Top is read
                        ' even for enabled controls.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) keeps everything after the eight letters of
                            ' "triangle", so triangle23_4 gives the key "coul23_4d". The length 12
                            ' only has to reach the end of the name. couleur_triangle takes no
                            ' argument and couleur is read after it, so couleur1 must be set
                            ' first.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap test: the piece must lie within 10 pixels, on each axis, of the
                            ' spot 30 pixels right of ctrl. Example: ctrl at Left 100, Top 50 and
                            ' a drop at Left 137, Top 45 give 137 - 130 = 7 and 45 - 50 = -5. Both
                            ' fall inside -10..10, so the piece snaps to Left 130, Top 50.
                            If triangle23_1.Top - ctrl.Top <= 10 And triangle23_1.Top - ctrl.Top >= -10 And _
                                 triangle23_1.Left - (ctrl.Left + 30) <= 10 And triangle23_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 2 and 4 on the anchor's "d" key accept the
                                ' piece. Any other code refuses the whole drop at once, even if
                                ' another anchor would have matched later in the scan.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage is given the same key through chiffre, and
                                    ' chiffred is read right after it. The value is copied into
                                    ' chiffre2d at once because later chiffrage calls reuse the
                                    ' shared result fields.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping places the piece exactly on the 30-pixel offset.
                                    ' That is why the neighbour tests below can compare positions
                                    ' with plain equality and no tolerance.
                                    triangle23_1.Top = ctrl.Top
                                    triangle23_1.Left = ctrl.Left + 30
                                    ' Disabling is the same mark this handler uses to recognise
                                    ' placed pieces, so from here on triangle23_1 counts as
                                    ' placed. The scan keeps going, and later names are tested
                                    ' against the snapped position.
                                    triangle23_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A refusal sends the piece to where triangle23_2 currently
                                    ' is. Enabled is left alone here, while the later refusals
                                    ' also set it back to True because by then a snap has disabled
                                    ' the piece.
                                    triangle23_1.Top = triangle23_2.Top
                                    triangle23_1.Left = triangle23_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' Second step of the first attempt: look for a placed piece exactly 30 pixels to the right
        ' of the snapped piece, at the same Top, and check that neighbour's "g" key.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle23_1.Left + 30 = ctrl2.Left And triangle23_1.Top = ctrl2.Top Then
                                    ' Codes 3 and 4 accept the right-hand neighbour. Any other
                                    ' code undoes the whole placement, including the snap and the
                                    ' disabling from the first loop, and exits before any window
                                    ' or counter update.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg is read right after chiffrage and kept in
                                        ' chiffre3g, which row 2 of this attempt's window pairs
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle23_1.Top = triangle23_2.Top
                                        triangle23_1.Left = triangle23_2.Left
                                        ' Re-enabling reverses the placed mark set by the snap, so
                                        ' the piece can be dragged again and is no longer treated
                                        ' as an anchor.
                                        triangle23_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' Third step: look for a placed piece exactly 53 pixels below at the same Left. Its "h"
        ' key must give code 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle23_1.Top + 53 = ctrl3.Top And triangle23_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is written by all three attempts, so only its
                                        ' latest value reaches a window.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' Refusing here also undoes any right-hand neighbour
                                        ' already accepted. trd1 may be 1 at this point, but no
                                        ' window is built before the exit.
                                        triangle23_1.Top = triangle23_2.Top
                                        triangle23_1.Left = triangle23_2.Left
                                        triangle23_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' Occupancy check: it runs whether or not the first attempt snapped, and it scans only
        ' odd-suffix names (1, 3, 5). If a placed piece already sits at exactly the same Top and
        ' Left, the drop is undone before any window opens, even though the flags may already be
        ' 1.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test matters because triangle23_1 itself has an odd suffix
                            ' and was just disabled by the snap. Without it, the piece would
                            ' always match its own position and every placement would be refused.
                            If triangle23_1.Top = ctrl4.Top And triangle23_1.Left = ctrl4.Left And ctrl4.Name <> "triangle23_1" Then
                                triangle23_1.Enabled = True
                                triangle23_1.Top = triangle23_2.Top
                                triangle23_1.Left = triangle23_2.Left
                                triangle23_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' The window is built only after every check has passed. Show is called before the labels
        ' are filled, so the window appears first and then receives its text.
        If trg1 = 1 Then
            Instance = New calculseul
            Instance.Show()
            ' operation selects the sign. For 1 the neighbour's number comes first. For 2 and 4
            ' the larger number comes first, compared as the fields' values. For 3 the order is
            ' random.
            If operation = 1 Then
                Instance.chiffre1.Text = chiffre2d
                Instance.chiffre2.Text = chiffre1g
                Instance.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example, comparing as numbers: chiffre2d = 5 and chiffre1g = 7 take the Else
                ' branch, which shows 7 - 5. Equal values also take the Else branch, which shows
                ' the same number twice, so the order does not matter.
                If chiffre2d > chiffre1g Then
                    Instance.chiffre1.Text = chiffre2d
                    Instance.chiffre2.Text = chiffre1g
                Else
                    Instance.chiffre1.Text = chiffre1g
                    Instance.chiffre2.Text = chiffre2d
                End If
                Instance.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3) and Int gives 1 or 2. For example, Rnd = 0.62 gives
                ' Int(2.24) = 2, and the piece's own number is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    Instance.chiffre1.Text = chiffre2d
                    Instance.chiffre2.Text = chiffre1g
                Else
                    Instance.chiffre1.Text = chiffre1g
                    Instance.chiffre2.Text = chiffre2d
                End If
                Instance.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    Instance.chiffre1.Text = chiffre2d
                    Instance.chiffre2.Text = chiffre1g
                Else
                    Instance.chiffre1.Text = chiffre1g
                    Instance.chiffre2.Text = chiffre2d
                End If
                Instance.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour was found. It pairs that
            ' neighbour's chiffre3g with this piece's chiffre1d under the same ordering rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    Instance.chiffre3.Text = chiffre3g
                    Instance.chiffre4.Text = chiffre1d
                    Instance.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        Instance.chiffre3.Text = chiffre3g
                        Instance.chiffre4.Text = chiffre1d
                    Else
                        Instance.chiffre3.Text = chiffre1d
                        Instance.chiffre4.Text = chiffre3g
                    End If
                    Instance.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        Instance.chiffre3.Text = chiffre3g
                        Instance.chiffre4.Text = chiffre1d
                    Else
                        Instance.chiffre3.Text = chiffre1d
                        Instance.chiffre4.Text = chiffre3g
                    End If
                    Instance.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        Instance.chiffre3.Text = chiffre3g
                        Instance.chiffre4.Text = chiffre1d
                    Else
                        Instance.chiffre3.Text = chiffre1d
                        Instance.chiffre4.Text = chiffre3g
                    End If
                    Instance.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the piece below was found. It pairs chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    Instance.chiffre5.Text = chiffre4h
                    Instance.chiffre6.Text = chiffre1b
                    Instance.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        Instance.chiffre5.Text = chiffre4h
                        Instance.chiffre6.Text = chiffre1b
                    Else
                        Instance.chiffre5.Text = chiffre1b
                        Instance.chiffre6.Text = chiffre4h
                    End If
                    Instance.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        Instance.chiffre5.Text = chiffre4h
                        Instance.chiffre6.Text = chiffre1b
                    Else
                        Instance.chiffre5.Text = chiffre1b
                        Instance.chiffre6.Text = chiffre4h
                    End If
                    Instance.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        Instance.chiffre5.Text = chiffre4h
                        Instance.chiffre6.Text = chiffre1b
                    Else
                        Instance.chiffre5.Text = chiffre1b
                        Instance.chiffre6.Text = chiffre4h
                    End If
                    Instance.signe3.Text = ":"
                End If
            End If

            ' A row without a neighbour shows "/" in both operands and its result box, and that
            ' result box is disabled so it cannot take an answer.
            If trd1 = 0 Then
                Instance.chiffre3.Text = "/"
                Instance.chiffre4.Text = "/"
                Instance.resultat2.Text = "/"
                Instance.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                Instance.chiffre5.Text = "/"
                Instance.chiffre6.Text = "/"
                Instance.resultat3.Text = "/"
                Instance.resultat3.Enabled = False
            End If
            ' The total is blanked and disabled only when both extra rows are missing. So a window
            ' with just row 1 has no total, while two or three rows keep it.
            If trd1 = 0 And trh1 = 0 Then
                Instance.total.Text = "/"
                Instance.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand gets the label nombrechiffre followed
            ' by " x" in m1 to m6. Rows 2 and 3 get it only when they were filled, and their m
            ' labels are otherwise left unchanged.
            If chiffremultiple = 1 Then
                Instance.m1.Text = nombrechiffre & " x"
                Instance.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    Instance.m3.Text = nombrechiffre & " x"
                    Instance.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    Instance.m5.Text = nombrechiffre & " x"
                    Instance.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ''----------------------''---------------------''  côté droit  ''-------------------''---------------------''
        '  caractéristiques des triangles pour le côté droit par rapport au démarrage de la création du triangleliste

        If trg1 = 0 Then
            ' Second attempt, run only when the first did not snap: the target spot is 30 pixels
            ' left of ctrl, so the piece lands on ctrl's left side. This time ctrl's "g" key must
            ' give code 3 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: ctrl at Left 200, Top 80 and a drop at Left 165, Top 88
                                ' give 165 - 170 = -5 and 88 - 80 = 8. Both are within 10, so the
                                ' piece snaps to Left 170, Top 80.
                                If triangle23_1.Top - ctrl.Top <= 10 And triangle23_1.Top - ctrl.Top >= -10 And _
                                     triangle23_1.Left - (ctrl.Left - 30) <= 10 And triangle23_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The number read from the anchor's "g" key is kept in
                                        ' chiffre2g, which row 1 of this attempt's window pairs
                                        ' with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle23_1.Top = ctrl.Top
                                        triangle23_1.Left = ctrl.Left - 30
                                        triangle23_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle23_1.Top = triangle23_2.Top
                                        triangle23_1.Left = triangle23_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second step: look for a placed piece exactly 30 pixels to the left of the snapped
            ' piece, checking its "d" key for code 2 or 4. A refusal undoes the snap.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle23_1.Left - 30 = ctrl2.Left And triangle23_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle23_1.Top = triangle23_2.Top
                                            triangle23_1.Left = triangle23_2.Left
                                            triangle23_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Third step: look for the placed piece 53 pixels below at the same Left, as in the
            ' first attempt, storing its number in chiffre4h and setting trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle23_1.Top + 53 = ctrl3.Top And triangle23_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle23_1.Top = triangle23_2.Top
                                            triangle23_1.Left = triangle23_2.Left
                                            triangle23_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The same occupancy check as the first attempt. It runs even when the second attempt
            ' did not snap, and a hit returns the piece to triangle23_2's position and exits.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_1.Top = ctrl4.Top And triangle23_1.Left = ctrl4.Left And ctrl4.Name <> "triangle23_1" Then
                                    triangle23_1.Enabled = True
                                    triangle23_1.Top = triangle23_2.Top
                                    triangle23_1.Left = triangle23_2.Left
                                    triangle23_1.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next
            Next

            ' Because the anchor here lies to the right of the piece, row 1 pairs its chiffre2g
            ' with chiffre1d. Row 2 pairs a left neighbour's chiffre3d with chiffre1g, and row 3
            ' pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Instance2 = New calculseul
                Instance2.Show()
                If operation = 1 Then
                    Instance2.chiffre1.Text = chiffre2g
                    Instance2.chiffre2.Text = chiffre1d
                    Instance2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        Instance2.chiffre1.Text = chiffre2g
                        Instance2.chiffre2.Text = chiffre1d
                    Else
                        Instance2.chiffre1.Text = chiffre1d
                        Instance2.chiffre2.Text = chiffre2g
                    End If
                    Instance2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same coin flip as above: mul is 1 or 2. A value of 1 puts the anchor's
                    ' number first.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        Instance2.chiffre1.Text = chiffre2g
                        Instance2.chiffre2.Text = chiffre1d
                    Else
                        Instance2.chiffre1.Text = chiffre1d
                        Instance2.chiffre2.Text = chiffre2g
                    End If
                    Instance2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        Instance2.chiffre1.Text = chiffre2g
                        Instance2.chiffre2.Text = chiffre1d
                    Else
                        Instance2.chiffre1.Text = chiffre1d
                        Instance2.chiffre2.Text = chiffre2g
                    End If
                    Instance2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        Instance2.chiffre3.Text = chiffre3d
                        Instance2.chiffre4.Text = chiffre1g
                        Instance2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Instance2.chiffre3.Text = chiffre3d
                            Instance2.chiffre4.Text = chiffre1g
                        Else
                            Instance2.chiffre3.Text = chiffre1g
                            Instance2.chiffre4.Text = chiffre3d
                        End If
                        Instance2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            Instance2.chiffre3.Text = chiffre3d
                            Instance2.chiffre4.Text = chiffre1g
                        Else
                            Instance2.chiffre3.Text = chiffre1g
                            Instance2.chiffre4.Text = chiffre3d
                        End If
                        Instance2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Instance2.chiffre3.Text = chiffre3d
                            Instance2.chiffre4.Text = chiffre1g
                        Else
                            Instance2.chiffre3.Text = chiffre1g
                            Instance2.chiffre4.Text = chiffre3d
                        End If
                        Instance2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        Instance2.chiffre5.Text = chiffre4h
                        Instance2.chiffre6.Text = chiffre1b
                        Instance2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            Instance2.chiffre5.Text = chiffre4h
                            Instance2.chiffre6.Text = chiffre1b
                        Else
                            Instance2.chiffre5.Text = chiffre1b
                            Instance2.chiffre6.Text = chiffre4h
                        End If
                        Instance2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            Instance2.chiffre5.Text = chiffre4h
                            Instance2.chiffre6.Text = chiffre1b
                        Else
                            Instance2.chiffre5.Text = chiffre1b
                            Instance2.chiffre6.Text = chiffre4h
                        End If
                        Instance2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            Instance2.chiffre5.Text = chiffre4h
                            Instance2.chiffre6.Text = chiffre1b
                        Else
                            Instance2.chiffre5.Text = chiffre1b
                            Instance2.chiffre6.Text = chiffre4h
                        End If
                        Instance2.signe3.Text = ":"
                    End If
                End If

                ' As in the first window, missing rows are shown as "/" with their result boxes
                ' disabled, and the total is disabled only when both are missing.
                If trd2 = 0 Then
                    Instance2.chiffre3.Text = "/"
                    Instance2.chiffre4.Text = "/"
                    Instance2.resultat2.Text = "/"
                    Instance2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    Instance2.chiffre5.Text = "/"
                    Instance2.chiffre6.Text = "/"
                    Instance2.resultat3.Text = "/"
                    Instance2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    Instance2.total.Text = "/"
                    Instance2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    Instance2.m1.Text = nombrechiffre & " x"
                    Instance2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        Instance2.m3.Text = nombrechiffre & " x"
                        Instance2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        Instance2.m5.Text = nombrechiffre & " x"
                        Instance2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '---à la place quand il y à rien à gauche ni à droite---
        If trg1 = 0 And trg2 = 0 Then
            ' Third attempt, run only when neither side attachment snapped: the target spot is 53
            ' pixels above ctrl, so the piece rests on top of it. The anchor's "h" key must give
            ' code 1 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Here triangle23_1.Top - ctrl.Top + 53 is the vertical distance
                                ' from the target spot. Example: ctrl at Top 300 and a drop at Top
                                ' 251 give 251 - 300 + 53 = 4, inside the window, so the piece
                                ' snaps to Top 247 at ctrl's Left.
                                If triangle23_1.Top - ctrl.Top + 53 <= 10 And triangle23_1.Top - ctrl.Top + 53 >= -10 And _
                                     triangle23_1.Left - ctrl.Left <= 10 And triangle23_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h holds the number from the anchor below. Row 1
                                        ' of this attempt's window pairs it with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle23_1.Top = ctrl.Top - 53
                                        triangle23_1.Left = ctrl.Left
                                        triangle23_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle23_1.Top = triangle23_2.Top
                                        triangle23_1.Left = triangle23_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the piece resting on the anchor, look for a placed piece exactly 30 pixels to
            ' its left, checking that piece's "d" key for code 2 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle23_1.Left - 30 = ctrl2.Left And triangle23_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle23_1.Top = triangle23_2.Top
                                            triangle23_1.Left = triangle23_2.Left
                                            triangle23_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Then look exactly 30 pixels to the right, checking the "g" key for code 3 or 4. Any
            ' refusal re-enables the piece and returns it to triangle23_2's position.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle23_1.Left + 30 = ctrl3.Left And triangle23_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle23_1.Top = triangle23_2.Top
                                            triangle23_1.Left = triangle23_2.Left
                                            triangle23_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The occupancy check once more. It is the last gate before the third window opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_1.Top = ctrl4.Top And triangle23_1.Left = ctrl4.Left And _
                                    ctrl4.Name <> "triangle23_1" Then
                                    triangle23_1.Enabled = True
                                    triangle23_1.Top = triangle23_2.Top
                                    triangle23_1.Left = triangle23_2.Left
                                    triangle23_1.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next
            Next

            ' Row 1 pairs the number of the piece below (chiffre2h) with chiffre1b. Row 2 pairs
            ' chiffre3d with chiffre1g when trd3 is set.
            If trg3 = 1 Then
                Instance3 = New calculseul
                Instance3.Show()
                If operation = 1 Then
                    Instance3.chiffre1.Text = chiffre2h
                    Instance3.chiffre2.Text = chiffre1b
                    Instance3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        Instance3.chiffre1.Text = chiffre2h
                        Instance3.chiffre2.Text = chiffre1b
                    Else
                        Instance3.chiffre1.Text = chiffre1b
                        Instance3.chiffre2.Text = chiffre2h
                    End If
                    Instance3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        Instance3.chiffre1.Text = chiffre2h
                        Instance3.chiffre2.Text = chiffre1b
                    Else
                        Instance3.chiffre1.Text = chiffre1b
                        Instance3.chiffre2.Text = chiffre2h
                    End If
                    Instance3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        Instance3.chiffre1.Text = chiffre2h
                        Instance3.chiffre2.Text = chiffre1b
                    Else
                        Instance3.chiffre1.Text = chiffre1b
                        Instance3.chiffre2.Text = chiffre2h
                    End If
                    Instance3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        Instance3.chiffre3.Text = chiffre3d
                        Instance3.chiffre4.Text = chiffre1g
                        Instance3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Instance3.chiffre3.Text = chiffre3d
                            Instance3.chiffre4.Text = chiffre1g
                        Else
                            Instance3.chiffre3.Text = chiffre1g
                            Instance3.chiffre4.Text = chiffre3d
                        End If
                        Instance3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            Instance3.chiffre3.Text = chiffre3d
                            Instance3.chiffre4.Text = chiffre1g
                        Else
                            Instance3.chiffre3.Text = chiffre1g
                            Instance3.chiffre4.Text = chiffre3d
                        End If
                        Instance3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Instance3.chiffre3.Text = chiffre3d
                            Instance3.chiffre4.Text = chiffre1g
                        Else
                            Instance3.chiffre3.Text = chiffre1g
                            Instance3.chiffre4.Text = chiffre3d
                        End If
                        Instance3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        Instance3.chiffre5.Text = chiffre4h
                        Instance3.chiffre6.Text = chiffre1b
                        Instance3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            Instance3.chiffre5.Text = chiffre4h
                            Instance3.chiffre6.Text = chiffre1b
                        Else
                            Instance3.chiffre5.Text = chiffre1b
                            Instance3.chiffre6.Text = chiffre4h
                        End If
                        Instance3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            Instance3.chiffre5.Text = chiffre4h
                            Instance3.chiffre6.Text = chiffre1b
                        Else
                            Instance3.chiffre5.Text = chiffre1b
                            Instance3.chiffre6.Text = chiffre4h
                        End If
                        Instance3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            Instance3.chiffre5.Text = chiffre4h
                            Instance3.chiffre6.Text = chiffre1b
                        Else
                            Instance3.chiffre5.Text = chiffre1b
                            Instance3.chiffre6.Text = chiffre4h
                        End If
                        Instance3.signe3.Text = ":"
                    End If
                End If
                ' The blanking rules match the other two windows: each missing row gets "/" and a
                ' disabled result box, and the total is disabled only when both extra rows are
                ' missing.
                If trd3 = 0 Then
                    Instance3.chiffre3.Text = "/"
                    Instance3.chiffre4.Text = "/"
                    Instance3.resultat2.Text = "/"
                    Instance3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    Instance3.chiffre5.Text = "/"
                    Instance3.chiffre6.Text = "/"
                    Instance3.resultat3.Text = "/"
                    Instance3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    Instance3.total.Text = "/"
                    Instance3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    Instance3.m1.Text = nombrechiffre & " x"
                    Instance3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        Instance3.m3.Text = nombrechiffre & " x"
                        Instance3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        Instance3.m5.Text = nombrechiffre & " x"
                        Instance3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ''----------------------''---------------------''  côté droit  ''-------------------''---------------------''

        'compteur de triangle
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then      'si on a lacher au moins un triangle
            ' compteurtriangle keeps counting across releases. This line is reached only when no
            ' refusal or occupancy hit exited earlier, so only accepted placements are counted.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' A drop that attached to nothing goes back to triangle23_2's position. Enabled is not
        ' changed, because no snap disabled the piece on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then       'si les 3 triangle n'ont pas été lachés
            triangle23_1.Top = triangle23_2.Top
            triangle23_1.Left = triangle23_2.Left
        End If
    End Sub

End Class
