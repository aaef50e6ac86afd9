' Handles a mouse release on the triangle6_3 piece of the seul form. It tries to snap the piece
' next to a piece already placed in Panel1, checks the piece's edges against the neighbours that
' touch it, and opens a calculseul form of sums built from the numbers on the matching edges.
' Three placements are tried in order: to the right of a placed piece, to its left, then on top of
' it. Each later placement runs only if the earlier ones did not snap. For each candidate, the
' handler writes a name into couleur1 or chiffre, calls couleur_triangle or chiffrage, and at once
' reads back couleur, chiffred, chiffreg or chiffreh, so these shared fields act as the arguments
' and results of those calls. A colour mismatch or an occupied spot sends the piece back onto
' triangle6_2's position and leaves the handler; a snap disables the piece and raises the
' placed-piece counter.
Imports AxTransPicture

Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over triangle6_3. e.button is tested for 1 (left) and 2
    ''' (right); any other button skips both branches but still runs all the placement checks below.
    ''' </summary>
    Private Sub triangle6_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_3.MouseUpEvent
        ' The right button swaps this piece for triangle6_4. The placement checks below do not run
        ' for triangle6_3 afterwards.
        If e.button = 2 Then
            triangle6_3.Visible = False
            triangle6_4.Visible = True
            ' BringToFront moves triangle6_4 to the top of the z-order, so it is drawn over any
            ' control it overlaps.
            triangle6_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only the left button clears the drag flag; the placement checks below run for every
            ' button except the right one.
            _mouseDown = False
        End If
        ' These nine flags record, for each placement, which edges matched. The suffix 1 is
        ' right-of-anchor, 2 is left-of-anchor and 3 is on-top. trg marks the snap itself, trd the
        ' side neighbour and trh the piece underneath. They must start at 0 because the left and
        ' on-top sections run only while the earlier trg flags are still 0.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are the piece's own numbers on its left, right and bottom edges. Each sum pairs a
        ' neighbour's number with the number on the edge it touches. For example, a piece snapped
        ' to the right of an anchor puts the anchor's chiffre2d against chiffre1g = 5.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1b = 8

        'DROITE
        For a = 1 To 61
            ' Only the even-numbered pieces (_2, _4, _6) for each number 1 to 61 are tried as
            ' anchors, so triangle6_3 never anchors to itself. Each name costs a full pass over
            ' Panel1.Controls, 183 passes in all.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must already be placed (disabled, as a snap below disables the
                        ' piece) and its top must lie more than one piece height above socle1's
                        ' top.
                        If (ctrl.Enabled = False) And (ctrl.Top < (socle1.Top - triangle1_1.Height)) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives coul12_4d. couleur is read straight after
                            ' couleur_triangle, so the call must leave it set for this name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is the snap window. The release point must be within 10 pixels,
                            ' bounds included, both across and down, of the spot one piece width
                            ' (30) to the right of the anchor. Example: an anchor at Left 100, Top
                            ' 200 and a release at Left 137, Top 195 give differences of 7 and -5,
                            ' so the piece snaps to Left 130, Top 200.
                            If ((triangle6_3.Top - ctrl.Top) <= 10) And ((triangle6_3.Top - ctrl.Top) >= -10) And ((triangle6_3.Left - (ctrl.Left + 30)) <= 10) And ((triangle6_3.Left - (ctrl.Left + 30)) >= -10) Then
                                ' Only colour codes 1 and 4 are accepted on the anchor's d side.
                                ' Any other code puts the piece back on triangle6_2's spot and
                                ' leaves the handler without counting a placement.
                                If (couleur = 1) Or (couleur = 4) Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads chiffre, and its result is taken from
                                    ' chiffred; that value becomes the anchor's operand in the
                                    ' first sum.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap copies the anchor's Top and adds exactly 30 to its
                                    ' Left, so the exact-equality tests in the next passes can
                                    ' line up with neighbours.
                                    triangle6_3.Top = ctrl.Top
                                    triangle6_3.Left = (ctrl.Left + 30)
                                    ' Disabling marks the piece as placed; the anchor and overlap
                                    ' searches look only at disabled controls.
                                    triangle6_3.Enabled = False
                                    trg1 = 1
                                Else : triangle6_3.Top = triangle6_2.Top : triangle6_3.Left = triangle6_2.Left : Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This second pass needs the piece to have snapped. A placed piece exactly 30 pixels to
        ' its right, at the same Top, must show colour 2 or 4 on its g side. A match keeps that
        ' piece's number in chiffre3g for the second sum. A mismatch undoes the snap and
        ' re-enables the piece so it can be dragged again.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle6_3.Left + 30 = ctrl2.Left) And (triangle6_3.Top = ctrl2.Top) Then
                                    If (couleur = 2) Or (couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else : triangle6_3.Top = triangle6_2.Top : triangle6_3.Left = triangle6_2.Left : triangle6_3.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This third pass looks for a placed piece exactly 53 pixels lower at the same Left, whose
        ' h-suffixed colour must be 3 or 4. Its number becomes chiffre4h, which is paired with
        ' this piece's bottom number.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle6_3.Top + 53 = ctrl3.Top) And (triangle6_3.Left = ctrl3.Left) Then
                                    If (couleur = 3) Or (couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else : triangle6_3.Top = triangle6_2.Top : triangle6_3.Left = triangle6_2.Left : triangle6_3.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This is the overlap check against the odd-numbered pieces (_1, _3, _5). If another
        ' placed one sits at exactly the piece's Left and Top, the placement is undone. It runs
        ' after the neighbour passes but before any calculseul form opens, so an occupied spot
        ' never produces sums.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The odd loop includes triangle6_3 itself, so the name test stops the
                            ' piece matching its own position.
                            If (triangle6_3.Top = ctrl4.Top) And (triangle6_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle6_3") Then
                                triangle6_3.Enabled = True : triangle6_3.Top = triangle6_2.Top : triangle6_3.Left = triangle6_2.Left : triangle6_3.Enabled = True : Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ' Each successful placement creates and shows a new calculseul form, so several can be
            ' open at the same time.
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' Timer2 is started and valide set to "1" every time a form is opened here.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation chooses the sum by the sign written: 1 for +, 2 for -, 3 for x and 4 for
            ' :. Any other value writes nothing to the first row.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts first the value that compares greater. For example, chiffre2d 3
                ' and chiffre1g 5 give the row 5 - 3.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2 with even odds. This decides which operand is shown first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, with the value that
                ' compares greater as the dividend.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' The second row is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's chiffre3g with this piece's right-edge number chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Each row draws its own random order, so rows of one form can be ordered
                    ' differently.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only when the piece underneath matched. It pairs chiffre4h
            ' with the bottom-edge number chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' A row without a matched neighbour is filled with "/" and its answer box is disabled,
            ' so it cannot be answered.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' With neither extra row in use, the total box is disabled as well and only the first
            ' sum remains.
            If (trd1 = 0) And (trh1 = 0) Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each row in use gets nombrechiffre followed by " x" in
            ' front of both operands. Rows shown as "/" keep their labels.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        'FIN DROITE

        'GAUCHE
        If trg1 = 0 Then
            ' This left-side search mirrors the right-side one. The target spot is one width (30)
            ' to the left of the anchor, the anchor's g-suffixed colour must be 2 or 4, and this
            ' piece's touching number is chiffre1d.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False) And (ctrl.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 100, Top 200 and a release at Left
                                ' 64, Top 208 give 64 - 70 = -6 and 8, both within 10, so the
                                ' piece snaps to Left 70, Top 200.
                                If ((triangle6_3.Top - ctrl.Top) <= 10) And ((triangle6_3.Top - ctrl.Top) >= -10) And ((triangle6_3.Left - (ctrl.Left - 30)) <= 10) And ((triangle6_3.Left - (ctrl.Left - 30)) >= -10) Then
                                    If (couleur = 2) Or (couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle6_3.Top = ctrl.Top
                                        triangle6_3.Left = (ctrl.Left - 30)
                                        triangle6_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is not cleared
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else : triangle6_3.Top = triangle6_2.Top : triangle6_3.Left = triangle6_2.Left : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' On this side the neighbour is sought 30 pixels to the left of the piece, with its
            ' d-suffixed colour 1 or 4. Its number goes to chiffre3d and is paired with this
            ' piece's left number chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle6_3.Left - 30 = ctrl2.Left) And (triangle6_3.Top = ctrl2.Top) Then
                                        If (couleur = 1) Or (couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else : triangle6_3.Top = triangle6_2.Top : triangle6_3.Left = triangle6_2.Left : triangle6_3.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same check for the piece underneath as in the right-side case; it reuses
            ' chiffre4h for the third row.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle6_3.Top + 53 = ctrl3.Top) And (triangle6_3.Left = ctrl3.Left) Then
                                        If (couleur = 3) Or (couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else : triangle6_3.Top = triangle6_2.Top : triangle6_3.Left = triangle6_2.Left : triangle6_3.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap check as above; here it runs only when the right-side
            ' search did not snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle6_3.Top = ctrl4.Top) And (triangle6_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle6_3") Then
                                    triangle6_3.Enabled = True : triangle6_3.Top = triangle6_2.Top : triangle6_3.Left = triangle6_2.Left : triangle6_3.Enabled = True : Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row pairs the anchor's chiffre2g with chiffre1d, the edge of this piece
            ' that touches the anchor.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If
                ' The second row is the left-hand neighbour, chiffre3d against chiffre1g, ordered
                ' by the same rules as the first row.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                ' The third row is the piece underneath, chiffre4h against chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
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
                ' Unused rows and their answer boxes are blanked with "/" exactly as on the
                ' right-side path.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If (trd2 = 0) And (trh2 = 0) Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' The operand prefixes follow the same rule as on the right-side path, keyed on
                ' trd2 and trh2.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'FIN GAUCHE

        'BAS
        If (trg1 = 0) And (trg2 = 0) Then
            ' The on-top search runs only when neither side search snapped. The target spot is 53
            ' pixels above the anchor at the same Left, the anchor's h-suffixed colour must be 3
            ' or 4, and its number is paired with this piece's bottom number chiffre1b.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False) And (ctrl.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 measures the distance from the spot above the anchor.
                                ' Example: an anchor at Top 300, Left 120 and a release at Top
                                ' 250, Left 125 give 250 - 300 + 53 = 3 and 5, so the piece snaps
                                ' to Top 247, Left 120.
                                If ((triangle6_3.Top - ctrl.Top + 53) <= 10) And ((triangle6_3.Top - ctrl.Top + 53) >= -10) And ((triangle6_3.Left - (ctrl.Left)) <= 10) And ((triangle6_3.Left - (ctrl.Left)) >= -10) Then
                                    If (couleur = 3) Or (couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece is lifted by exactly 53 from the anchor and
                                        ' keeps the anchor's Left, which the exact side checks
                                        ' below rely on.
                                        triangle6_3.Top = (ctrl.Top - 53)
                                        triangle6_3.Left = ctrl.Left
                                        triangle6_3.Enabled = False
                                        trg3 = 1
                                    Else : triangle6_3.Top = triangle6_2.Top : triangle6_3.Left = triangle6_2.Left : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The left neighbour is sought at the same Top, 30 pixels to the left, with colour 1
            ' or 4 on its d side; its number is kept in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle6_3.Left - 30 = ctrl2.Left) And (triangle6_3.Top = ctrl2.Top) Then
                                        If (couleur = 1) Or (couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else : triangle6_3.Top = triangle6_2.Top : triangle6_3.Left = triangle6_2.Left : triangle6_3.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbour is sought at the same Top, 30 pixels to the right, with colour 2
            ' or 4 on its g side. A match also sets trd3, and a mismatch undoes the snap.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle6_3.Left + 30 = ctrl3.Left) And (triangle6_3.Top = ctrl3.Top) Then
                                        If (couleur = 2) Or (couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else : triangle6_3.Top = triangle6_2.Top : triangle6_3.Left = triangle6_2.Left : triangle6_3.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap check is the same as in the other two placements and runs before any
            ' form is opened.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle6_3.Top = ctrl4.Top) And (triangle6_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle6_3") Then
                                    triangle6_3.Enabled = True : triangle6_3.Top = triangle6_2.Top : triangle6_3.Left = triangle6_2.Left : triangle6_3.Enabled = True : Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row pairs chiffre2h, from the piece underneath, with this piece's bottom
            ' number chiffre1b.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                ' When trd3 is 1, the second row pairs chiffre3d with chiffre1g.
                If trd3 = 1 Then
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
                ' The third row is filled only while trh3 is 1; otherwise the block below blanks
                ' it.
                If trh3 = 1 Then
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

                ' Rows whose flag stayed 0 show "/" and have their answer box disabled.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If (trd3 = 0) And (trh3 = 0) Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' The operand prefixes are applied here as on the other two paths, keyed on trd3
                ' and trh3.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'FIN BAS

        If (trg1 = 0) And (trg2 = 0) And (trg3 = 0) Then
            ' When no placement snapped, the piece returns to triangle6_2's position.
            triangle6_3.Top = triangle6_2.Top
            triangle6_3.Left = triangle6_2.Left
        End If
        If (trg1 = 1) Or (trg2 = 1) Or (trg3 = 1) Then
            ' The gating above lets at most one of the three snap flags be 1, so a successful
            ' release adds exactly one to compteurtriangle, which is then shown in compteur.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
