Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports AxTransPicture
Imports System.Media

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per button release on triangle51_3. It passes keys to the helpers by setting
    ''' couleur1 or chiffre before each call, and it reads couleur or chiffred/chiffreg/chiffreh
    ''' right after that call. Keep the order set, call, read wherever a check is added.
    ''' </summary>
    Private Sub triangle51_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_3.MouseUpEvent
        ' A right-button release only swaps the visible tile. The docking checks below do not run.
        If e.button = 2 Then
            triangle51_3.Visible = False
            triangle51_4.Visible = True
            triangle51_4.BringToFront()
            Return
        End If

        ' Only the left button clears _mouseDown. Any button value other than 2 still falls
        ' through to the docking checks below, so such a release can also dock the tile.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine side flags are form fields that outlive this call, so they are cleared first.
        ' Otherwise a flag left at 1 by an earlier drop would make this drop look docked and would
        ' fill exercise rows with stale numbers.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' The numbers on this tile's own sides are fixed for triangle51_3. Each exercise row pairs
        ' one of them with the neighbour's number: chiffre1g with a d value, chiffre1d with a g
        ' value, chiffre1b with an h value.
        chiffre1g = 4
        chiffre1d = 1
        chiffre1b = 5


        ' Builds every candidate name triangle<a>_<b>, with a from 1 to 61 and b in 2, 4, 6 (e.g.
        ' triangle12_4). Only even-suffixed tiles are searched as docking partners, so 183 names
        ' are tried per pass.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                triangle = "triangle" & CStr(a) & "_" & CStr(b)

                ' Each candidate name walks the whole Panel1 control list rather than looking the
                ' name up. A name with no matching control is simply skipped, and one pass costs
                ' 183 times the number of controls.
                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A partner must be disabled, which is how this handler marks a placed
                        ' tile, and its Top must be above socle1.Top minus triangle1_1's height.
                        ' Tiles at or below that line are never docking partners in this first
                        ' scan, though the neighbour scans below do not apply that limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 keeps everything after the 8 letters of
                            ' "triangle", so triangle12_4 gives the key coul12_4d. A length of 12
                            ' reaches past the end of any name built here, so the whole suffix is
                            ' kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so couleur1 must be set
                            ' first and couleur must be read before the next iteration changes the
                            ' key.
                            Call couleur_triangle()

                            ' Docking window: the tile's Top must be within 10 px of the partner's
                            ' Top, and its Left within 10 px of the partner's Left plus 30.
                            ' Example: a partner at Left 200, Top 100 and a tile dropped at Left
                            ' 236, Top 93 give differences 6 and -7. Both are inside ±10, so the
                            ' tile snaps to Left 230, Top 100.
                            If triangle51_3.Top - ctrl.Top <= 10 And triangle51_3.Top - ctrl.Top >= -10 And triangle51_3.Left - (ctrl.Left + 30) <= 10 And triangle51_3.Left - (ctrl.Left + 30) >= -10 Then


                                ' Only colour values 1 and 4 are accepted on the partner's d key.
                                ' Any other value rejects the drop, even though the tile lies
                                ' inside the window.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffrage is keyed by the same coul..d string used for the
                                    ' colour lookup, so the number read belongs to the same
                                    ' partner side whose colour was just checked.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    Call chiffrage() 'détection du couleur et du chiffre de la case cible
                                    ' chiffred is copied into chiffre2d at once, because the
                                    ' window is filled only after the further chiffrage calls made
                                    ' for the other sides.
                                    chiffre2d = chiffred
                                    ' Snapping sets exact coordinates (the partner's Top, the
                                    ' partner's Left plus 30). The neighbour scans below depend on
                                    ' these, since they test with strict equality.
                                    triangle51_3.Top = ctrl.Top
                                    triangle51_3.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, so every later scan sees
                                    ' it like any other placed tile. This is why the overlap scan
                                    ' excludes it by name and why the later rejection paths set
                                    ' Enabled back to True.
                                    triangle51_3.Enabled = False
                                    trg1 = 1


                                Else
                                    ' On a colour mismatch the tile jumps to triangle51_2's
                                    ' position and the handler ends: no window opens, the counter
                                    ' is unchanged, and the other phases do not run.
                                    triangle51_3.Top = triangle51_2.Top
                                    triangle51_3.Left = triangle51_2.Left
                                    Return
                                End If

                            End If

                        End If
                    End If

                Next
            Next
        Next

        ' Reached only after a dock. Looks for another placed tile exactly 30 px to the right of
        ' the snapped tile at the same Top and checks its g key. Exact equality works because both
        ' tiles sit on snapped coordinates; a tile off by even 1 px is not counted.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)

                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle51_3.Left + 30 = ctrl2.Left And triangle51_3.Top = ctrl2.Top Then

                                    ' On this g key any colour value from 1 to 4 is accepted. Any
                                    ' other value rejects the whole drop, even though the first
                                    ' side already docked.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        Call chiffrage() 'détection du couleur et du chiffre de la case cible
                                        chiffre3g = chiffreg
                                        trd1 = 1


                                    Else
                                        ' The tile was disabled when it snapped, so this rejection
                                        ' moves it back and re-enables it before returning,
                                        ' leaving it draggable again.
                                        triangle51_3.Top = triangle51_2.Top
                                        triangle51_3.Left = triangle51_2.Left
                                        triangle51_3.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a placed tile exactly 53 px below the snapped tile at the same Left and tests
        ' its h key. 53 is the same vertical step the third phase uses when it snaps the tile
        ' above a partner.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)

                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                ' Example: with the tile snapped at Top 100, Left 230, only a
                                ' placed tile at Top 153, Left 230 matches.
                                If triangle51_3.Top + 53 = ctrl3.Top And triangle51_3.Left = ctrl3.Left Then

                                    ' The h key accepts colour 3 or 4 only.
                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        Call chiffrage() 'détection du couleur et du chiffre de la case cible
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle51_3.Top = triangle51_2.Top
                                        triangle51_3.Left = triangle51_2.Left
                                        triangle51_3.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check over the odd-suffixed names triangle<h>_1, _3 and _5: if any placed tile
        ' sits at exactly the tile's Top and Left, the drop is undone. It runs whether or not the
        ' tile docked and before any window is created, so an occupied spot never yields an
        ' exercise.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)

                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle51_3 has an odd suffix and is disabled once snapped. Without
                            ' the name test it would match its own position, and every dock would
                            ' be undone.
                            If triangle51_3.Top = ctrl4.Top And triangle51_3.Left = ctrl4.Left And ctrl4.Name <> "triangle51_3" Then
                                triangle51_3.Enabled = True
                                triangle51_3.Top = triangle51_2.Top
                                triangle51_3.Left = triangle51_2.Left
                                triangle51_3.Enabled = True
                                Return
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' Each successful dock creates a new calculseul window. The first row always pairs the
        ' partner's d number with this tile's g number; the second and third rows are filled only
        ' when trd1 or trh1 was set.
        If trg1 = 1 Then

            Dim formcalculseul As calculseul = New calculseul

            ' Show does not wait for the window to close, so the fields below are filled after it
            ' opens, within the same handler.
            formcalculseul.Show()

            ' operation selects the sign: 1 plus, 2 minus, 3 times, 4 division. Any other value
            ' leaves the first row's numbers and sign as the new window has them.
            If operation = 1 Then
                formcalculseul.chiffre1.Text = chiffre2d
                formcalculseul.chiffre2.Text = chiffre1g
                formcalculseul.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction the larger number goes first, so the difference is never
                ' negative. Example: chiffre2d 3 against chiffre1g 4 shows 4 - 3. On equal values
                ' the Else branch puts this tile's number first, which shows the same figures.
                If chiffre2d > chiffre1g Then
                    formcalculseul.chiffre1.Text = chiffre2d
                    formcalculseul.chiffre2.Text = chiffre1g
                Else
                    formcalculseul.chiffre1.Text = chiffre1g
                    formcalculseul.chiffre2.Text = chiffre2d
                End If

                formcalculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication order is random. Randomize reseeds the generator, and because Rnd
                ' returns at least 0 and less than 1, Int(2 * Rnd() + 1) is 1 or 2, so each order
                ' appears with about equal chance.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    formcalculseul.chiffre1.Text = chiffre2d
                    formcalculseul.chiffre2.Text = chiffre1g
                Else
                    formcalculseul.chiffre1.Text = chiffre1g
                    formcalculseul.chiffre2.Text = chiffre2d

                End If
                formcalculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division puts the larger number first, using the same comparison as subtraction.
                If chiffre2d > chiffre1g Then
                    formcalculseul.chiffre1.Text = chiffre2d
                    formcalculseul.chiffre2.Text = chiffre1g
                Else
                    formcalculseul.chiffre1.Text = chiffre1g
                    formcalculseul.chiffre2.Text = chiffre2d
                End If
                formcalculseul.signe1.Text = ":"
            End If

            ' Second row: the right-hand neighbour's g number against this tile's d number,
            ' ordered and signed by the same rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    formcalculseul.chiffre3.Text = chiffre3g
                    formcalculseul.chiffre4.Text = chiffre1d
                    formcalculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        formcalculseul.chiffre3.Text = chiffre3g
                        formcalculseul.chiffre4.Text = chiffre1d
                    Else
                        formcalculseul.chiffre3.Text = chiffre1d
                        formcalculseul.chiffre4.Text = chiffre3g
                    End If
                    formcalculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        formcalculseul.chiffre3.Text = chiffre3g
                        formcalculseul.chiffre4.Text = chiffre1d
                    Else
                        formcalculseul.chiffre3.Text = chiffre1d
                        formcalculseul.chiffre4.Text = chiffre3g
                    End If
                    formcalculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        formcalculseul.chiffre3.Text = chiffre3g
                        formcalculseul.chiffre4.Text = chiffre1d
                    Else
                        formcalculseul.chiffre3.Text = chiffre1d
                        formcalculseul.chiffre4.Text = chiffre3g
                    End If
                    formcalculseul.signe2.Text = ":"

                End If
            End If

            ' Third row: the lower neighbour's h number against this tile's b number, with the
            ' same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    formcalculseul.chiffre5.Text = chiffre4h
                    formcalculseul.chiffre6.Text = chiffre1b
                    formcalculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        formcalculseul.chiffre5.Text = chiffre4h
                        formcalculseul.chiffre6.Text = chiffre1b
                    Else
                        formcalculseul.chiffre5.Text = chiffre1b
                        formcalculseul.chiffre6.Text = chiffre4h
                    End If
                    formcalculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        formcalculseul.chiffre5.Text = chiffre4h
                        formcalculseul.chiffre6.Text = chiffre1b
                    Else
                        formcalculseul.chiffre5.Text = chiffre1b
                        formcalculseul.chiffre6.Text = chiffre4h

                    End If
                    formcalculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        formcalculseul.chiffre5.Text = chiffre4h
                        formcalculseul.chiffre6.Text = chiffre1b
                    Else
                        formcalculseul.chiffre5.Text = chiffre1b
                        formcalculseul.chiffre6.Text = chiffre4h
                    End If
                    formcalculseul.signe3.Text = ":"

                End If
            End If


            ' A row without a touching neighbour shows "/" in its numbers and result, and its
            ' result box is disabled so nothing can be typed there.
            If trd1 = 0 Then
                formcalculseul.chiffre3.Text = "/"
                formcalculseul.chiffre4.Text = "/"
                formcalculseul.resultat2.Text = "/"
                formcalculseul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                formcalculseul.chiffre5.Text = "/"
                formcalculseul.chiffre6.Text = "/"
                formcalculseul.resultat3.Text = "/"
                formcalculseul.resultat3.Enabled = False
            End If

            ' With only the first row filled there is nothing to add up, so the total is blanked
            ' and disabled.
            If trd1 = 0 And trh1 = 0 Then
                formcalculseul.total.Text = "/"
                formcalculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row gets labels made of nombrechiffre
            ' followed by " x". Labels of rows without a neighbour are not touched.
            If chiffremultiple = 1 Then
                formcalculseul.m1.Text = nombrechiffre & " x"
                formcalculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    formcalculseul.m3.Text = nombrechiffre & " x"
                    formcalculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    formcalculseul.m5.Text = nombrechiffre & " x"
                    formcalculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second phase, tried only when the first did not dock: the mirror case, with the placed
        ' partner to the tile's right. It repeats the first phase with the keys swapped: the
        ' partner's g, then a d neighbour on the left, then an h neighbour below. It fills trg2,
        ' trd2 and trh2.
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & CStr(a) & "_" & CStr(b)

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()

                                ' Window: the tile must be within 10 px of the partner's Top and
                                ' of the partner's Left minus 30. Example: a partner at Left 200,
                                ' Top 100 and a tile at Left 165, Top 104 give differences -5 and
                                ' 4, so the tile snaps to Left 170, Top 100.
                                If triangle51_3.Top - ctrl.Top <= 10 And triangle51_3.Top - ctrl.Top >= -10 And triangle51_3.Left - (ctrl.Left - 30) <= 10 And triangle51_3.Left - (ctrl.Left - 30) >= -10 Then


                                    ' The partner's g key accepts any colour from 1 to 4, unlike
                                    ' the d key in the first phase, which takes only 1 or 4.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        Call chiffrage() 'détection du couleur et du chiffre de la case cible

                                        chiffre2g = chiffreg
                                        triangle51_3.Top = ctrl.Top
                                        triangle51_3.Left = ctrl.Left - 30
                                        triangle51_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this phase, and this handler never
                                        ' reads it.
                                        gauche = 1


                                    Else
                                        triangle51_3.Top = triangle51_2.Top
                                        triangle51_3.Left = triangle51_2.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Looks for a placed tile exactly 30 px to the left of the snapped tile at the same
            ' Top. Its d key again accepts only colour 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle51_3.Left - 30 = ctrl2.Left And triangle51_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage() 'détection du couleur et du chiffre de la case cible
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else
                                            triangle51_3.Top = triangle51_2.Top
                                            triangle51_3.Left = triangle51_2.Left
                                            triangle51_3.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same lower-neighbour check as in the first phase: 53 px below, colour 3 or 4,
            ' filling chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle51_3.Top + 53 = ctrl3.Top And triangle51_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            Call chiffrage() 'détection du couleur et du chiffre de la case cible
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle51_3.Top = triangle51_2.Top
                                            triangle51_3.Left = triangle51_2.Left
                                            triangle51_3.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check runs again because this phase may have snapped the tile to a new
            ' position after the first check.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_3.Top = ctrl4.Top And triangle51_3.Left = ctrl4.Left And ctrl4.Name <> "triangle51_3" Then
                                    triangle51_3.Enabled = True
                                    triangle51_3.Top = triangle51_2.Top
                                    triangle51_3.Left = triangle51_2.Left
                                    triangle51_3.Enabled = True
                                    Return
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the second phase: the first row pairs the partner's g number with this
            ' tile's d number, the reverse of the first phase's pairing.
            If trg2 = 1 Then
                Dim formcalculseul2 As calculseul = New calculseul

                formcalculseul2.Show()

                If operation = 1 Then
                    formcalculseul2.chiffre1.Text = chiffre2g
                    formcalculseul2.chiffre2.Text = chiffre1d
                    formcalculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        formcalculseul2.chiffre1.Text = chiffre2g
                        formcalculseul2.chiffre2.Text = chiffre1d
                    Else
                        formcalculseul2.chiffre1.Text = chiffre1d
                        formcalculseul2.chiffre2.Text = chiffre2g
                    End If

                    formcalculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        formcalculseul2.chiffre1.Text = chiffre2g
                        formcalculseul2.chiffre2.Text = chiffre1d
                    Else
                        formcalculseul2.chiffre1.Text = chiffre1d
                        formcalculseul2.chiffre2.Text = chiffre2g

                    End If
                    formcalculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        formcalculseul2.chiffre1.Text = chiffre2g
                        formcalculseul2.chiffre2.Text = chiffre1d
                    Else
                        formcalculseul2.chiffre1.Text = chiffre1d
                        formcalculseul2.chiffre2.Text = chiffre2g
                    End If
                    formcalculseul2.signe1.Text = ":"
                End If

                ' Second row: the left neighbour's d number against this tile's g number.
                If trd2 = 1 Then
                    If operation = 1 Then
                        formcalculseul2.chiffre3.Text = chiffre3d
                        formcalculseul2.chiffre4.Text = chiffre1g
                        formcalculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            formcalculseul2.chiffre3.Text = chiffre3d
                            formcalculseul2.chiffre4.Text = chiffre1g
                        Else
                            formcalculseul2.chiffre3.Text = chiffre1g
                            formcalculseul2.chiffre4.Text = chiffre3d
                        End If
                        formcalculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            formcalculseul2.chiffre3.Text = chiffre3d
                            formcalculseul2.chiffre4.Text = chiffre1g
                        Else
                            formcalculseul2.chiffre3.Text = chiffre1g
                            formcalculseul2.chiffre4.Text = chiffre3d
                        End If
                        formcalculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            formcalculseul2.chiffre3.Text = chiffre3d
                            formcalculseul2.chiffre4.Text = chiffre1g
                        Else
                            formcalculseul2.chiffre3.Text = chiffre1g
                            formcalculseul2.chiffre4.Text = chiffre3d
                        End If
                        formcalculseul2.signe2.Text = ":"

                    End If
                End If

                ' Third row uses the same lower-neighbour pair as the first phase: chiffre4h with
                ' chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        formcalculseul2.chiffre5.Text = chiffre4h
                        formcalculseul2.chiffre6.Text = chiffre1b
                        formcalculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            formcalculseul2.chiffre5.Text = chiffre4h
                            formcalculseul2.chiffre6.Text = chiffre1b
                        Else
                            formcalculseul2.chiffre5.Text = chiffre1b
                            formcalculseul2.chiffre6.Text = chiffre4h
                        End If
                        formcalculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            formcalculseul2.chiffre5.Text = chiffre4h
                            formcalculseul2.chiffre6.Text = chiffre1b
                        Else
                            formcalculseul2.chiffre5.Text = chiffre1b
                            formcalculseul2.chiffre6.Text = chiffre4h

                        End If
                        formcalculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            formcalculseul2.chiffre5.Text = chiffre4h
                            formcalculseul2.chiffre6.Text = chiffre1b
                        Else
                            formcalculseul2.chiffre5.Text = chiffre1b
                            formcalculseul2.chiffre6.Text = chiffre4h
                        End If
                        formcalculseul2.signe3.Text = ":"

                    End If
                End If


                ' Placeholders and disabled boxes follow the same rules as in the first window,
                ' keyed on trd2 and trh2.
                If trd2 = 0 Then
                    formcalculseul2.chiffre3.Text = "/"
                    formcalculseul2.chiffre4.Text = "/"
                    formcalculseul2.resultat2.Text = "/"
                    formcalculseul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    formcalculseul2.chiffre5.Text = "/"
                    formcalculseul2.chiffre6.Text = "/"
                    formcalculseul2.resultat3.Text = "/"
                    formcalculseul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    formcalculseul2.total.Text = "/"
                    formcalculseul2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    formcalculseul2.m1.Text = nombrechiffre & " x"
                    formcalculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        formcalculseul2.m3.Text = nombrechiffre & " x"
                        formcalculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        formcalculseul2.m5.Text = nombrechiffre & " x"
                        formcalculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If


        ' Third phase, tried only when neither side dock worked: the placed partner sits below the
        ' tile. This time the partner's h key is checked first, then d and g neighbours beside the
        ' tile.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & CStr(a) & "_" & CStr(b)

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()

                                ' The tile must be within 10 px of the spot 53 px above the
                                ' partner. Example: a partner at Top 300, Left 120 and a tile at
                                ' Top 250, Left 126 give 250 - 300 + 53 = 3 and 6, so the tile
                                ' snaps to Top 247, Left 120.
                                If triangle51_3.Top - ctrl.Top + 53 <= 10 And triangle51_3.Top - ctrl.Top + 53 >= -10 And triangle51_3.Left - ctrl.Left <= 10 And triangle51_3.Left - ctrl.Left >= -10 Then


                                    ' Only colour 3 or 4 on the partner's h key is accepted.
                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        Call chiffrage() 'détection du couleur et du chiffre de la case cible

                                        chiffre2h = chiffreh
                                        ' Snapping puts the tile exactly 53 px above the partner,
                                        ' so the equality tests against side neighbours below line
                                        ' up.
                                        triangle51_3.Top = ctrl.Top - 53
                                        triangle51_3.Left = ctrl.Left
                                        triangle51_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle51_3.Top = triangle51_2.Top
                                        triangle51_3.Left = triangle51_2.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Looks for a placed tile exactly 30 px to the left at the same Top and checks its d
            ' key for colour 1 or 4. A match fills chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle51_3.Left - 30 = ctrl2.Left And triangle51_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage() 'détection du couleur et du chiffre de la case cible
                                            chiffre3d = chiffred
                                            trd3 = 1


                                        Else
                                            triangle51_3.Top = triangle51_2.Top
                                            triangle51_3.Left = triangle51_2.Left
                                            triangle51_3.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Looks for a placed tile exactly 30 px to the right at the same Top and checks its g
            ' key, where any colour from 1 to 4 passes.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle51_3.Left + 30 = ctrl3.Left And triangle51_3.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                            Call chiffrage() 'détection du couleur et du chiffre de la case cible
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle51_3.Top = triangle51_2.Top
                                            triangle51_3.Left = triangle51_2.Left
                                            triangle51_3.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check again, now for the position snapped in this phase.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_3.Top = ctrl4.Top And triangle51_3.Left = ctrl4.Left And ctrl4.Name <> "triangle51_3" Then
                                    triangle51_3.Enabled = True
                                    triangle51_3.Top = triangle51_2.Top
                                    triangle51_3.Left = triangle51_2.Left
                                    triangle51_3.Enabled = True
                                    Return
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the third phase: the first row pairs the lower partner's h number with
            ' this tile's b number.
            If trg3 = 1 Then
                Dim formcalculseul3 As calculseul = New calculseul

                formcalculseul3.Show()

                If operation = 1 Then
                    formcalculseul3.chiffre1.Text = chiffre2h
                    formcalculseul3.chiffre2.Text = chiffre1b
                    formcalculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        formcalculseul3.chiffre1.Text = chiffre2h
                        formcalculseul3.chiffre2.Text = chiffre1b
                    Else
                        formcalculseul3.chiffre1.Text = chiffre1b
                        formcalculseul3.chiffre2.Text = chiffre2h
                    End If

                    formcalculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        formcalculseul3.chiffre1.Text = chiffre2h
                        formcalculseul3.chiffre2.Text = chiffre1b
                    Else
                        formcalculseul3.chiffre1.Text = chiffre1b
                        formcalculseul3.chiffre2.Text = chiffre2h

                    End If
                    formcalculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        formcalculseul3.chiffre1.Text = chiffre2h
                        formcalculseul3.chiffre2.Text = chiffre1b
                    Else
                        formcalculseul3.chiffre1.Text = chiffre1b
                        formcalculseul3.chiffre2.Text = chiffre2h
                    End If
                    formcalculseul3.signe1.Text = ":"
                End If


                ' Second row pairs the left neighbour's d number with this tile's g number, as in
                ' the second phase.
                If trd3 = 1 Then
                    If operation = 1 Then
                        formcalculseul3.chiffre3.Text = chiffre3d
                        formcalculseul3.chiffre4.Text = chiffre1g
                        formcalculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            formcalculseul3.chiffre3.Text = chiffre3d
                            formcalculseul3.chiffre4.Text = chiffre1g
                        Else
                            formcalculseul3.chiffre3.Text = chiffre1g
                            formcalculseul3.chiffre4.Text = chiffre3d
                        End If
                        formcalculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            formcalculseul3.chiffre3.Text = chiffre3d
                            formcalculseul3.chiffre4.Text = chiffre1g
                        Else
                            formcalculseul3.chiffre3.Text = chiffre1g
                            formcalculseul3.chiffre4.Text = chiffre3d
                        End If
                        formcalculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            formcalculseul3.chiffre3.Text = chiffre3d
                            formcalculseul3.chiffre4.Text = chiffre1g
                        Else
                            formcalculseul3.chiffre3.Text = chiffre1g
                            formcalculseul3.chiffre4.Text = chiffre3d
                        End If
                        formcalculseul3.signe2.Text = ":"

                    End If
                End If


                If trh3 = 1 Then
                    If operation = 1 Then
                        formcalculseul3.chiffre5.Text = chiffre4h
                        formcalculseul3.chiffre6.Text = chiffre1b
                        formcalculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            formcalculseul3.chiffre5.Text = chiffre4h
                            formcalculseul3.chiffre6.Text = chiffre1b
                        Else
                            formcalculseul3.chiffre5.Text = chiffre1b
                            formcalculseul3.chiffre6.Text = chiffre4h
                        End If
                        formcalculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            formcalculseul3.chiffre5.Text = chiffre4h
                            formcalculseul3.chiffre6.Text = chiffre1b
                        Else
                            formcalculseul3.chiffre5.Text = chiffre1b
                            formcalculseul3.chiffre6.Text = chiffre4h

                        End If
                        formcalculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            formcalculseul3.chiffre5.Text = chiffre4h
                            formcalculseul3.chiffre6.Text = chiffre1b
                        Else
                            formcalculseul3.chiffre5.Text = chiffre1b
                            formcalculseul3.chiffre6.Text = chiffre4h
                        End If
                        formcalculseul3.signe3.Text = ":"

                    End If
                End If


                ' Rows whose flag was not set get placeholders and disabled boxes, as in the other
                ' two windows.
                If trd3 = 0 Then
                    formcalculseul3.chiffre3.Text = "/"
                    formcalculseul3.chiffre4.Text = "/"
                    formcalculseul3.resultat2.Text = "/"
                    formcalculseul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    formcalculseul3.chiffre5.Text = "/"
                    formcalculseul3.chiffre6.Text = "/"
                    formcalculseul3.resultat3.Text = "/"
                    formcalculseul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    formcalculseul3.total.Text = "/"
                    formcalculseul3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    formcalculseul3.m1.Text = nombrechiffre & " x"
                    formcalculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        formcalculseul3.m3.Text = nombrechiffre & " x"
                        formcalculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        formcalculseul3.m5.Text = nombrechiffre & " x"
                        formcalculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If


        ' The counter grows by one per successful dock, whichever phase made it, and only after
        ' the window was built. Rejected drops returned earlier and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No phase docked and nothing rejected the drop, for example when the tile was released
        ' far from every placed tile. It goes back to triangle51_2's position instead of staying
        ' loose on the board.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle51_3.Top = triangle51_2.Top
            triangle51_3.Left = triangle51_2.Left

        End If
    End Sub
End Class
