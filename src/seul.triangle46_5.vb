' Handles the mouse release on one triangle tile of the form's puzzle panel. A right click swaps
' the tile for triangle46_6. A left release decides whether the drop spot is accepted, trying
' three placements in a fixed order: to the right of a placed tile, then to its left, then one row
' above it. Each placement needs the colour codes read through couleur_triangle to fit and takes
' edge numbers through chiffrage, with form-level fields carrying names and results between these
' calls. An accepted placement with no placed odd-suffixed tile on the same spot opens a
' calculseul window filled with up to three operand pairs for the chosen operation, and the
' placed-tile counter grows. Any rejected drop moves the tile back onto triangle46_2's position.
Imports System.Media
Imports System.Math
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices

Partial Public Class seul : Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The tile's Top and Left at the moment of release are the drop position this handler judges.
    ''' An accepted drop leaves the tile disabled at snapped coordinates. A rejected one moves it
    ''' onto triangle46_2's position and ends the handler early.
    ''' </summary>
    Private Sub triangle46_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_5.MouseUpEvent

        ' There is one window variable per placement direction, and only the one for the placement
        ' that succeeds is created. None is kept once the handler returns.
        Dim calcul45 As calculseul
        Dim calcul46 As calculseul
        Dim calcul47 As calculseul

        ' A right click swaps this tile for triangle46_6 and brings that one to the front. The rest
        ' of the handler does not run for triangle46_5 afterwards.
        If e.button = 2 Then
            triangle46_5.Visible = False
            triangle46_6.Visible = True
            triangle46_6.BringToFront()
            Exit Sub
        End If

        ' _mouseDown is cleared only for button value 1. Any other button that is not a right
        ' click falls through to the placement logic without touching it.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The tr* flags are form-level, so they are zeroed before every drop. trg1, trg2 and trg3
        ' mark which placement snapped (right of, left of, above a placed tile). The trd* and trh*
        ' flags mark whether a side or vertical neighbour was also found for that placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the tile's own edge numbers, used as its operand in each calculation row.
        ' chiffre1g pairs with a tile it sits to the right of, chiffre1d with a tile on its right,
        ' and chiffre1b with a tile above or below it.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1b = 2

        ' First attempt: look for a disabled, already placed tile named triangleA_2, _4 or _6 for
        ' A from 1 to 61. That tile's right-hand slot must lie within 10 pixels of this tile. Each
        ' name is matched by scanning all of Panel1's controls, so only tiles on that panel count.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                ' A name with no matching control finds nothing and costs only a scan. For
                ' example, a = 12 and b = 4 give "triangle12_4".
                triangle = ("triangle" & a & "_" & b)

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Anchors must sit above socle1 by at least one tile height. With
                        ' socle1.Top = 600 and triangle1_1.Height = 53, an anchor's Top must be
                        ' under 547. The neighbour searches further down do not apply this limit.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the eight-letter "triangle" prefix, so
                            ' "triangle46_2" yields "46_2" and couleur1 becomes "coul46_2d".
                            ' couleur is tested right after couleur_triangle, so couleur1 has to
                            ' be assigned before the call.
                            couleur1 = ("coul" & Mid(triangle, 9, 12) & "d")
                            couleur_triangle()
                            ' The drop point is compared to (ctrl.Top, ctrl.Left + 30) with a
                            ' tolerance of ±10 on each axis. Example: an anchor at Top 95, Left
                            ' 210 gives a target Left of 240. A drop at Top 100, Left 245 is off
                            ' by 5 and 5, so it matches.
                            If (triangle46_5.Top - ctrl.Top <= 10 And triangle46_5.Top - ctrl.Top >= -10) And (triangle46_5.Left - (ctrl.Left + 30) <= 10 And triangle46_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only colour codes 2 or 4 on the anchor's "d" side accept this
                                ' tile. Any other code rejects the drop at once, even if a later
                                ' anchor in the scan would have fitted.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffred is read right after chiffrage and saved in
                                    ' chiffre2d, the anchor's number in the first calculation row.
                                    ' Later chiffrage calls in this handler therefore do not
                                    ' affect it.
                                    chiffre = ("coul" & Mid(triangle, 9, 12) & "d")
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping copies exact coordinates, Top 95 and Left 240 in
                                    ' the example above. The neighbour and overlap checks below
                                    ' compare with = and rely on this.
                                    triangle46_5.Top = ctrl.Top
                                    triangle46_5.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, the same Enabled = False
                                    ' state these searches use to recognise placed tiles.
                                    triangle46_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the tile back to triangle46_2's
                                    ' position and ends the handler. No window opens and the
                                    ' counter is not increased.
                                    triangle46_5.Top = triangle46_2.Top
                                    triangle46_5.Left = triangle46_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next b

        Next a

        ' After snapping right of an anchor, look for a placed even tile exactly 30 pixels further
        ' right on the same Top. No tolerance is needed because the tile now sits on snapped
        ' coordinates.
        If trg1 = 1 Then
            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = ("triangle" & c & "_" & d)

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle2, 9, 12) & "g")
                                couleur_triangle()
                                If (triangle46_5.Left + 30) = ctrl2.Left And triangle46_5.Top = ctrl2.Top Then
                                    ' The neighbour's "g" colour must be 1 or 4. Its number
                                    ' becomes chiffre3g, which pairs with chiffre1d in the second
                                    ' row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle2, 9, 12) & "g")
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection after the snap must also re-enable the tile,
                                        ' because the snap disabled it. Without this it would
                                        ' remain marked as placed at triangle46_2's spot.
                                        triangle46_5.Top = triangle46_2.Top
                                        triangle46_5.Left = triangle46_2.Left
                                        triangle46_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next d
            Next c
        End If

        ' Also look for a placed even tile exactly below. Any colour code from 1 to 4 on its "h"
        ' side is accepted, and its number becomes chiffre4h for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = ("triangle" & f & "_" & g)

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                couleur_triangle()
                                ' Example: a tile snapped to Top 95 expects this neighbour at Top
                                ' 148 with the same Left.
                                If (triangle46_5.Top + 53) = ctrl3.Top And triangle46_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle3, 9, 12) & "h")
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle46_5.Top = triangle46_2.Top
                                        triangle46_5.Left = triangle46_2.Left
                                        triangle46_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next g
            Next f
        End If

        ' Overlap guard: a placed odd-suffixed tile (triangleH_1, _3 or _5) at exactly the same
        ' Top and Left means the spot is taken, so the drop is undone. This tile is excluded by
        ' name because it is odd-suffixed itself and was just disabled by the snap.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = ("triangle" & h & "_" & i)

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            If (triangle46_5.Top = ctrl4.Top And triangle46_5.Left = ctrl4.Left) And ctrl4.Name <> "triangle46_5" Then
                                triangle46_5.Enabled = True
                                triangle46_5.Top = triangle46_2.Top
                                triangle46_5.Left = triangle46_2.Left
                                triangle46_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next i
        Next h


        ' A successful right-of-anchor placement opens a new calculseul window. Timer2 is enabled
        ' and valide is set to "1" each time a window opens.
        If trg1 = 1 Then

            calcul45 = New calculseul()

            calcul45.Show()

            Timer2.Enabled = True
            valide.Text = "1"


            ' operation selects the exercise: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division, shown with ":". Each row pairs a neighbour's number with this tile's
            ' matching edge number.
            If operation = 1 Then
                calcul45.chiffre1.Text = chiffre2d
                calcul45.chiffre2.Text = chiffre1g
                calcul45.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. Example: chiffre2d = 4 and chiffre1g =
                ' 6 make 4 > 6 false, so the row reads 6 - 4. On a tie the Else branch puts
                ' chiffre1g first, which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    calcul45.chiffre1.Text = chiffre2d
                    calcul45.chiffre2.Text = chiffre1g
                Else
                    calcul45.chiffre1.Text = chiffre1g
                    calcul45.chiffre2.Text = chiffre2d
                End If
                calcul45.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For Rnd = 0.7 the result is Int(2.4) = 2, which shows this tile's number
                ' first. Randomize reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calcul45.chiffre1.Text = chiffre2d
                    calcul45.chiffre2.Text = chiffre1g
                Else
                    calcul45.chiffre1.Text = chiffre1g
                    calcul45.chiffre2.Text = chiffre2d

                End If
                calcul45.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first comparison as subtraction; only the sign
                ' differs.
                If chiffre2d > chiffre1g Then
                    calcul45.chiffre1.Text = chiffre2d
                    calcul45.chiffre2.Text = chiffre1g
                Else
                    calcul45.chiffre1.Text = chiffre1g
                    calcul45.chiffre2.Text = chiffre2d
                End If
                calcul45.signe1.Text = ":"
            End If

            ' The second row is filled only when a right-hand neighbour was found, pairing
            ' chiffre3g with chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul45.chiffre3.Text = chiffre3g
                    calcul45.chiffre4.Text = chiffre1d
                    calcul45.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul45.chiffre3.Text = chiffre3g
                        calcul45.chiffre4.Text = chiffre1d
                    Else
                        calcul45.chiffre3.Text = chiffre1d
                        calcul45.chiffre4.Text = chiffre3g
                    End If
                    calcul45.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Each row draws its own order, so rows in one window may show this tile's
                    ' number in different positions.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul45.chiffre3.Text = chiffre3g
                        calcul45.chiffre4.Text = chiffre1d
                    Else
                        calcul45.chiffre3.Text = chiffre1d
                        calcul45.chiffre4.Text = chiffre3g

                    End If
                    calcul45.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul45.chiffre3.Text = chiffre3g
                        calcul45.chiffre4.Text = chiffre1d
                    Else
                        calcul45.chiffre3.Text = chiffre1d
                        calcul45.chiffre4.Text = chiffre3g
                    End If

                    calcul45.signe2.Text = ":"
                End If
            End If

            ' The third row is filled only when a lower neighbour was found, pairing chiffre4h
            ' with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul45.chiffre5.Text = chiffre4h
                    calcul45.chiffre6.Text = chiffre1b
                    calcul45.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul45.chiffre5.Text = chiffre4h
                        calcul45.chiffre6.Text = chiffre1b
                    Else
                        calcul45.chiffre5.Text = chiffre1b
                        calcul45.chiffre6.Text = chiffre4h
                    End If
                    calcul45.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul45.chiffre5.Text = chiffre4h
                        calcul45.chiffre6.Text = chiffre1b
                    Else
                        calcul45.chiffre5.Text = chiffre1b
                        calcul45.chiffre6.Text = chiffre4h

                    End If
                    calcul45.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul45.chiffre5.Text = chiffre4h
                        calcul45.chiffre6.Text = chiffre1b
                    Else
                        calcul45.chiffre5.Text = chiffre1b
                        calcul45.chiffre6.Text = chiffre4h
                    End If
                    calcul45.signe3.Text = ":"
                End If


            End If



            ' Rows that do not exist get "/" in both operands and the result box, and that result
            ' box is disabled so it cannot be filled in. With neither extra row, the total box is
            ' disabled as well.
            If trd1 = 0 Then
                calcul45.chiffre3.Text = "/"
                calcul45.chiffre4.Text = "/"
                calcul45.resultat2.Text = "/"
                calcul45.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul45.chiffre5.Text = "/"
                calcul45.chiffre6.Text = "/"
                calcul45.resultat3.Text = "/"
                calcul45.resultat3.Enabled = False
            End If

            If trd1 = 0 And trh1 = 0 Then
                calcul45.total.Text = "/"
                calcul45.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each active row show nombrechiffre
            ' followed by " x". Rows marked "/" get no such label.
            If chiffremultiple = 1 Then
                calcul45.m1.Text = nombrechiffre & " " & "x"
                calcul45.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calcul45.m3.Text = nombrechiffre & " " & "x"
                    calcul45.m4.Text = nombrechiffre & " " & "x"
                End If

                If trh1 = 1 Then
                    calcul45.m5.Text = nombrechiffre & " " & "x"
                    calcul45.m6.Text = nombrechiffre & " " & "x"
                End If
            End If

        End If

        ' The second attempt runs only when the first did not snap. The tile may sit 30 pixels
        ' left of a placed even tile, matched with the same ±10 tolerance against ctrl.Left - 30.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = ("triangle" & a & "_" & b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "g")
                                couleur_triangle()
                                ' Example: an anchor at Left 210 gives a target of 180. A drop at
                                ' Left 175 is off by -5, so it passes and is snapped to 180.
                                If (triangle46_5.Top - ctrl.Top <= 10 And triangle46_5.Top - ctrl.Top >= -10) And (triangle46_5.Left - (ctrl.Left - 30) <= 10 And triangle46_5.Left - (ctrl.Left - 30) >= -10) Then
                                    ' Here the anchor's "g" side must be colour 1 or 4. Its
                                    ' number, chiffre2g, pairs with chiffre1d in the first row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "g")
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle46_5.Top = ctrl.Top
                                        triangle46_5.Left = ctrl.Left - 30
                                        triangle46_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this left-of-anchor snap and
                                        ' is not cleared at the start of this handler.
                                        gauche = 1
                                    Else
                                        triangle46_5.Top = triangle46_2.Top
                                        triangle46_5.Left = triangle46_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next b

            Next a

            ' The side neighbour is now looked for exactly 30 pixels to the left, with its "d"
            ' colour 2 or 4. Its number, chiffre3d, pairs with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = ("triangle" & c & "_" & d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    If (triangle46_5.Left - 30) = ctrl2.Left And triangle46_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle46_5.Top = triangle46_2.Top
                                            triangle46_5.Left = triangle46_2.Left
                                            triangle46_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next d
                Next c
            End If

            ' This is the same lower-neighbour check as in the first attempt, but it sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" & f & "_" & g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                    couleur_triangle()
                                    If (triangle46_5.Top + 53) = ctrl3.Top And triangle46_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "h")
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle46_5.Top = triangle46_2.Top
                                            triangle46_5.Left = triangle46_2.Left
                                            triangle46_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If

            ' The overlap guard runs whenever the first attempt failed, even if this one did not
            ' snap. An unsnapped tile only trips it when it was dropped exactly on a placed odd
            ' tile.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = ("triangle" & h & "_" & i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If (triangle46_5.Top = ctrl4.Top And triangle46_5.Left = ctrl4.Left) And ctrl4.Name <> "triangle46_5" Then
                                    triangle46_5.Enabled = True
                                    triangle46_5.Top = triangle46_2.Top
                                    triangle46_5.Left = triangle46_2.Left
                                    triangle46_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next i
            Next h

            ' This is the window for the left-of-anchor placement. Row one pairs chiffre2g with
            ' chiffre1d, row two chiffre3d with chiffre1g, and row three chiffre4h with chiffre1b.
            If trg2 = 1 Then

                calcul46 = New calculseul()

                calcul46.Show()

                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then
                    calcul46.chiffre1.Text = chiffre2g
                    calcul46.chiffre2.Text = chiffre1d
                    calcul46.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul46.chiffre1.Text = chiffre2g
                        calcul46.chiffre2.Text = chiffre1d
                    Else
                        calcul46.chiffre1.Text = chiffre1d
                        calcul46.chiffre2.Text = chiffre2g
                    End If
                    calcul46.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul46.chiffre1.Text = chiffre2g
                        calcul46.chiffre2.Text = chiffre1d
                    Else
                        calcul46.chiffre1.Text = chiffre1d
                        calcul46.chiffre2.Text = chiffre2g

                    End If
                    calcul46.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul46.chiffre1.Text = chiffre2g
                        calcul46.chiffre2.Text = chiffre1d
                    Else
                        calcul46.chiffre1.Text = chiffre1d
                        calcul46.chiffre2.Text = chiffre2g
                    End If
                    calcul46.signe1.Text = ":"
                End If

                ' The second row is filled only if the left-hand neighbour was found; the ordering
                ' rules per operation match those of the first row.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul46.chiffre3.Text = chiffre3d
                        calcul46.chiffre4.Text = chiffre1g
                        calcul46.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul46.chiffre3.Text = chiffre3d
                            calcul46.chiffre4.Text = chiffre1g
                        Else
                            calcul46.chiffre3.Text = chiffre1g
                            calcul46.chiffre4.Text = chiffre3d
                        End If
                        calcul46.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul46.chiffre3.Text = chiffre3d
                            calcul46.chiffre4.Text = chiffre1g
                        Else
                            calcul46.chiffre3.Text = chiffre1g
                            calcul46.chiffre4.Text = chiffre3d
                        End If
                        calcul46.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul46.chiffre3.Text = chiffre3d
                            calcul46.chiffre4.Text = chiffre1g
                        Else
                            calcul46.chiffre3.Text = chiffre1g
                            calcul46.chiffre4.Text = chiffre3d
                        End If

                        calcul46.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul46.chiffre5.Text = chiffre4h
                        calcul46.chiffre6.Text = chiffre1b
                        calcul46.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul46.chiffre5.Text = chiffre4h
                            calcul46.chiffre6.Text = chiffre1b
                        Else
                            calcul46.chiffre5.Text = chiffre1b
                            calcul46.chiffre6.Text = chiffre4h
                        End If
                        calcul46.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul46.chiffre5.Text = chiffre4h
                            calcul46.chiffre6.Text = chiffre1b
                        Else
                            calcul46.chiffre5.Text = chiffre1b
                            calcul46.chiffre6.Text = chiffre4h

                        End If
                        calcul46.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul46.chiffre5.Text = chiffre4h
                            calcul46.chiffre6.Text = chiffre1b
                        Else
                            calcul46.chiffre5.Text = chiffre1b
                            calcul46.chiffre6.Text = chiffre4h

                        End If
                        calcul46.signe3.Text = ":"

                    End If

                End If

                ' Missing rows are handled as in the first window: "/" everywhere, result boxes
                ' disabled, and the total disabled when both extra rows are missing.
                If trd2 = 0 Then
                    calcul46.chiffre3.Text = "/"
                    calcul46.chiffre4.Text = "/"
                    calcul46.resultat2.Text = "/"
                    calcul46.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul46.chiffre5.Text = "/"
                    calcul46.chiffre6.Text = "/"
                    calcul46.resultat3.Text = "/"
                    calcul46.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul46.total.Text = "/"
                    calcul46.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul46.m1.Text = nombrechiffre & " " & "x"
                    calcul46.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calcul46.m3.Text = nombrechiffre & " " & "x"
                        calcul46.m4.Text = nombrechiffre & " " & "x"
                    End If

                    If trh2 = 1 Then
                        calcul46.m5.Text = nombrechiffre & " " & "x"
                        calcul46.m6.Text = nombrechiffre & " " & "x"
                    End If


                End If

            End If

        End If


        ' The third attempt runs only if neither side placement snapped; the tile may sit 53
        ' pixels above a placed even tile. Example: an anchor at Top 300 and a drop at Top 250
        ' give 250 - 300 + 53 = 3, so it matches and the tile snaps to Top 247. Left must be
        ' within 10 of the anchor's Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = ("triangle" & a & "_" & b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "h")
                                couleur_triangle()
                                If (triangle46_5.Top - ctrl.Top + 53 <= 10 And triangle46_5.Top - ctrl.Top + 53 >= -10) And (triangle46_5.Left - (ctrl.Left) <= 10 And triangle46_5.Left - (ctrl.Left) >= -10) Then
                                    ' Any colour code from 1 to 4 on the anchor's "h" side is
                                    ' accepted. Its number, chiffre2h, pairs with chiffre1b in the
                                    ' first row.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "h")
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle46_5.Top = ctrl.Top - 53
                                        triangle46_5.Left = ctrl.Left
                                        triangle46_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle46_5.Top = triangle46_2.Top
                                        triangle46_5.Left = triangle46_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next b

            Next a

            ' Both side neighbours are checked after this snap. A "d" colour of 2 or 4 at Left -
            ' 30 gives chiffre3d, and a "g" colour of 1 or 4 at Left + 30 gives chiffre3g; either
            ' one sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = ("triangle" & c & "_" & d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    If (triangle46_5.Left - 30) = ctrl2.Left And triangle46_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle46_5.Top = triangle46_2.Top
                                            triangle46_5.Left = triangle46_2.Left
                                            triangle46_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next d
                Next c
            End If

            ' A mismatching colour on this side also sends the tile back and re-enables it, as in
            ' the earlier attempts.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" & f & "_" & g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "g")
                                    couleur_triangle()
                                    If (triangle46_5.Left + 30) = ctrl3.Left And triangle46_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "g")
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle46_5.Top = triangle46_2.Top
                                            triangle46_5.Left = triangle46_2.Left
                                            triangle46_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If


                            End If

                        Next

                    Next g
                Next f
            End If

            ' This is the same overlap guard on odd-suffixed placed tiles, run whenever both side
            ' attempts failed.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = ("triangle" & h & "_" & i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If (triangle46_5.Top = ctrl4.Top And triangle46_5.Left = ctrl4.Left) And ctrl4.Name <> "triangle46_5" Then
                                    triangle46_5.Enabled = True
                                    triangle46_5.Top = triangle46_2.Top
                                    triangle46_5.Left = triangle46_2.Left
                                    triangle46_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h

            ' This is the window for the placement above an anchor. Row one pairs chiffre2h with
            ' chiffre1b, and when trd3 is 1, row two pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then


                calcul47 = New calculseul()

                calcul47.Show()

                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then
                    calcul47.chiffre1.Text = chiffre2h
                    calcul47.chiffre2.Text = chiffre1b
                    calcul47.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul47.chiffre1.Text = chiffre2h
                        calcul47.chiffre2.Text = chiffre1b
                    Else
                        calcul47.chiffre1.Text = chiffre1b
                        calcul47.chiffre2.Text = chiffre2h
                    End If
                    calcul47.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul47.chiffre1.Text = chiffre2h
                        calcul47.chiffre2.Text = chiffre1b
                    Else
                        calcul47.chiffre1.Text = chiffre1b
                        calcul47.chiffre2.Text = chiffre2h

                    End If
                    calcul47.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul47.chiffre1.Text = chiffre2h
                        calcul47.chiffre2.Text = chiffre1b
                    Else
                        calcul47.chiffre1.Text = chiffre1b
                        calcul47.chiffre2.Text = chiffre2h
                    End If
                    calcul47.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul47.chiffre3.Text = chiffre3d
                        calcul47.chiffre4.Text = chiffre1g
                        calcul47.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul47.chiffre3.Text = chiffre3d
                            calcul47.chiffre4.Text = chiffre1g
                        Else
                            calcul47.chiffre3.Text = chiffre1g
                            calcul47.chiffre4.Text = chiffre3d
                        End If
                        calcul47.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul47.chiffre3.Text = chiffre3d
                            calcul47.chiffre4.Text = chiffre1g
                        Else
                            calcul47.chiffre3.Text = chiffre1g
                            calcul47.chiffre4.Text = chiffre3d
                        End If
                        calcul47.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul47.chiffre3.Text = chiffre3d
                            calcul47.chiffre4.Text = chiffre1g
                        Else
                            calcul47.chiffre3.Text = chiffre1g
                            calcul47.chiffre4.Text = chiffre3d
                        End If

                        calcul47.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul47.chiffre5.Text = chiffre4h
                        calcul47.chiffre6.Text = chiffre1b
                        calcul47.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul47.chiffre5.Text = chiffre4h
                            calcul47.chiffre6.Text = chiffre1b
                        Else
                            calcul47.chiffre5.Text = chiffre1b
                            calcul47.chiffre6.Text = chiffre4h
                        End If
                        calcul47.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul47.chiffre5.Text = chiffre4h
                            calcul47.chiffre6.Text = chiffre1b
                        Else
                            calcul47.chiffre5.Text = chiffre1b
                            calcul47.chiffre6.Text = chiffre4h

                        End If
                        calcul47.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul47.chiffre5.Text = chiffre4h
                            calcul47.chiffre6.Text = chiffre1b
                        Else
                            calcul47.chiffre5.Text = chiffre1b
                            calcul47.chiffre6.Text = chiffre4h

                        End If
                        calcul47.signe3.Text = ":"

                    End If


                End If

                ' Rows without a neighbour are filled with "/" and their result boxes disabled,
                ' exactly as for the other two windows.
                If trd3 = 0 Then
                    calcul47.chiffre3.Text = "/"
                    calcul47.chiffre4.Text = "/"
                    calcul47.resultat2.Text = "/"
                    calcul47.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul47.chiffre5.Text = "/"
                    calcul47.chiffre6.Text = "/"
                    calcul47.resultat3.Text = "/"
                    calcul47.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul47.total.Text = "/"
                    calcul47.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul47.m1.Text = nombrechiffre & " " & "x"
                    calcul47.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calcul47.m3.Text = nombrechiffre & " " & "x"
                        calcul47.m4.Text = nombrechiffre & " " & "x"
                    End If

                    If trh3 = 1 Then
                        calcul47.m5.Text = nombrechiffre & " " & "x"
                        calcul47.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If

            End If

        End If

        ' The counter grows by one per accepted drop. Every rejected path has already left through
        ' Exit Sub, so only a snap that passed every check reaches here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' No attempt snapped, for example after a drop far from any placed tile. The tile goes
        ' back to triangle46_2's position, still enabled, and the counter is unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle46_5.Top = triangle46_2.Top
            triangle46_5.Left = triangle46_2.Left
        End If


    End Sub
End Class
