' Handles the mouse release on triangle11_3: it tries to snap the triangle against an already
' placed triangle whose touching side has a compatible colour code, then opens a calculseul window
' with one number pair per matching edge. Three placement attempts run in a fixed order: to the
' right of a placed triangle, to its left, then above it. Each later attempt runs only when the
' earlier ones found no anchor, so at most one calculseul window opens per release. Once snapped,
' exact-position checks look for a side neighbour and a neighbour below, and any incompatible
' colour or an already occupied spot sends the triangle back to triangle11_2's position and
' leaves. couleur_triangle() and chiffrage() are driven through shared fields: couleur1 or chiffre
' is set before each call, and couleur or chiffred/chiffreg/chiffreh is read right after.
Imports System.Drawing.Color
Imports System.Media

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle11_3_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_3.MouseUpEvent
        ' One window reference per placement attempt. Since the attempts exclude each other, at
        ' most one of these three is ever created and shown.
        Dim calculensemble As calculseul
        Dim calculensemble2 As calculseul
        Dim calculensemble3 As calculseul

        ' A right-click hides this control and brings triangle11_4 to the front. The handler leaves
        ' here, so the snap logic below does not run for triangle11_3.
        If e.button = 2 Then
            triangle11_3.Visible = False
            triangle11_4.Visible = True

            triangle11_4.BringToFront()
            Exit Sub

        End If


        ' Clearing _mouseDown ends the drag for a left release. Any button other than 2 falls
        ' through to the placement logic below, not only the left one.
        If e.button = 1 Then
            _mouseDown = False
        End If


        'triangle gauche
        trg1 = 0
        'triangle droit
        trd1 = 0
        'triangle haut
        trh1 = 0

        ' Second-attempt flags: trg2 marks an anchor on the left, and trd2 and trh2 mark a matched
        ' side or bottom neighbour. All nine flags are cleared on every release, so matches from
        ' an earlier drop cannot leak into this drop's window.
        trg2 = 0
        'triangle droit
        trd2 = 0
        'triangle haut
        trh2 = 0

        ' Third-attempt flags, used when the triangle lands above an anchor. These must be zero
        ' before the checks below, because the window rows are chosen from them.
        trg3 = 0
        'triangle droit
        trd3 = 0
        'triangle haut
        trh3 = 0

        ' Numbers on this triangle's own edges. chiffre1g pairs with a neighbour on its left,
        ' chiffre1d with one on its right, and chiffre1b with the triangle below. Example: snapped
        ' right of an anchor whose right-side number is 3, with operation 1, row one reads 3 + 5.
        chiffre1g = 5
        chiffre1d = 1
        chiffre1b = 8

        ' Attempt 1 looks for a placed triangle whose right side this one can sit against. Only
        ' names with suffix 2, 4 or 6 are tried, and Panel1.Controls is walked in full for each of
        ' the 183 names.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                ' The name is built from the two loop counters, so a = 7 and b = 4 gives
                ' triangle7_4. Controls whose names fall outside this pattern are never anchors.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the eight-letter "triangle" prefix, so
                            ' triangle7_4 gives "coul7_4d", the key for that anchor's right ("d")
                            ' side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so couleur1 has to be set
                            ' first and couleur read before any other couleur_triangle() call.
                            couleur_triangle()

                            ' Tolerance is 10 px on both axes around the spot 30 px right of the
                            ' anchor. Example: anchor at Left 100, Top 200, and triangle dropped
                            ' at Left 138, Top 205: 138 - 130 = 8 and 205 - 200 = 5, so it snaps
                            ' to Left 130, Top 200.
                            If triangle11_3.Top - ctrl.Top <= 10 And triangle11_3.Top - ctrl.Top >= -10 And triangle11_3.Left - (ctrl.Left + 30) <= 10 And triangle11_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' A right side accepts code 2 or 4. Left sides accept 1 or 4 and
                                ' top sides 3 or 4, so 4 is the only code accepted on every side.
                                If couleur = 2 Or couleur = 4 Then

                                    ' chiffre gets the same key as couleur1. The right-side value
                                    ' chiffrage() leaves in chiffred is copied into chiffre2d
                                    ' before any later chiffrage() call can overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters because every later
                                    ' neighbour and occupancy test compares positions with strict
                                    ' equality, without the 10 px tolerance.
                                    triangle11_3.Top = ctrl.Top
                                    triangle11_3.Left = ctrl.Left + 30

                                    triangle11_3.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Incompatible anchor side: the triangle goes back to
                                    ' triangle11_2's position and the handler leaves. It is still
                                    ' enabled here, so nothing needs to be undone, and the counter
                                    ' is untouched.
                                    triangle11_3.Top = triangle11_2.Top
                                    triangle11_3.Left = triangle11_2.Left

                                    Exit Sub

                                End If

                            End If


                        End If

                    End If

                Next

            Next

        Next


        ' The triangle now sits at an exact spot. Look for a placed triangle one width (30 px) to
        ' its right and match that triangle's left ("g") side against this one's right edge.
        If trg1 = 1 Then 'triangle suivant
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            ' No socle1 test here, unlike the anchor scan: any disabled triangle
                            ' at the exact spot counts as a neighbour.
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: snapped at Left 130, Top 200, the neighbour must be
                                ' exactly at Left 160, Top 200. Both positions come from snapping,
                                ' so no tolerance is used.
                                If triangle11_3.Left + 30 = ctrl2.Left And triangle11_3.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's left-side number is kept in chiffre3g
                                        ' and paired with chiffre1d in row two of the window.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle11_3.Top = triangle11_2.Top
                                        triangle11_3.Left = triangle11_2.Left
                                        triangle11_3.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If
                    Next

                Next

            Next
        End If


        ' Bottom neighbour: a placed triangle at the same Left and exactly 53 px lower, matched on
        ' its top ("h") side. Example: Top 200 needs a neighbour at Top 253.
        If trg1 = 1 Then 'triangle haut

            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle11_3.Top + 53 = ctrl3.Top And triangle11_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is the same field the second attempt fills. It
                                        ' is paired with chiffre1b in row three.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle11_3.Top = triangle11_2.Top
                                        triangle11_3.Left = triangle11_2.Left
                                        triangle11_3.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If
                    Next

                Next

            Next
        End If


        ' Occupancy check over suffixes 1, 3 and 5, excluding this triangle by name. If a placed
        ' triangle already holds exactly this Top/Left, the drop is refused. It runs before any
        ' window is created, so a refused drop opens nothing and leaves compteurtriangle
        ' unchanged.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle11_3.Top = ctrl4.Top And triangle11_3.Left = ctrl4.Left And ctrl4.Name <> "triangle11_3" Then
                                triangle11_3.Enabled = True
                                triangle11_3.Top = triangle11_2.Top
                                triangle11_3.Left = triangle11_2.Left
                                triangle11_3.Enabled = True
                                Exit Sub


                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' The window is built only here, so every rejection path above exits before it appears.
        ' Row one (chiffre1, chiffre2, signe1) holds the anchor pair, and rows two and three hold
        ' the side and bottom pairs when found.
        If trg1 = 1 Then
            calculensemble = New calculseul()

            ' Show() does not block, so the fields are filled after the window is already open,
            ' and the handler returns without waiting for the answers.
            calculensemble.Show()

            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x", 4 is ":". Any other value
            ' leaves row one's operands and sign unset.
            If operation = 1 Then

                calculensemble.chiffre1.Text = chiffre2d
                calculensemble.chiffre2.Text = chiffre1g
                calculensemble.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger operand, as compared by >, goes first. Example:
                ' chiffre2d 3 and chiffre1g 5 show 5 - 3 rather than 3 - 5.
                If chiffre2d > chiffre1g Then

                    calculensemble.chiffre1.Text = chiffre2d
                    calculensemble.chiffre2.Text = chiffre1g

                Else
                    calculensemble.chiffre1.Text = chiffre1g
                    calculensemble.chiffre2.Text = chiffre2d


                End If

                calculensemble.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Rnd() returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2, about evenly.
                ' This only swaps which operand is shown first, and the product is the same either
                ' way.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then

                    calculensemble.chiffre1.Text = chiffre2d
                    calculensemble.chiffre2.Text = chiffre1g
                Else

                    calculensemble.chiffre1.Text = chiffre1g
                    calculensemble.chiffre2.Text = chiffre2d
                End If

                calculensemble.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division also puts the larger operand first, for example 8 : 2. Nothing here
                ' checks that the quotient is whole.
                If chiffre2d > chiffre1g Then

                    calculensemble.chiffre1.Text = chiffre2d
                    calculensemble.chiffre2.Text = chiffre1g

                Else

                    calculensemble.chiffre1.Text = chiffre1g
                    calculensemble.chiffre2.Text = chiffre2d
                End If
                calculensemble.signe1.Text = ":"

            End If

            ' Row two exists only when a right-hand neighbour matched. It pairs that neighbour's
            ' left number chiffre3g with this triangle's right number chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then

                    calculensemble.chiffre3.Text = chiffre3g
                    calculensemble.chiffre4.Text = chiffre1d
                    calculensemble.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        calculensemble.chiffre3.Text = chiffre3g
                        calculensemble.chiffre4.Text = chiffre1d

                    Else
                        calculensemble.chiffre3.Text = chiffre1d
                        calculensemble.chiffre4.Text = chiffre3g


                    End If

                    calculensemble.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        calculensemble.chiffre3.Text = chiffre3g
                        calculensemble.chiffre4.Text = chiffre1d
                    Else

                        calculensemble.chiffre3.Text = chiffre1d
                        calculensemble.chiffre4.Text = chiffre3g
                    End If

                    calculensemble.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        calculensemble.chiffre3.Text = chiffre3g
                        calculensemble.chiffre4.Text = chiffre1d

                    Else
                        calculensemble.chiffre3.Text = chiffre1d
                        calculensemble.chiffre4.Text = chiffre3g


                    End If
                    calculensemble.signe2.Text = ":"

                End If

            End If

            ' Row three pairs the lower neighbour's top number chiffre4h with this triangle's
            ' bottom number chiffre1b, using the same operand-order rules as row one.
            If trh1 = 1 Then

                If operation = 1 Then

                    calculensemble.chiffre5.Text = chiffre4h
                    calculensemble.chiffre6.Text = chiffre1b
                    calculensemble.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then

                        calculensemble.chiffre5.Text = chiffre4h
                        calculensemble.chiffre6.Text = chiffre1b

                    Else
                        calculensemble.chiffre5.Text = chiffre1b
                        calculensemble.chiffre6.Text = chiffre4h


                    End If

                    calculensemble.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        calculensemble.chiffre5.Text = chiffre4h
                        calculensemble.chiffre6.Text = chiffre1b
                    Else

                        calculensemble.chiffre5.Text = chiffre1b
                        calculensemble.chiffre6.Text = chiffre4h
                    End If

                    calculensemble.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        calculensemble.chiffre5.Text = chiffre4h
                        calculensemble.chiffre6.Text = chiffre1b

                    Else
                        calculensemble.chiffre5.Text = chiffre1b
                        calculensemble.chiffre6.Text = chiffre4h


                    End If
                    calculensemble.signe3.Text = ":"

                End If

            End If

            ' Rows without a matched neighbour show "/" in every cell, and their result box is
            ' disabled.
            If trd1 = 0 Then
                calculensemble.chiffre3.Text = "/"
                calculensemble.chiffre4.Text = "/"
                calculensemble.resultat2.Text = "/"
                calculensemble.resultat2.Enabled = False
            End If

            If trh1 = 0 Then

                calculensemble.chiffre5.Text = "/"
                calculensemble.chiffre6.Text = "/"
                calculensemble.resultat3.Text = "/"
                calculensemble.resultat3.Enabled = False
            End If

            ' With neither row two nor row three filled, total is also blanked with "/" and
            ' disabled, leaving only row one active.
            If trd1 = 0 And trh1 = 0 Then
                calculensemble.total.Text = "/"
                calculensemble.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand label gets nombrechiffre followed by "
            ' x". Example: nombrechiffre 3 gives "3 x". Labels of unfilled rows are left
            ' unchanged.
            If chiffremultiple = 1 Then
                calculensemble.m1.Text = nombrechiffre & " x"
                calculensemble.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calculensemble.m3.Text = nombrechiffre & " x"
                    calculensemble.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calculensemble.m5.Text = nombrechiffre & " x"
                    calculensemble.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Attempt 2 runs only if attempt 1 found no anchor. The triangle goes 30 px to the left of
        ' a placed triangle and matches against that triangle's left ("g") side, paired with
        ' chiffre1d.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: anchor at Left 100, Top 200, and triangle at Left 75,
                                ' Top 195: 75 - 70 = 5 and 195 - 200 = -5, both within 10, so it
                                ' snaps to Left 70, Top 200.
                                If triangle11_3.Top - ctrl.Top <= 10 And triangle11_3.Top - ctrl.Top >= -10 And triangle11_3.Left - (ctrl.Left - 30) <= 10 And triangle11_3.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle11_3.Top = ctrl.Top
                                        triangle11_3.Left = ctrl.Left - 30

                                        triangle11_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle11_3.Top = triangle11_2.Top
                                        triangle11_3.Left = triangle11_2.Left

                                        ' The triangle is not yet disabled on this path, so only
                                        ' its position is restored before leaving.
                                        Exit Sub

                                    End If

                                End If


                            End If

                        End If

                    Next

                Next

            Next


            ' Left neighbour: a placed triangle exactly 30 px to the left, matched on its right
            ' ("d") side. Its number goes to chiffre3d and pairs with chiffre1g.
            If trg2 = 1 Then 'triangle suivant
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle11_3.Left - 30 = ctrl2.Left And triangle11_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle11_3.Top = triangle11_2.Top
                                            triangle11_3.Left = triangle11_2.Left
                                            triangle11_3.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If
                        Next

                    Next

                Next
            End If


            ' Same bottom-neighbour test as in attempt 1, writing the shared chiffre4h and setting
            ' trh2.
            If trg2 = 1 Then 'triangle haut

                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle11_3.Top + 53 = ctrl3.Top And triangle11_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle11_3.Top = triangle11_2.Top
                                            triangle11_3.Left = triangle11_2.Left
                                            triangle11_3.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If
                        Next

                    Next

                Next
            End If


            ' Same occupancy test as in attempt 1, run against the new left-of-anchor position.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle11_3.Top = ctrl4.Top And triangle11_3.Left = ctrl4.Left And ctrl4.Name <> "triangle11_3" Then
                                    triangle11_3.Enabled = True
                                    triangle11_3.Top = triangle11_2.Top
                                    triangle11_3.Left = triangle11_2.Left
                                    triangle11_3.Enabled = True
                                    Exit Sub


                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Row one pairs the anchor's left number chiffre2g with this triangle's right number
            ' chiffre1d. Row two pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                calculensemble2 = New calculseul()

                calculensemble2.Show()

                If operation = 1 Then

                    calculensemble2.chiffre1.Text = chiffre2g
                    calculensemble2.chiffre2.Text = chiffre1d
                    calculensemble2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then

                        calculensemble2.chiffre1.Text = chiffre2g
                        calculensemble2.chiffre2.Text = chiffre1d

                    Else
                        calculensemble2.chiffre1.Text = chiffre1d
                        calculensemble2.chiffre2.Text = chiffre2g


                    End If

                    calculensemble2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        calculensemble2.chiffre1.Text = chiffre2g
                        calculensemble2.chiffre2.Text = chiffre1d
                    Else

                        calculensemble2.chiffre1.Text = chiffre1d
                        calculensemble2.chiffre2.Text = chiffre2g
                    End If

                    calculensemble2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        calculensemble2.chiffre1.Text = chiffre2g
                        calculensemble2.chiffre2.Text = chiffre1d

                    Else

                        calculensemble2.chiffre1.Text = chiffre1d
                        calculensemble2.chiffre2.Text = chiffre2g
                    End If
                    calculensemble2.signe1.Text = ":"

                End If

                ' Row two uses the left neighbour's right-side number chiffre3d against this
                ' triangle's own left number chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then

                        calculensemble2.chiffre3.Text = chiffre3d
                        calculensemble2.chiffre4.Text = chiffre1g
                        calculensemble2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calculensemble2.chiffre3.Text = chiffre3d
                            calculensemble2.chiffre4.Text = chiffre1g

                        Else
                            calculensemble2.chiffre3.Text = chiffre1g
                            calculensemble2.chiffre4.Text = chiffre3d


                        End If

                        calculensemble2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            calculensemble2.chiffre3.Text = chiffre3d
                            calculensemble2.chiffre4.Text = chiffre1g
                        Else

                            calculensemble2.chiffre3.Text = chiffre1g
                            calculensemble2.chiffre4.Text = chiffre3d
                        End If

                        calculensemble2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calculensemble2.chiffre3.Text = chiffre3d
                            calculensemble2.chiffre4.Text = chiffre1g

                        Else

                            calculensemble2.chiffre3.Text = chiffre1g
                            calculensemble2.chiffre4.Text = chiffre3d
                        End If
                        calculensemble2.signe2.Text = ":"

                    End If

                End If

                ' Row three again pairs chiffre4h with chiffre1b, filled only when trh2 is set.
                If trh2 = 1 Then

                    If operation = 1 Then

                        calculensemble2.chiffre5.Text = chiffre4h
                        calculensemble2.chiffre6.Text = chiffre1b
                        calculensemble2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calculensemble2.chiffre5.Text = chiffre4h
                            calculensemble2.chiffre6.Text = chiffre1b

                        Else
                            calculensemble2.chiffre5.Text = chiffre1b
                            calculensemble2.chiffre6.Text = chiffre4h


                        End If

                        calculensemble2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            calculensemble2.chiffre5.Text = chiffre4h
                            calculensemble2.chiffre6.Text = chiffre1b
                        Else

                            calculensemble2.chiffre5.Text = chiffre1b
                            calculensemble2.chiffre6.Text = chiffre4h
                        End If

                        calculensemble2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calculensemble2.chiffre5.Text = chiffre4h
                            calculensemble2.chiffre6.Text = chiffre1b

                        Else
                            calculensemble2.chiffre5.Text = chiffre1b
                            calculensemble2.chiffre6.Text = chiffre4h


                        End If
                        calculensemble2.signe3.Text = ":"

                    End If

                End If

                ' Rows two and three are blanked here exactly as in the first window when their
                ' neighbour flags are zero.
                If trd2 = 0 Then
                    calculensemble2.chiffre3.Text = "/"
                    calculensemble2.chiffre4.Text = "/"
                    calculensemble2.resultat2.Text = "/"
                    calculensemble2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculensemble2.chiffre5.Text = "/"
                    calculensemble2.chiffre6.Text = "/"
                    calculensemble2.resultat3.Text = "/"
                    calculensemble2.resultat3.Enabled = False
                End If


                If trd2 = 0 And trh2 = 0 Then
                    calculensemble2.total.Text = "/"
                    calculensemble2.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as the first window, keyed on trd2
                ' and trh2.
                If chiffremultiple = 1 Then
                    calculensemble2.m1.Text = nombrechiffre & " x"
                    calculensemble2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calculensemble2.m3.Text = nombrechiffre & " x"
                        calculensemble2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calculensemble2.m5.Text = nombrechiffre & " x"
                        calculensemble2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' Attempt 3 runs only when neither side placement worked. The triangle goes 53 px above a
        ' placed triangle and matches that triangle's top ("h") side against chiffre1b.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Example: anchor at Left 100, Top 300, and triangle at Left 104,
                                ' Top 250: 250 - 300 + 53 = 3 and 104 - 100 = 4, so it snaps to
                                ' Left 100, Top 247.
                                If triangle11_3.Top - ctrl.Top + 53 <= 10 And triangle11_3.Top - ctrl.Top + 53 >= -10 And triangle11_3.Left - ctrl.Left <= 10 And triangle11_3.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snapping puts this triangle's Top exactly 53 above the
                                        ' anchor, the same spacing the bottom-neighbour tests of
                                        ' the other attempts expect.
                                        triangle11_3.Top = ctrl.Top - 53
                                        triangle11_3.Left = ctrl.Left
                                        triangle11_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle11_3.Top = triangle11_2.Top
                                        triangle11_3.Left = triangle11_2.Left

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Left neighbour of the raised triangle: exactly 30 px to the left, right ("d") side
            ' code 2 or 4, number kept in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle11_3.Left - 30 = ctrl2.Left And triangle11_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle11_3.Top = triangle11_2.Top
                                            triangle11_3.Left = triangle11_2.Left
                                            triangle11_3.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If
                        Next

                    Next

                Next
            End If


            ' A placed triangle exactly 30 px to the right, with left-side code 1 or 4, also sets
            ' trd3. The value chiffrage() leaves in chiffreg is stored in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle11_3.Left + 30 = ctrl3.Left And triangle11_3.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle11_3.Top = triangle11_2.Top
                                            triangle11_3.Left = triangle11_2.Left
                                            triangle11_3.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If
                        Next

                    Next

                Next
            End If

            ' Occupancy test for the raised position, with the same refusal path as in the other
            ' attempts.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle11_3.Top = ctrl4.Top And triangle11_3.Left = ctrl4.Left And ctrl4.Name <> "triangle11_3" Then
                                    triangle11_3.Enabled = True
                                    triangle11_3.Top = triangle11_2.Top
                                    triangle11_3.Left = triangle11_2.Left
                                    triangle11_3.Enabled = True
                                    Exit Sub


                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Row one pairs the anchor's top number chiffre2h with this triangle's bottom number
            ' chiffre1b.
            If trg3 = 1 Then
                calculensemble3 = New calculseul()

                calculensemble3.Show()

                If operation = 1 Then

                    calculensemble3.chiffre1.Text = chiffre2h
                    calculensemble3.chiffre2.Text = chiffre1b
                    calculensemble3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then

                        calculensemble3.chiffre1.Text = chiffre2h
                        calculensemble3.chiffre2.Text = chiffre1b

                    Else
                        calculensemble3.chiffre1.Text = chiffre1b
                        calculensemble3.chiffre2.Text = chiffre2h


                    End If

                    calculensemble3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        calculensemble3.chiffre1.Text = chiffre2h
                        calculensemble3.chiffre2.Text = chiffre1b
                    Else

                        calculensemble3.chiffre1.Text = chiffre1b
                        calculensemble3.chiffre2.Text = chiffre2h
                    End If

                    calculensemble3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        calculensemble3.chiffre1.Text = chiffre2h
                        calculensemble3.chiffre2.Text = chiffre1b

                    Else
                        calculensemble3.chiffre1.Text = chiffre1b
                        calculensemble3.chiffre2.Text = chiffre2h


                    End If
                    calculensemble3.signe1.Text = ":"

                End If

                ' Row two pairs chiffre3d with chiffre1g when trd3 is set.
                If trd3 = 1 Then

                    If operation = 1 Then

                        calculensemble3.chiffre3.Text = chiffre3d
                        calculensemble3.chiffre4.Text = chiffre1g
                        calculensemble3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calculensemble3.chiffre3.Text = chiffre3d
                            calculensemble3.chiffre4.Text = chiffre1g

                        Else
                            calculensemble3.chiffre3.Text = chiffre1g
                            calculensemble3.chiffre4.Text = chiffre3d


                        End If

                        calculensemble3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            calculensemble3.chiffre3.Text = chiffre3d
                            calculensemble3.chiffre4.Text = chiffre1g
                        Else

                            calculensemble3.chiffre3.Text = chiffre1g
                            calculensemble3.chiffre4.Text = chiffre3d
                        End If

                        calculensemble3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calculensemble3.chiffre3.Text = chiffre3d
                            calculensemble3.chiffre4.Text = chiffre1g

                        Else
                            calculensemble3.chiffre3.Text = chiffre1g
                            calculensemble3.chiffre4.Text = chiffre3d


                        End If
                        calculensemble3.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        calculensemble3.chiffre5.Text = chiffre4h
                        calculensemble3.chiffre6.Text = chiffre1b
                        calculensemble3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calculensemble3.chiffre5.Text = chiffre4h
                            calculensemble3.chiffre6.Text = chiffre1b

                        Else
                            calculensemble3.chiffre5.Text = chiffre1b
                            calculensemble3.chiffre6.Text = chiffre4h


                        End If

                        calculensemble3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            calculensemble3.chiffre5.Text = chiffre4h
                            calculensemble3.chiffre6.Text = chiffre1b
                        Else

                            calculensemble3.chiffre5.Text = chiffre1b
                            calculensemble3.chiffre6.Text = chiffre4h
                        End If

                        calculensemble3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calculensemble3.chiffre5.Text = chiffre4h
                            calculensemble3.chiffre6.Text = chiffre1b

                        Else
                            calculensemble3.chiffre5.Text = chiffre1b
                            calculensemble3.chiffre6.Text = chiffre4h


                        End If
                        calculensemble3.signe3.Text = ":"

                    End If

                End If

                ' Unmatched rows are blanked and disabled as in the other windows.
                If trd3 = 0 Then
                    calculensemble3.chiffre3.Text = "/"
                    calculensemble3.chiffre4.Text = "/"
                    calculensemble3.resultat2.Text = "/"
                    calculensemble3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculensemble3.chiffre5.Text = "/"
                    calculensemble3.chiffre6.Text = "/"
                    calculensemble3.resultat3.Text = "/"
                    calculensemble3.resultat3.Enabled = False
                End If


                If trd3 = 0 And trh3 = 0 Then
                    calculensemble3.total.Text = "/"
                    calculensemble3.total.Enabled = False
                End If

                ' Multiplier labels as in the other windows, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculensemble3.m1.Text = nombrechiffre & " x"
                    calculensemble3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculensemble3.m3.Text = nombrechiffre & " x"
                        calculensemble3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calculensemble3.m5.Text = nombrechiffre & " x"
                        calculensemble3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' Any successful anchor counts one more placed triangle, shown in compteur. Refused drops
        ' exited earlier and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' Nothing anchored in any attempt, so the triangle returns to triangle11_2's position. It
        ' was never disabled on this path, so it stays movable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle11_3.Top = triangle11_2.Top
            triangle11_3.Left = triangle11_2.Left
        End If
    End Sub

End Class
