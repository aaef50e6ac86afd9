' Handles the release of the triangle18_5 tile on Panel1. A right-button release swaps it for
' triangle18_6; any other release tries to snap it next to a tile already placed. Three placements
' are tried in order: to the right of an anchor, then to its left, then above it. Each one checks
' a side code through couleur_triangle, reads numbers through chiffrage, and looks for further
' placed neighbours at exact offsets. A wrong side code or an occupied spot sends the tile back to
' triangle18_2's position. A successful placement opens a new calculseul form filled with number
' pairs and the sign chosen by operation, and adds one to compteurtriangle.
Imports System.Runtime.InteropServices
Imports System.Media
Imports System.Windows
Imports System.Windows.Forms
Imports System
Partial Public Class seul
    ''' <summary>
    ''' Runs on every mouse release of the tile. Shared flags and values are reset at the start, so
    ''' nothing from an earlier drop decides this one.
    ''' </summary>
    Private Sub triangle18_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_5.MouseUpEvent

        ' Button 2 swaps this tile for triangle18_6 and brings that one to the front. The handler
        ' leaves here, so the placement checks below do not run for triangle18_5.
        If e.button = 2 Then
            triangle18_5.Visible = False
            triangle18_6.Visible = True
            triangle18_6.BringToFront()
            Exit Sub
        End If

        ' Button 1 only clears _mouseDown; the same checks follow for any button but the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The three trg flags record which placement succeeded, and the trd and trh flags record
        ' extra neighbours found for it. They are reset on each release because the later blocks
        ' and the counter read them as the result of this drop only.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's own numbers, 9, 9 and 3, are written fresh on each release. Each form row
        ' pairs one of them with the number read from the neighbour that touches that side.
        chiffre1g = 9
        chiffre1d = 9
        chiffre1b = 3

        ' Walks the names triangle1_2 to triangle61_6 with even suffixes only (2, 4, 6), which is
        ' 183 names. For each name it scans all of Panel1's controls for the one with that name,
        ' so the cost grows with the control count.
        For a = 1 To 61 Step +1
            For b = 2 To 6 Step +2
                ' For example, a = 7 and b = 4 give the name "triangle7_4".
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control counts as a tile already on the board, since a
                        ' successful snap disables this tile the same way. Only tiles whose Top is
                        ' above socle1.Top minus one tile height can act as anchors here.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from position 9 drops the 8 letters of "triangle" and keeps the
                            ' suffix, so "triangle7_4" becomes "coul7_4d". The code passes the
                            ' anchor's right-side name this way.
                            Module2.couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle works from Module2.couleur1 and leaves its result
                            ' in Module2.couleur, which is read just below. Because of that, the
                            ' assignment must come first.
                            Call couleur_triangle()

                            ' Accepts a drop within 10 units of the spot just right of the anchor.
                            ' For example, with ctrl.Left = 100 the target Left is 130: a tile at
                            ' 137 gives a difference of 7 and is accepted, while one at 142 gives
                            ' 12 and is not.
                            If triangle18_5.Top - ctrl.Top <= 10 And triangle18_5.Top - ctrl.Top >= -10 _
                                And triangle18_5.Left - (ctrl.Left + 30) <= 10 _
                                And triangle18_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' The anchor's right side must report code 3 or 4. Any other code
                                ' rejects the drop as a whole.
                                If Module2.couleur = 3 Or Module2.couleur = 4 Then
                                    ' chiffrage takes its input from chiffre and its output is
                                    ' read back from chiffred, so these three lines must stay in
                                    ' this order.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters: the neighbour and
                                    ' overlap checks further down compare positions with strict
                                    ' equality, not with the 10-unit tolerance.
                                    triangle18_5.Top = ctrl.Top
                                    triangle18_5.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as placed. The loop does not stop
                                    ' after a match, so any later candidate is compared against
                                    ' this snapped position.
                                    triangle18_5.Enabled = False
                                    trg1 = 1

                                Else
                                    ' On a wrong code the tile jumps to triangle18_2's position.
                                    ' Exit Sub ends the whole handler, so no form opens and
                                    ' nothing is counted. Enabled is not touched because no snap
                                    ' has happened yet.
                                    triangle18_5.Top = triangle18_2.Top
                                    triangle18_5.Left = triangle18_2.Left
                                    Exit Sub
                                End If

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' Looks for a second placed tile directly to the right of the snapped tile. This runs only
        ' after a right-side snap.
        If trg1 = 1 Then

            For c = 1 To 61 Step +1
                For d = 2 To 6 Step +2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' For this neighbour the name gets the "g" suffix, so
                                ' couleur_triangle reports the side that faces this tile.
                                Module2.couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()

                                ' The neighbour must be exactly 30 to the right on the same row.
                                ' For example, a tile snapped at Left 130 matches a neighbour at
                                ' Left 160 and no other.
                                If triangle18_5.Left + 30 = ctrl2.Left And triangle18_5.Top = ctrl2.Top Then

                                    ' A touching neighbour whose side code is not 1 or 4 cancels
                                    ' the whole placement, even though the anchor matched.
                                    If Module2.couleur = 1 Or Module2.couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The neighbour's number goes into chiffre3g, which
                                        ' becomes the second pair of the form together with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Undoes the snap: the tile goes back to triangle18_2's
                                        ' spot and is enabled again, since it was disabled at the
                                        ' snap. trg1 is still 1, but Exit Sub skips the form and
                                        ' the counter.
                                        triangle18_5.Top = triangle18_2.Top
                                        triangle18_5.Left = triangle18_2.Left
                                        triangle18_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next


                Next

            Next

        End If

        ' Looks for a placed tile directly below the snapped tile. Its number feeds the third pair
        ' of the form.
        If trg1 = 1 Then

            For f = 1 To 61 Step +1
                For g = 2 To 6 Step +2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then


                                ' The "h" suffix asks couleur_triangle for the side of the lower
                                ' tile that faces this tile.
                                Module2.couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()

                                ' The lower neighbour must have the same Left and a Top exactly 53
                                ' greater. For example, a tile at Top 200 matches a neighbour at
                                ' Top 253.
                                If triangle18_5.Top + 53 = ctrl3.Top And triangle18_5.Left = ctrl3.Left Then

                                    ' Codes 2 and 4 are accepted here. Any other code rejects the
                                    ' drop.
                                    If Module2.couleur = 2 Or Module2.couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        ' Same undo as for a rejected right neighbour: back to
                                        ' triangle18_2, enabled again, handler ends.
                                        triangle18_5.Top = triangle18_2.Top
                                        triangle18_5.Left = triangle18_2.Left
                                        triangle18_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next
        End If

        ' Overlap check, run over the odd-suffixed tiles (suffixes 1, 3, 5). If a placed one sits
        ' at exactly the same Top and Left, the drop is refused.
        For h = 1 To 61 Step +1
            For i = 1 To 5 Step +2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name test is needed because triangle18_5 has an odd suffix and
                            ' is itself disabled after a snap, so without it the tile would always
                            ' collide with itself.
                            If triangle18_5.Top = ctrl4.Top And triangle18_5.Left = ctrl4.Left And ctrl4.Name <> "triangle18_5" Then

                                ' A refused overlap returns the tile to triangle18_2's spot and
                                ' leaves it enabled. Any trd1 or trh1 already set is dropped,
                                ' because the handler ends before the form and the counter.
                                triangle18_5.Enabled = True
                                triangle18_5.Top = triangle18_2.Top
                                triangle18_5.Left = triangle18_2.Left
                                triangle18_5.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If

                Next

            Next

        Next

        ' Builds the exercise form for a right-side placement. A new calculseul is created and
        ' shown on every successful release.
        If trg1 = 1 Then
            Dim valider As New calculseul
            valider.Show()
            ' Timer2 is started and valide set to "1" each time a form opens; other code reads
            ' them.
            Timer2.Enabled = True
            valide.Text = "1"

            ' With operation 1, the pair is written in fixed order: the anchor's number first,
            ' then this tile's.
            If operation = 1 Then

                valider.chiffre1.Text = chiffre2d
                valider.chiffre2.Text = chiffre1g
                valider.signe1.Text = "+"

            Else

                ' With operation 2, the larger value by the > comparison goes first. For example,
                ' chiffre2d = 4 and chiffre1g = 9 fail the test, so the form shows 9 - 4.
                If operation = 2 Then

                    If chiffre2d > chiffre1g Then
                        valider.chiffre1.Text = chiffre2d
                        valider.chiffre2.Text = chiffre1g
                    Else
                        valider.chiffre1.Text = chiffre1g
                        valider.chiffre2.Text = chiffre2d
                    End If
                    valider.signe1.Text = "-"
                Else

                    If operation = 3 Then

                        ' With operation 3, the order of the factors is random. Randomize reseeds
                        ' Rnd from the system timer before each draw.
                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int
                        ' gives 1 or 2. For example, Rnd = 0.7 gives 2.4, so mul = 2 and the two
                        ' factors swap.
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            valider.chiffre1.Text = chiffre2d
                            valider.chiffre2.Text = chiffre1g
                        Else
                            valider.chiffre1.Text = chiffre1g
                            valider.chiffre2.Text = chiffre2d
                        End If
                        valider.signe1.Text = "x"

                    Else

                        ' Division puts the larger value first, the same way as subtraction.
                        If operation = 4 Then

                            If chiffre2d > chiffre1g Then
                                valider.chiffre1.Text = chiffre2d
                                valider.chiffre2.Text = chiffre1g
                            Else
                                valider.chiffre1.Text = chiffre1g
                                valider.chiffre2.Text = chiffre2d
                            End If
                            valider.signe1.Text = ":"

                        End If

                    End If

                End If

            End If

            ' The second row is filled only when a right-hand neighbour was found. It pairs that
            ' neighbour's number with this tile's chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then

                    valider.chiffre3.Text = chiffre3g
                    valider.chiffre4.Text = chiffre1d
                    valider.signe2.Text = "+"

                Else

                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            valider.chiffre3.Text = chiffre3g
                            valider.chiffre4.Text = chiffre1d
                        Else
                            valider.chiffre3.Text = chiffre1d
                            valider.chiffre4.Text = chiffre3g
                        End If
                        valider.signe2.Text = "-"

                    Else

                        If operation = 3 Then


                            Randomize()
                            mul = Int(2 * Rnd() + 1)


                            If mul = 1 Then
                                valider.chiffre3.Text = chiffre3g
                                valider.chiffre4.Text = chiffre1d
                            Else
                                valider.chiffre3.Text = chiffre1d
                                valider.chiffre4.Text = chiffre3g
                            End If

                            valider.signe2.Text = "x"
                        Else

                            If operation = 4 Then

                                If chiffre3g > chiffre1d Then
                                    valider.chiffre3.Text = chiffre3g
                                    valider.chiffre4.Text = chiffre1d
                                Else
                                    valider.chiffre3.Text = chiffre1d
                                    valider.chiffre4.Text = chiffre3g
                                End If
                                valider.signe2.Text = ":"

                            End If


                        End If

                    End If

                End If

            End If

            ' The third row is filled only when a lower neighbour was found. It pairs chiffre4h
            ' with this tile's chiffre1b, using the same sign rules as the other rows.
            If trh1 = 1 Then

                If operation = 1 Then

                    valider.chiffre5.Text = chiffre4h
                    valider.chiffre6.Text = chiffre1b
                    valider.signe3.Text = "+"

                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            valider.chiffre5.Text = chiffre4h
                            valider.chiffre6.Text = chiffre1b
                        Else
                            valider.chiffre5.Text = chiffre1b
                            valider.chiffre6.Text = chiffre4h
                        End If
                        valider.signe3.Text = "-"

                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)


                            If mul = 1 Then
                                valider.chiffre5.Text = chiffre4h
                                valider.chiffre6.Text = chiffre1b
                            Else
                                valider.chiffre5.Text = chiffre1b
                                valider.chiffre6.Text = chiffre4h
                            End If
                            valider.signe3.Text = "x"
                        Else

                            If operation = 4 Then

                                If chiffre4h > chiffre1b Then
                                    valider.chiffre5.Text = chiffre4h
                                    valider.chiffre6.Text = chiffre1b
                                Else
                                    valider.chiffre5.Text = chiffre1b
                                    valider.chiffre6.Text = chiffre4h
                                End If
                                valider.signe3.Text = ":"

                            End If

                        End If

                    End If

                End If

            End If

            ' A row without a neighbour shows "/" in both operands and in its result, and the
            ' result box is disabled so nothing can be typed there.
            If trd1 = 0 Then
                valider.chiffre3.Text = "/"
                valider.chiffre4.Text = "/"
                valider.resultat2.Text = "/"
                valider.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                valider.chiffre5.Text = "/"
                valider.chiffre6.Text = "/"
                valider.resultat3.Text = "/"
                valider.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are missing, which leaves a
            ' single operation on the form.
            If trd1 = 0 And trh1 = 0 Then

                valider.total.Text = "/"
                valider.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's operands get a prefix label made from
            ' nombrechiffre. For example, nombrechiffre = 3 gives "3 x".
            If chiffremultiple = 1 Then

                valider.m1.Text = nombrechiffre & " x"
                valider.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    valider.m3.Text = nombrechiffre & " x"
                    valider.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then
                    valider.m5.Text = nombrechiffre & " x"
                    valider.m6.Text = nombrechiffre & " x"
                End If

            End If


        End If

        ' Second try, reached only when no right-side snap happened: the tile is placed to the
        ' left of an anchor instead.
        If trg1 = 0 Then


            For a = 1 To 61 Step +1
                For b = 2 To 6 Step +2


                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same anchor rule as the first try: a placed tile above the socle1
                            ' line.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' Here the anchor's left side is queried, with the "g" suffix.
                                Module2.couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()

                                ' Target Left is ctrl.Left - 30, with the same 10-unit tolerance.
                                ' For example, an anchor at Left 200 gives a target of 170, so a
                                ' tile anywhere from 160 to 180 snaps.
                                If triangle18_5.Top - ctrl.Top <= 10 And triangle18_5.Top - ctrl.Top >= -10 _
                                    And triangle18_5.Left - (ctrl.Left - 30) <= 10 And triangle18_5.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The anchor's left side must report code 1 or 4. Any other
                                    ' code rejects the drop.
                                    If Module2.couleur = 1 Or Module2.couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre2g becomes the first operand of this try and is
                                        ' paired with this tile's chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle18_5.Top = ctrl.Top
                                        triangle18_5.Left = ctrl.Left - 30
                                        triangle18_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by a successful left-side snap.
                                        gauche = 1
                                    Else

                                        ' A rejected left snap returns the tile to triangle18_2's
                                        ' spot and ends the handler with no count.
                                        triangle18_5.Top = triangle18_2.Top
                                        triangle18_5.Left = triangle18_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If


                    Next

                Next

            Next

            ' After a left snap, looks for a placed tile exactly 30 further left on the same row.
            If trg2 = 1 Then

                For c = 1 To 61 Step +1
                    For d = 2 To 6 Step +2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    ' The neighbour is queried on its right side ("d"), the side
                                    ' that touches this tile.
                                    Module2.couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    ' Exact match only. For example, a tile snapped at Left 170
                                    ' matches a neighbour at Left 140.
                                    If triangle18_5.Left - 30 = ctrl2.Left And triangle18_5.Top = ctrl2.Top Then

                                        ' The neighbour's right side must report 3 or 4. A
                                        ' mismatch cancels the placement.
                                        If Module2.couleur = 3 Or Module2.couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' chiffre3d is paired with this tile's chiffre1g in
                                            ' the second row of the form.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' Undoes the left snap: back to triangle18_2's spot,
                                            ' enabled again, and the handler ends before the form
                                            ' and the counter.
                                            triangle18_5.Top = triangle18_2.Top
                                            triangle18_5.Left = triangle18_2.Left
                                            triangle18_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If

                            End If

                        Next


                    Next

                Next
            End If

            ' Looks for a tile directly below, exactly as in the first try, and reuses chiffre4h
            ' for the third row.
            If trg2 = 1 Then

                For f = 1 To 61 Step +1
                    For g = 2 To 6 Step +2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    Module2.couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()

                                    ' The lower neighbour must share Left and sit exactly 53
                                    ' lower.
                                    If triangle18_5.Top + 53 = ctrl3.Top And triangle18_5.Left = ctrl3.Left Then

                                        ' The lower neighbour's code must be 2 or 4, otherwise the
                                        ' placement is undone.
                                        If Module2.couleur = 2 Or Module2.couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle18_5.Top = triangle18_2.Top
                                            triangle18_5.Left = triangle18_2.Left
                                            triangle18_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If

                            End If

                        Next


                    Next

                Next

            End If


            ' Same overlap check as the first try, run after the left snap.
            For h = 1 To 61 Step +1
                For i = 1 To 5 Step +2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                ' The tile's own name is excluded, since it is disabled and sits
                                ' at its own position.
                                If triangle18_5.Top = ctrl4.Top And triangle18_5.Left = ctrl4.Left And ctrl4.Name <> "triangle18_5" Then

                                    triangle18_5.Enabled = True
                                    triangle18_5.Top = triangle18_2.Top
                                    triangle18_5.Left = triangle18_2.Left
                                    triangle18_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If

                    Next

                Next

            Next

            ' Builds the form for a left-side placement. It mirrors the first try, but the first
            ' row pairs chiffre2g with this tile's chiffre1d.
            If trg2 = 1 Then

                Dim valider As New calculseul
                valider.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then

                    valider.chiffre1.Text = chiffre2g
                    valider.chiffre2.Text = chiffre1d
                    valider.signe1.Text = "+"

                Else

                    ' Subtraction puts the larger of chiffre2g and chiffre1d first.
                    If operation = 2 Then

                        If chiffre2g > chiffre1d Then
                            valider.chiffre1.Text = chiffre2g
                            valider.chiffre2.Text = chiffre1d
                        Else
                            valider.chiffre1.Text = chiffre1d
                            valider.chiffre2.Text = chiffre2g
                        End If

                        valider.signe1.Text = "-"
                    Else
                        If operation = 3 Then

                            ' Reseeds and draws 1 or 2 to pick the order of the factors, as in the
                            ' first try.
                            Randomize()
                            mul = Int(2 * Rnd() + 1)

                            If mul = 1 Then
                                valider.chiffre1.Text = chiffre2g
                                valider.chiffre2.Text = chiffre1d
                            Else
                                valider.chiffre1.Text = chiffre1d
                                valider.chiffre2.Text = chiffre2g
                            End If
                            valider.signe1.Text = "x"
                        Else

                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    valider.chiffre1.Text = chiffre2g
                                    valider.chiffre2.Text = chiffre1d
                                Else
                                    valider.chiffre1.Text = chiffre1d
                                    valider.chiffre2.Text = chiffre2g
                                End If
                                valider.signe1.Text = ":"
                            End If

                        End If

                    End If

                End If

                ' The second row uses the left neighbour's chiffre3d against this tile's
                ' chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then

                        valider.chiffre3.Text = chiffre3d
                        valider.chiffre4.Text = chiffre1g
                        valider.signe2.Text = "+"

                    Else

                        If operation = 2 Then

                            If chiffre3d > chiffre1g Then
                                valider.chiffre3.Text = chiffre3d
                                valider.chiffre4.Text = chiffre1g
                            Else
                                valider.chiffre3.Text = chiffre1g
                                valider.chiffre4.Text = chiffre3d
                            End If
                            valider.signe2.Text = "-"

                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)


                                If mul = 1 Then
                                    valider.chiffre3.Text = chiffre3d
                                    valider.chiffre4.Text = chiffre1g

                                Else
                                    valider.chiffre3.Text = chiffre1g
                                    valider.chiffre4.Text = chiffre3d

                                End If

                                valider.signe2.Text = "x"

                            Else
                                If operation = 4 Then

                                    If chiffre3d > chiffre1g Then
                                        valider.chiffre3.Text = chiffre3d
                                        valider.chiffre4.Text = chiffre1g
                                    Else
                                        valider.chiffre3.Text = chiffre1g
                                        valider.chiffre4.Text = chiffre3d
                                    End If
                                    valider.signe2.Text = ":"

                                End If

                            End If

                        End If

                    End If

                End If

                ' The third row uses the lower neighbour's chiffre4h against this tile's
                ' chiffre1b, as in the first try.
                If trh2 = 1 Then

                    If operation = 1 Then

                        valider.chiffre5.Text = chiffre4h
                        valider.chiffre6.Text = chiffre1b
                        valider.signe3.Text = "+"

                    Else

                        If operation = 2 Then

                            If chiffre4h > chiffre1b Then
                                valider.chiffre5.Text = chiffre4h
                                valider.chiffre6.Text = chiffre1b
                            Else
                                valider.chiffre5.Text = chiffre1b
                                valider.chiffre6.Text = chiffre4h
                            End If
                            valider.signe3.Text = "-"

                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)


                                If mul = 1 Then
                                    valider.chiffre5.Text = chiffre4h
                                    valider.chiffre6.Text = chiffre1b
                                Else
                                    valider.chiffre5.Text = chiffre1b
                                    valider.chiffre6.Text = chiffre4h
                                End If
                                valider.signe3.Text = "x"
                            Else

                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        valider.chiffre5.Text = chiffre4h
                                        valider.chiffre6.Text = chiffre1b
                                    Else
                                        valider.chiffre5.Text = chiffre1b
                                        valider.chiffre6.Text = chiffre4h
                                    End If
                                    valider.signe3.Text = ":"
                                End If

                            End If

                        End If

                    End If

                End If

                ' Missing rows get "/" markers and disabled result boxes, so the form shows only
                ' the rows that were found.
                If trd2 = 0 Then

                    valider.chiffre3.Text = "/"
                    valider.chiffre4.Text = "/"
                    valider.resultat2.Text = "/"
                    valider.resultat2.Enabled = False
                End If

                If trh2 = 0 Then

                    valider.chiffre5.Text = "/"
                    valider.chiffre6.Text = "/"
                    valider.resultat3.Text = "/"
                    valider.resultat3.Enabled = False
                End If

                ' Only when both extra rows are missing is the total disabled.
                If trd2 = 0 And trh2 = 0 Then

                    valider.total.Text = "/"
                    valider.total.Enabled = False
                End If

                ' Operand labels get the nombrechiffre prefix only on rows that were filled.
                If chiffremultiple = 1 Then


                    valider.m1.Text = nombrechiffre & " x"
                    valider.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        valider.m3.Text = nombrechiffre & " x"
                        valider.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then
                        valider.m5.Text = nombrechiffre & " x"
                        valider.m6.Text = nombrechiffre & " x"
                    End If


                End If

            End If

        End If

        ' Third try, reached only when both side snaps failed: the tile is placed on top of an
        ' anchor.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step +1
                For b = 2 To 6 Step +2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor is queried on its "h" side, the side facing a tile
                                ' placed above it.
                                Module2.couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()

                                ' The expression is zero when the tile's Top equals ctrl.Top - 53.
                                ' For example, an anchor at Top 300 and a tile at 250 give 250 -
                                ' 300 + 53 = 3, within the 10-unit tolerance, so the tile snaps to
                                ' 247.
                                If triangle18_5.Top - ctrl.Top + 53 <= 10 And triangle18_5.Top - ctrl.Top + 53 >= -10 _
                                    And triangle18_5.Left - ctrl.Left <= 10 And triangle18_5.Left - ctrl.Left >= -10 Then

                                    ' The anchor's side must report 2 or 4, otherwise the drop is
                                    ' rejected.
                                    If Module2.couleur = 2 Or Module2.couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        ' chiffre2h becomes the first operand and is paired with
                                        ' this tile's chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle18_5.Top = ctrl.Top - 53
                                        triangle18_5.Left = ctrl.Left


                                        triangle18_5.Enabled = False
                                        trg3 = 1
                                    Else

                                        ' A rejected top snap returns the tile to triangle18_2's
                                        ' spot and ends the handler.
                                        triangle18_5.Top = triangle18_2.Top
                                        triangle18_5.Left = triangle18_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next


            Next

            ' After a top snap, looks for a placed neighbour exactly 30 to the left, checked on
            ' its "d" side.
            If trg3 = 1 Then

                For c = 1 To 61 Step +1
                    For d = 2 To 6 Step +2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    Module2.couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    ' For example, a tile at Left 130 matches a left neighbour at
                                    ' Left 100 on the same Top.
                                    If triangle18_5.Left - 30 = ctrl2.Left And triangle18_5.Top = ctrl2.Top Then

                                        ' A left neighbour whose code is not 3 or 4 undoes the
                                        ' placement.
                                        If Module2.couleur = 3 Or Module2.couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle18_5.Top = triangle18_2.Top
                                            triangle18_5.Left = triangle18_2.Left
                                            triangle18_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Also looks for a placed neighbour exactly 30 to the right, checked on its "g" side.
            ' Both side checks set the single trd3 flag.
            If trg3 = 1 Then


                For f = 1 To 61 Step +1
                    For g = 2 To 6 Step +2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    Module2.couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()

                                    ' For example, a tile at Left 130 matches a right neighbour at
                                    ' Left 160 on the same Top.
                                    If triangle18_5.Left + 30 = ctrl3.Left And triangle18_5.Top = ctrl3.Top Then

                                        ' A right neighbour whose code is not 1 or 4 undoes the
                                        ' placement.
                                        If Module2.couleur = 1 Or Module2.couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            ' Undoes the top snap: back to triangle18_2's spot,
                                            ' enabled again, and the handler ends.
                                            triangle18_5.Top = triangle18_2.Top
                                            triangle18_5.Left = triangle18_2.Left
                                            triangle18_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Overlap check against placed odd-suffixed tiles, the same as in the other two tries.
            For h = 1 To 61 Step +1
                For i = 1 To 5 Step +2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle18_5.Top = ctrl4.Top And triangle18_5.Left = ctrl4.Left And ctrl4.Name <> "triangle18_5" Then

                                    triangle18_5.Enabled = True
                                    triangle18_5.Top = triangle18_2.Top
                                    triangle18_5.Left = triangle18_2.Left
                                    triangle18_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If

                    Next

                Next

            Next

            ' Builds the form for a top placement. The first row pairs chiffre2h with this tile's
            ' chiffre1b.
            If trg3 = 1 Then
                Dim valider As New calculseul
                valider.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then

                    valider.chiffre1.Text = chiffre2h
                    valider.chiffre2.Text = chiffre1b
                    valider.signe1.Text = "+"

                Else

                    ' Subtraction and division put the larger value of the pair first, as in the
                    ' other tries.
                    If operation = 2 Then

                        If chiffre2h > chiffre1b Then
                            valider.chiffre1.Text = chiffre2h
                            valider.chiffre2.Text = chiffre1b
                        Else
                            valider.chiffre1.Text = chiffre1b
                            valider.chiffre2.Text = chiffre2h
                        End If

                        valider.signe1.Text = "-"
                    Else

                        If operation = 3 Then


                            ' Randomize reseeds before Int(2 * Rnd() + 1) picks 1 or 2 for the
                            ' order of the factors.
                            Randomize()
                            mul = Int(2 * Rnd() + 1)

                            If mul = 1 Then
                                valider.chiffre1.Text = chiffre2h
                                valider.chiffre2.Text = chiffre1b
                            Else
                                valider.chiffre1.Text = chiffre1b
                                valider.chiffre2.Text = chiffre2h
                            End If
                            valider.signe1.Text = "x"
                        Else

                            If operation = 4 Then

                                If chiffre2h > chiffre1b Then
                                    valider.chiffre1.Text = chiffre2h
                                    valider.chiffre2.Text = chiffre1b
                                Else
                                    valider.chiffre1.Text = chiffre1b
                                    valider.chiffre2.Text = chiffre2h
                                End If
                                valider.signe1.Text = ":"

                            End If


                        End If

                    End If

                End If

                ' The second row pairs chiffre3d with this tile's chiffre1g when trd3 is set.
                If trd3 = 1 Then

                    If operation = 1 Then

                        valider.chiffre3.Text = chiffre3d
                        valider.chiffre4.Text = chiffre1g
                        valider.signe2.Text = "+"

                    Else

                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                valider.chiffre3.Text = chiffre3d
                                valider.chiffre4.Text = chiffre1g
                            Else
                                valider.chiffre3.Text = chiffre1g
                                valider.chiffre4.Text = chiffre3d
                            End If
                            valider.signe2.Text = "-"
                        Else
                            If operation = 3 Then

                                Randomize()
                                mul = Int(2 * Rnd() + 1)


                                If mul = 1 Then
                                    valider.chiffre3.Text = chiffre3d
                                    valider.chiffre4.Text = chiffre1g

                                Else
                                    valider.chiffre3.Text = chiffre1g
                                    valider.chiffre4.Text = chiffre3d
                                End If

                                valider.signe2.Text = "x"

                            Else
                                If operation = 4 Then

                                    If chiffre3d > chiffre1g Then
                                        valider.chiffre3.Text = chiffre3d
                                        valider.chiffre4.Text = chiffre1g
                                    Else
                                        valider.chiffre3.Text = chiffre1g
                                        valider.chiffre4.Text = chiffre3d
                                    End If
                                    valider.signe2.Text = ":"

                                End If

                            End If

                        End If

                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        valider.chiffre5.Text = chiffre4h
                        valider.chiffre6.Text = chiffre1b
                        valider.signe3.Text = "+"

                    Else
                        If operation = 2 Then

                            If chiffre4h > chiffre1b Then
                                valider.chiffre5.Text = chiffre4h
                                valider.chiffre6.Text = chiffre1b
                            Else
                                valider.chiffre5.Text = chiffre1b
                                valider.chiffre6.Text = chiffre4h
                            End If
                            valider.signe3.Text = "-"
                        Else

                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)

                                If mul = 1 Then
                                    valider.chiffre5.Text = chiffre4h
                                    valider.chiffre6.Text = chiffre1b
                                Else
                                    valider.chiffre5.Text = chiffre1b
                                    valider.chiffre6.Text = chiffre4h
                                End If

                                valider.signe3.Text = "x"
                            Else

                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        valider.chiffre5.Text = chiffre4h
                                        valider.chiffre6.Text = chiffre1b
                                    Else
                                        valider.chiffre5.Text = chiffre1b
                                        valider.chiffre6.Text = chiffre4h
                                    End If
                                    valider.signe3.Text = ":"
                                End If

                            End If

                        End If

                    End If

                End If

                ' A missing second row is shown with "/" and its result box is disabled.
                If trd3 = 0 Then

                    valider.chiffre3.Text = "/"
                    valider.chiffre4.Text = "/"
                    valider.resultat2.Text = "/"
                    valider.resultat2.Enabled = False
                End If

                If trh3 = 0 Then

                    valider.chiffre5.Text = "/"
                    valider.chiffre6.Text = "/"
                    valider.resultat3.Text = "/"
                    valider.resultat3.Enabled = False
                End If


                ' The total is disabled only when both the second and third rows are missing.
                If trd3 = 0 And trh3 = 0 Then

                    valider.total.Text = "/"
                    valider.total.Enabled = False
                End If

                ' The multiple labels follow the same rule: they appear only on filled rows.
                If chiffremultiple = 1 Then


                    valider.m1.Text = nombrechiffre & " x"
                    valider.m2.Text = nombrechiffre & " x"


                    If trd3 = 1 Then
                        valider.m3.Text = nombrechiffre & " x"
                        valider.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then
                        valider.m5.Text = nombrechiffre & " x"
                        valider.m6.Text = nombrechiffre & " x"
                    End If


                End If

            End If

        End If

        ' One placement adds exactly one to the counter, since at most one trg flag can be 1. Each
        ' later try runs only when the earlier ones failed.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' A drop that snapped to no anchor returns the tile to triangle18_2's spot, so it is never
        ' left loose on the board.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle18_5.Top = triangle18_2.Top
            triangle18_5.Left = triangle18_2.Left
        End If

    End Sub
End Class
