' Handles the release of the draggable piece triangle44_3 on Panel1. A right release swaps it for
' triangle44_4; any other release tries to snap it beside a piece already placed and checks its
' edge values against that piece and its neighbours. Three placement attempts run in a fixed
' order, each only if the earlier ones did not snap: anchor on the left (trg1), anchor on the
' right (trg2), anchor below (trg3). Any rejection sends the piece to triangle44_2's position and
' ends the handler. Success opens a calculseul form filled with the number pairs and raises the
' counter.
Option Strict Off
Option Explicit On
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Option Strict Off lets the Object-typed loop variables use late binding (ctrl.Name,
    ''' ctrl.Top, ctrl.Enabled). It also lets numbers be written straight into Text properties. The
    ''' loop variables and every tr*, chiffre* and couleur* value are not declared in this method,
    ''' so with Option Explicit On they must be declared outside it, and their values persist
    ''' between releases.
    ''' </summary>
    Private Sub triangle44_3_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_3.MouseUpEvent
        ' calculcase serves the first two placement attempts and calculcase3 serves only the
        ' attempt that anchors the piece below another one. Each form is created only after a snap
        ' has passed every neighbour check and the overlap check.
        Dim calculcase As calculseul
        Dim calculcase3 As calculseul

        ' The right button swaps the shown piece for triangle44_4; the placement checks below do not
        ' run after a right release.
        If eventArgs.button = 2 Then
            triangle44_3.Visible = False
            triangle44_4.Visible = True
            ' BringToFront puts triangle44_4 above any overlapping control. Nothing here copies
            ' triangle44_3's coordinates, so triangle44_4 appears wherever it already was.
            triangle44_4.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears the drag flag. A release with some other button value
        ' (neither 1 nor 2) still runs all the placement checks below without clearing it.
        If eventArgs.button = 1 Then

            _mouseDown = False
        End If

        ' Each attempt n from 1 to 3 has its own flags. trg n marks that the piece snapped to an
        ' anchor, trd n that a side neighbour was found after the snap, and trh n that a neighbour
        ' 53 px lower was found. All are cleared first so flags from an earlier release never leak
        ' into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are triangle44_3's own three edge values. The offsets in the scans show how they
        ' are paired: chiffre1g with the piece 30 px to its left, chiffre1d with the piece 30 px
        ' to its right, and chiffre1b with the piece 53 px below.
        chiffre1g = 6
        chiffre1d = 2
        chiffre1b = 3

        ' tableau gauche situé en haut à droite :  TRIANGLE 1-2  CROISSANT
        For a = 1 To 61 Step 1
            ' Candidate anchors are named triangle<a>_<b>, with a from 1 to 61 and b in 2, 4, 6.
            ' Each of those 183 names is compared against every control in Panel1, and a name with
            ' no matching control is simply skipped.
            For b = 2 To 6 Step 2
                triangle = "triangle" & CStr(a) & "_" & CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A disabled control counts as already placed. It is used as an anchor
                        ' only if its Top is above socle1's top by more than one piece height
                        ' (triangle1_1.Height), so pieces at or near socle1 never serve as
                        ' anchors.
                        If (ctrl.Enabled = False) And (ctrl.Top < (socle1.Top - triangle1_1.Height)) Then
                            ' Mid from position 9 drops the 8-character prefix "triangle", so for
                            ' triangle12_4 couleur1 becomes "coul12_4d". couleur is read right
                            ' after couleur_triangle runs with that name. It is computed for every
                            ' placed candidate, before the distance test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The piece must lie within 10 px both ways of the point 30 px right
                            ' of the candidate, at the candidate's Top. Example: candidate at Left
                            ' 100, Top 200; piece released at Left 135, Top 195. Then 135 − 130 =
                            ' 5 and 195 − 200 = −5, both inside the zone, so the piece snaps to
                            ' Left 130, Top 200.
                            If (triangle44_3.Top - ctrl.Top <= 10) And (triangle44_3.Top - ctrl.Top >= -10) And (triangle44_3.Left - (ctrl.Left + 30) <= 10) And (triangle44_3.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only colour 1 or 4 on the candidate's d-suffixed name is
                                ' accepted. Any other value rejects the whole drop at once, even
                                ' if a later candidate would have matched.
                                If couleur = 1 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffrage runs on the name stored in chiffre, and its result
                                    ' is read from chiffred. That result is kept as chiffre2d, the
                                    ' anchor value for row one of the form.
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' The scan keeps going after a snap, so later candidates are
                                    ' tested against the snapped position. A second match would
                                    ' snap again and overwrite chiffre2d, and a match with a
                                    ' refused colour would reject the drop.
                                    triangle44_3.Top = ctrl.Top
                                    triangle44_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' test the scans apply to every other piece.
                                    triangle44_3.Enabled = False
                                    trg1 = 1

                                Else
                                    ' On rejection the piece jumps to triangle44_2's position. It
                                    ' was not disabled on this path, so Enabled is left untouched,
                                    ' and neither the counter nor any form changes.
                                    triangle44_3.Top = triangle44_2.Top
                                    triangle44_3.Left = triangle44_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        If trg1 = 1 Then
            ' Once snapped, the piece is checked for a placed neighbour exactly 30 px to its right
            ' at the same Top. Exact equality works because the snap copied whole coordinates from
            ' the anchor. This scan has no socle1 height limit.
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' For this neighbour the g-suffixed colour and value are used. All
                                ' four colour codes 1 to 4 pass; anything else rejects the drop.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                If (triangle44_3.Left + 30) = ctrl2.Left And triangle44_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' The neighbour's value is stored for row two, where it is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection after a snap must also re-enable the piece,
                                        ' because the snap disabled it. Without this step the
                                        ' piece would sit at triangle44_2's position still marked
                                        ' as placed.
                                        triangle44_3.Top = triangle44_2.Top
                                        triangle44_3.Left = triangle44_2.Left
                                        triangle44_3.Enabled = True

                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next ctrl2
                Next d
            Next c
        End If

        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()
                                ' The neighbour below must have a Top exactly 53 px greater at the
                                ' same Left. Its h colour must be 2 or 4, and its h value becomes
                                ' chiffre4h for row three, paired with chiffre1b.
                                If (triangle44_3.Top + 53) = ctrl3.Top And triangle44_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()

                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle44_3.Top = triangle44_2.Top
                                        triangle44_3.Left = triangle44_2.Left
                                        triangle44_3.Enabled = True

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next ctrl3
                Next g
            Next f
        End If


        For h = 1 To 61 Step 1
            ' This overlap check looks at placed pieces with odd suffixes 1, 3 and 5 that sit at
            ' exactly the piece's Top and Left. It runs even when trg1 is 0. The name test
            ' excludes triangle44_3 itself, which also has an odd suffix and is disabled after a
            ' snap.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' Because the check needs exact equality, it only catches an
                            ' odd-numbered piece whose coordinates match the snapped or released
                            ' position exactly.
                            If (triangle44_3.Top = ctrl4.Top) And (triangle44_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle44_3") Then
                                triangle44_3.Enabled = True
                                triangle44_3.Top = triangle44_2.Top
                                triangle44_3.Left = triangle44_2.Left
                                triangle44_3.Enabled = True

                                ' Leaving here also skips creating the form and raising the
                                ' counter, so an overlapping drop never opens a calculation.
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4

            Next i
        Next h

        If trg1 = 1 Then

            ' A new calculseul form is created and shown on each successful snap. Earlier forms
            ' are not closed by this handler, and the fields are filled after Show.
            calculcase = New calculseul()
            calculcase.Show()

            ' operation selects the sign. For 1 the anchor value comes first. For 2 and 4 the
            ' larger value goes first; for example, chiffre2d 4 against chiffre1g 6 shows 6 and 4.
            ' For 3 the order is random.
            If operation = 1 Then
                calculcase.chiffre1.Text = chiffre2d
                calculcase.chiffre2.Text = chiffre1g
                calculcase.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' When the two values are equal, the else branch puts the piece's own value first.
                ' The operands shown are the same either way.
                If chiffre2d > chiffre1g Then
                    calculcase.chiffre1.Text = chiffre2d
                    calculcase.chiffre2.Text = chiffre1g

                Else
                    calculcase.chiffre1.Text = chiffre1g
                    calculcase.chiffre2.Text = chiffre2d
                End If
                calculcase.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int gives 1
                ' or 2, each about half the time. A result of 1 keeps the anchor value first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculcase.chiffre1.Text = chiffre2d
                    calculcase.chiffre2.Text = chiffre1g
                Else
                    calculcase.chiffre1.Text = chiffre1g
                    calculcase.chiffre2.Text = chiffre2d
                End If
                calculcase.signe1.Text = "x"

            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    calculcase.chiffre1.Text = chiffre2d
                    calculcase.chiffre2.Text = chiffre1g
                Else
                    calculcase.chiffre1.Text = chiffre1g
                    calculcase.chiffre2.Text = chiffre2d
                End If
                ' Division uses the same larger-first ordering as subtraction, so the dividend
                ' shown is never smaller than the divisor.
                calculcase.signe1.Text = ":"

            End If

            ' Row two is filled only when a right-hand neighbour was found. It pairs chiffre3g
            ' with chiffre1d under the same ordering rules as row one.
            If trd1 = 1 Then

                If operation = 1 Then

                    calculcase.chiffre3.Text = chiffre3g
                    calculcase.chiffre4.Text = chiffre1d
                    calculcase.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculcase.chiffre3.Text = chiffre3g
                        calculcase.chiffre4.Text = chiffre1d

                    Else
                        calculcase.chiffre3.Text = chiffre1d
                        calculcase.chiffre4.Text = chiffre3g
                    End If
                    calculcase.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculcase.chiffre3.Text = chiffre3g
                        calculcase.chiffre4.Text = chiffre1d
                    Else
                        calculcase.chiffre3.Text = chiffre1d
                        calculcase.chiffre4.Text = chiffre3g
                    End If
                    calculcase.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculcase.chiffre3.Text = chiffre3g
                        calculcase.chiffre4.Text = chiffre1d
                    Else
                        calculcase.chiffre3.Text = chiffre1d
                        calculcase.chiffre4.Text = chiffre3g
                    End If
                    calculcase.signe2.Text = ":"

                End If
            End If

            ' Row three pairs the lower neighbour's chiffre4h with chiffre1b, again ordered by
            ' operation.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculcase.chiffre5.Text = chiffre4h
                    calculcase.chiffre6.Text = chiffre1b

                    calculcase.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calculcase.chiffre5.Text = chiffre4h
                        calculcase.chiffre6.Text = chiffre1b
                    Else
                        calculcase.chiffre5.Text = chiffre1b
                        calculcase.chiffre6.Text = chiffre4h
                    End If
                    calculcase.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculcase.chiffre5.Text = chiffre4h
                        calculcase.chiffre6.Text = chiffre1b
                    Else
                        calculcase.chiffre5.Text = chiffre1b
                        calculcase.chiffre6.Text = chiffre4h
                    End If
                    calculcase.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calculcase.chiffre5.Text = chiffre4h
                        calculcase.chiffre6.Text = chiffre1b
                    Else
                        calculcase.chiffre5.Text = chiffre1b
                        calculcase.chiffre6.Text = chiffre4h
                    End If
                    calculcase.signe3.Text = ":"

                End If
            End If
            ' A row without a neighbour shows "/" in both operands and in its result, and the
            ' result field is disabled so it cannot be filled in. signe2 keeps whatever text the
            ' form starts with.
            If trd1 = 0 Then
                calculcase.chiffre3.Text = "/"
                calculcase.chiffre4.Text = "/"
                calculcase.resultat2.Text = "/"
                calculcase.resultat2.Enabled = False

            End If

            ' Row three is blanked the same way whenever no neighbour 53 px below was found.
            If trh1 = 0 Then
                calculcase.chiffre5.Text = "/"
                calculcase.chiffre6.Text = "/"
                calculcase.resultat3.Text = "/"
                calculcase.resultat3.Enabled = False
            End If

            ' The total is blanked only when both extra rows are missing. If at least one extra
            ' row exists, the total stays available.
            If trd1 = 0 And trh1 = 0 Then
                calculcase.total.Text = "/"
                calculcase.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand that is shown has its matching m label set
            ' to nombrechiffre followed by " x". Labels for missing rows keep their original text.
            If chiffremultiple = 1 Then
                calculcase.m1.Text = (nombrechiffre) & " x"
                calculcase.m2.Text = (nombrechiffre) & " x"
                If trd1 = 1 Then
                    calculcase.m3.Text = (nombrechiffre) & " x"
                    calculcase.m4.Text = (nombrechiffre) & " x"
                End If
                If trh1 = 1 Then
                    calculcase.m5.Text = (nombrechiffre) & " x"
                    calculcase.m6.Text = (nombrechiffre) & " x"
                End If
            End If

        End If


        ' tableau gauche situé en haut à droite :  TRIANGLE 1-2  CROISSANT
        If trg1 = 0 Then
            ' The second attempt runs only when the first did not snap. The piece is matched
            ' against the point 30 px left of a placed candidate, using the candidate's g-suffixed
            ' colour and value. Example: candidate at Left 100, Top 200; piece at Left 65, Top
            ' 204. That gives 65 − 70 = −5 and 4, so the piece snaps to Left 70, Top 200.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If (ctrl.Enabled = False) And (ctrl.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle44_3.Top - ctrl.Top <= 10) And (triangle44_3.Top - ctrl.Top >= -10) And (triangle44_3.Left - (ctrl.Left - 30) <= 10) And (triangle44_3.Left - (ctrl.Left - 30) >= -10) Then
                                    ' Any of the colour codes 1 to 4 on the anchor's g side is
                                    ' accepted here; other values reject the drop without
                                    ' snapping.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the anchor's value for row one, paired
                                        ' with chiffre1d. gauche is set to 1 only on this path and
                                        ' is never cleared in this method.
                                        chiffre2g = chiffreg
                                        triangle44_3.Top = ctrl.Top
                                        triangle44_3.Left = ctrl.Left - 30
                                        triangle44_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' As in the first attempt, a refused anchor colour sends
                                        ' the piece back without changing Enabled, because it was
                                        ' never disabled.
                                        triangle44_3.Top = triangle44_2.Top
                                        triangle44_3.Left = triangle44_2.Left

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    ' The neighbour 30 px to the left at the same Top must show
                                    ' colour 1 or 4 on its d side. Its value becomes chiffre3d for
                                    ' row two, paired with chiffre1g.
                                    If (triangle44_3.Left - 30) = ctrl2.Left And triangle44_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' The piece was disabled by the snap above, so it is
                                            ' re-enabled before returning to triangle44_2's
                                            ' position.
                                            triangle44_3.Top = triangle44_2.Top
                                            triangle44_3.Left = triangle44_2.Left
                                            triangle44_3.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next ctrl2
                    Next d
                Next c
            End If

            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()
                                    ' The neighbour 53 px below is checked as in the first
                                    ' attempt, but the result sets trh2 and still writes
                                    ' chiffre4h.
                                    If (triangle44_3.Top + 53) = ctrl3.Top And triangle44_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle44_3.Top = triangle44_2.Top
                                            triangle44_3.Left = triangle44_2.Left
                                            triangle44_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next ctrl3
                    Next g
                Next f
            End If

            ' The overlap check repeats after the neighbour scans and before any form is created.
            ' An exact overlap with a placed odd-numbered piece cancels the drop.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If (triangle44_3.Top = ctrl4.Top) And (triangle44_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle44_3") Then
                                    triangle44_3.Enabled = True
                                    triangle44_3.Top = triangle44_2.Top
                                    triangle44_3.Left = triangle44_2.Left
                                    triangle44_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4

                Next i
            Next h

            'calculs

            If trg2 = 1 Then
                ' A separate calculseul form is created for this attempt. Row one pairs chiffre2g
                ' with chiffre1d, using the same per-operation ordering as the first attempt.
                calculcase = New calculseul()
                calculcase.Show()

                If operation = 1 Then
                    calculcase.chiffre1.Text = chiffre2g
                    calculcase.chiffre2.Text = chiffre1d
                    calculcase.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Example for subtraction: chiffre2g 5 against chiffre1d 2 shows 5 then 2.
                    ' chiffre2g 1 against 2 swaps them, so the form shows 2 then 1.
                    If chiffre2g > chiffre1d Then
                        calculcase.chiffre1.Text = chiffre2g
                        calculcase.chiffre2.Text = chiffre1d

                    Else
                        calculcase.chiffre1.Text = chiffre1d
                        calculcase.chiffre2.Text = chiffre2g
                    End If
                    calculcase.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculcase.chiffre1.Text = chiffre2g
                        calculcase.chiffre2.Text = chiffre1d
                    Else
                        calculcase.chiffre1.Text = chiffre1d
                        calculcase.chiffre2.Text = chiffre2g
                    End If
                    calculcase.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calculcase.chiffre1.Text = chiffre2g
                        calculcase.chiffre2.Text = chiffre1d
                    Else
                        calculcase.chiffre1.Text = chiffre1d
                        calculcase.chiffre2.Text = chiffre2g
                    End If
                    calculcase.signe1.Text = ":"

                End If


                ' Row two pairs the left neighbour's chiffre3d with the piece's chiffre1g.
                If trd2 = 1 Then


                    If operation = 1 Then

                        calculcase.chiffre3.Text = chiffre3d
                        calculcase.chiffre4.Text = chiffre1g
                        calculcase.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculcase.chiffre3.Text = chiffre3d
                            calculcase.chiffre4.Text = chiffre1g


                        Else
                            calculcase.chiffre3.Text = chiffre1g
                            calculcase.chiffre4.Text = chiffre3d

                        End If
                        calculcase.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculcase.chiffre3.Text = chiffre3d
                            calculcase.chiffre4.Text = chiffre1g
                        Else
                            calculcase.chiffre3.Text = chiffre1g
                            calculcase.chiffre4.Text = chiffre3d
                        End If
                        calculcase.signe2.Text = "x"

                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                            calculcase.chiffre3.Text = chiffre3d
                            calculcase.chiffre4.Text = chiffre1g
                        Else
                            calculcase.chiffre3.Text = chiffre1g
                            calculcase.chiffre4.Text = chiffre3d
                        End If
                        calculcase.signe2.Text = ":"

                    End If
                End If

                ' Row three uses chiffre4h and chiffre1b, the same pair the first attempt uses.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calculcase.chiffre5.Text = chiffre4h
                        calculcase.chiffre6.Text = chiffre1b

                        calculcase.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculcase.chiffre5.Text = chiffre4h
                            calculcase.chiffre6.Text = chiffre1b
                        Else
                            calculcase.chiffre5.Text = chiffre1b
                            calculcase.chiffre6.Text = chiffre4h
                        End If
                        calculcase.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculcase.chiffre5.Text = chiffre4h
                            calculcase.chiffre6.Text = chiffre1b
                        Else
                            calculcase.chiffre5.Text = chiffre1b
                            calculcase.chiffre6.Text = chiffre4h
                        End If
                        calculcase.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculcase.chiffre5.Text = chiffre4h
                            calculcase.chiffre6.Text = chiffre1b
                        Else
                            calculcase.chiffre5.Text = chiffre1b
                            calculcase.chiffre6.Text = chiffre4h
                        End If
                        calculcase.signe3.Text = ":"

                    End If
                End If


                ' Rows are blanked and their results disabled from trd2 and trh2, following the
                ' same rules as after the first attempt.
                If trd2 = 0 Then
                    calculcase.chiffre3.Text = "/"
                    calculcase.chiffre4.Text = "/"
                    calculcase.resultat2.Text = "/"
                    calculcase.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    calculcase.chiffre5.Text = "/"
                    calculcase.chiffre6.Text = "/"
                    calculcase.resultat3.Text = "/"
                    calculcase.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculcase.total.Text = "/"
                    calculcase.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as in the first attempt: rows two and
                ' three get labels only when their flags are set.
                If chiffremultiple = 1 Then
                    calculcase.m1.Text = (nombrechiffre) & " x"
                    calculcase.m2.Text = (nombrechiffre) & " x"
                    If trd2 = 1 Then
                        calculcase.m3.Text = (nombrechiffre) & " x"
                        calculcase.m4.Text = (nombrechiffre) & " x"
                    End If
                    If trh2 = 1 Then
                        calculcase.m5.Text = (nombrechiffre) & " x"
                        calculcase.m6.Text = (nombrechiffre) & " x"
                    End If
                End If
            End If


        End If
        ' tableau gauche situé en haut à droite :  TRIANGLE 1-2  CROISSANT
        If trg1 = 0 And trg2 = 0 Then
            ' The third attempt runs only when neither side snap happened. The piece must lie
            ' within 10 px of the point 53 px above a placed candidate at the same Left, and the
            ' candidate's h colour must be 2 or 4. Example: candidate at Left 100, Top 300; piece
            ' at Left 95, Top 250. That gives 250 − 300 + 53 = 3 and −5, so the piece snaps to Top
            ' 247, Left 100.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If (ctrl.Enabled = False) And (ctrl.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()
                                If (triangle44_3.Top - ctrl.Top + 53 <= 10) And (triangle44_3.Top - ctrl.Top + 53 >= -10) And (triangle44_3.Left - ctrl.Left <= 10) And (triangle44_3.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is row one's anchor value, paired with
                                        ' chiffre1b, since the anchor sits below the piece.
                                        chiffre2h = chiffreh
                                        triangle44_3.Top = ctrl.Top - 53
                                        triangle44_3.Left = ctrl.Left
                                        triangle44_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A refused colour on the lower anchor returns the piece
                                        ' without touching Enabled, as in the other attempts.
                                        triangle44_3.Top = triangle44_2.Top
                                        triangle44_3.Left = triangle44_2.Left

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' The neighbour 30 px to the left must show colour 1 or 4 on
                                    ' its d side. Its value goes into chiffre3d for row two.
                                    If (triangle44_3.Left - 30) = ctrl2.Left And triangle44_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle44_3.Top = triangle44_2.Top
                                            triangle44_3.Left = triangle44_2.Left
                                            triangle44_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next ctrl2
                    Next d
                Next c
            End If
            If trg3 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' A neighbour 30 px to the right is also checked. Its g colour
                                    ' must be 1 to 4, or the whole drop is rejected and the piece
                                    ' is re-enabled.
                                    If (triangle44_3.Left + 30) = ctrl3.Left And triangle44_3.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle44_3.Top = triangle44_2.Top
                                            triangle44_3.Left = triangle44_2.Left
                                            triangle44_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next ctrl3
                    Next g
                Next f
            End If
            ' The overlap check is repeated for this attempt. It must come before calculcase3 is
            ' created so that a rejected drop opens no form.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If (triangle44_3.Top = ctrl4.Top) And (triangle44_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle44_3") Then
                                    triangle44_3.Enabled = True
                                    triangle44_3.Top = triangle44_2.Top
                                    triangle44_3.Left = triangle44_2.Left
                                    triangle44_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4

                Next i
            Next h

            ' calculcase3 receives the pairs for a piece anchored above another one.
            If trg3 = 1 Then
                calculcase3 = New calculseul()
                calculcase3.Show()

                ' Row one pairs chiffre2h with chiffre1b, using the same per-operation ordering as
                ' the other attempts.
                If operation = 1 Then
                    calculcase3.chiffre1.Text = chiffre2h
                    calculcase3.chiffre2.Text = chiffre1b
                    calculcase3.signe1.Text = "+"

                ElseIf operation = 2 Then


                    If chiffre2h > chiffre1b Then
                        calculcase3.chiffre1.Text = chiffre2h
                        calculcase3.chiffre2.Text = chiffre1b

                    Else
                        calculcase3.chiffre1.Text = chiffre1b
                        calculcase3.chiffre2.Text = chiffre2h

                    End If
                    calculcase3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculcase3.chiffre1.Text = chiffre2h
                        calculcase3.chiffre2.Text = chiffre1b
                    Else
                        calculcase3.chiffre1.Text = chiffre1b
                        calculcase3.chiffre2.Text = chiffre2h
                    End If
                    calculcase3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calculcase3.chiffre1.Text = chiffre2h
                        calculcase3.chiffre2.Text = chiffre1b
                    Else
                        calculcase3.chiffre1.Text = chiffre1b
                        calculcase3.chiffre2.Text = chiffre2h
                    End If
                    calculcase3.signe1.Text = ":"

                End If

                ' Row two pairs chiffre3d with chiffre1g.
                If trd3 = 1 Then

                    If operation = 1 Then

                        calculcase3.chiffre3.Text = chiffre3d
                        calculcase3.chiffre4.Text = chiffre1g
                        calculcase3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculcase3.chiffre3.Text = chiffre3d
                            calculcase3.chiffre4.Text = chiffre1g

                        Else
                            calculcase3.chiffre3.Text = chiffre1g
                            calculcase3.chiffre4.Text = chiffre3d

                        End If
                        calculcase3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculcase3.chiffre3.Text = chiffre3d
                            calculcase3.chiffre4.Text = chiffre1g
                        Else
                            calculcase3.chiffre3.Text = chiffre1g
                            calculcase3.chiffre4.Text = chiffre3d
                        End If
                        calculcase3.signe2.Text = "x"

                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                            calculcase3.chiffre3.Text = chiffre3d
                            calculcase3.chiffre4.Text = chiffre1g
                        Else
                            calculcase3.chiffre3.Text = chiffre1g
                            calculcase3.chiffre4.Text = chiffre3d
                        End If
                        calculcase3.signe2.Text = ":"

                    End If
                End If
                ' trh3 is cleared at the start and is not set to 1 anywhere in this method. As a
                ' result, this block does not fill anything, and row three of calculcase3 is
                ' blanked below.
                If trh3 = 1 Then
                    If operation = 1 Then

                        calculcase3.chiffre5.Text = chiffre4h
                        calculcase3.chiffre6.Text = chiffre1b
                        calculcase3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculcase3.chiffre5.Text = chiffre4h
                            calculcase3.chiffre6.Text = chiffre1b

                        Else
                            calculcase3.chiffre5.Text = chiffre1b
                            calculcase3.chiffre6.Text = chiffre4h

                        End If
                        calculcase3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculcase3.chiffre5.Text = chiffre4h
                            calculcase3.chiffre6.Text = chiffre1b
                        Else
                            calculcase3.chiffre5.Text = chiffre1b
                            calculcase3.chiffre6.Text = chiffre4h
                        End If
                        calculcase3.signe3.Text = "x"

                    ElseIf operation = 4 Then


                        If chiffre4h > chiffre1b Then
                            calculcase3.chiffre5.Text = chiffre4h
                            calculcase3.chiffre6.Text = chiffre1b
                        Else
                            calculcase3.chiffre5.Text = chiffre1b
                            calculcase3.chiffre6.Text = chiffre4h
                        End If
                        calculcase3.signe3.Text = ":"

                    End If
                End If
                ' Missing rows of calculcase3 are blanked and disabled, just as on the other two
                ' forms.
                If trd3 = 0 Then
                    calculcase3.chiffre3.Text = "/"
                    calculcase3.chiffre4.Text = "/"
                    calculcase3.resultat2.Text = "/"
                    calculcase3.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    calculcase3.chiffre5.Text = "/"
                    calculcase3.chiffre6.Text = "/"
                    calculcase3.resultat3.Text = "/"
                    calculcase3.resultat3.Enabled = False
                End If

                ' Because trh3 stays 0 here, the total is blanked exactly when trd3 is also 0.
                If trd3 = 0 And trh3 = 0 Then
                    calculcase3.total.Text = "/"
                    calculcase3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculcase3.m1.Text = (nombrechiffre) & " x"
                    calculcase3.m2.Text = (nombrechiffre) & " x"
                    If trd3 = 1 Then
                        calculcase3.m3.Text = (nombrechiffre) & " x"
                        calculcase3.m4.Text = (nombrechiffre) & " x"
                    End If
                    If trh3 = 1 Then
                        calculcase3.m5.Text = (nombrechiffre) & " x"
                        calculcase3.m6.Text = (nombrechiffre) & " x"
                    End If
                End If

            End If
        End If
        ' The counter rises by one for each release that snapped and passed every check.
        ' Rejections exit earlier, so they never reach this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' compteur shows the new count; the number is written into Text through implicit
            ' conversion.
            compteur.Text = compteurtriangle
        End If
        ' No attempt snapped, so the piece returns to triangle44_2's position. It was never
        ' disabled on this path and remains movable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle44_3.Top = triangle44_2.Top
            triangle44_3.Left = triangle44_2.Left

        End If

    End Sub


End Class
