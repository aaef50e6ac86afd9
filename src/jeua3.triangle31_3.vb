' Handles the release of the draggable piece triangle31_3 on Panel1. It tries to snap the piece
' beside an already placed piece; the code marks a placed piece by disabling it. It then checks
' that the sides that touch are compatible and, on success, opens a calculseul window filled with
' arithmetic pairs built from side values. Up to three anchor passes run in turn (to the right of
' a piece, to its left, above it), each gated on the earlier ones failing, followed by neighbour
' checks, an overlap check and the window fill. Form-level fields carry all state, and any
' rejection sends the piece back to where triangle31_2 sits.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form


    Private Sub triangle31_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_3.MouseUpEvent
        ' A right-button release swaps this piece for triangle31_4 and brings that one to the
        ' front. The rest of the handler does not run for triangle31_3.
        If e.button = 2 Then
            triangle31_3.Visible = False
            triangle31_4.Visible = True
            triangle31_4.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears the drag flag; other buttons other than the right one
        ' fall through with the flag unchanged but still run the placement logic below.
        If e.button = 1 Then
            _mouseDown = False ' rajout
        End If

        ' The tr flags are form-level fields shared with other handlers, so they are zeroed on
        ' every release; a leftover 1 from an earlier drop would otherwise gate the later passes,
        ' the window fill and the counter as if this drop had matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The piece's own side values are fixed constants for this piece; each one is paired later
        ' with the value read from a neighbour's matching side, for example 8 with a left
        ' neighbour's value in the first slot pair.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1b = 2

        ' First anchor pass: scan every name triangleA_B with A from 1 to 61 and B in 2, 4, 6,
        ' looking for a placed piece whose right edge this piece can sit against, 30 pixels to its
        ' right.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Panel1.Controls is searched by name on every iteration, so each candidate name
                ' costs a full scan of the panel; names that do not exist simply never match.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate counts only when it is disabled and its Top is above
                        ' socle1.Top minus the height of triangle1_1, so pieces still lying at or
                        ' below that level cannot serve as an anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "12_4" and couleur1 becomes "coul12_4d";
                            ' couleur_triangle is called with that name in couleur1 and couleur is
                            ' read right after.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop is accepted within 10 pixels either way of the target spot
                            ' 30 to the right of the candidate. Example: candidate at Left 100,
                            ' Top 200 and piece released at Left 135, Top 195 gives 135 - 130 = 5
                            ' and 195 - 200 = -5, both in range, so the piece snaps to Left 130,
                            ' Top 200.
                            If triangle31_3.Top - ctrl.Top <= 10 And triangle31_3.Top - ctrl.Top >= -10 And triangle31_3.Left - (ctrl.Left + 30) <= 10 And triangle31_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' For a right-hand anchor the candidate's colour value must be 1
                                ' or 4; a value of 4 is accepted on every side in all passes
                                ' below.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffred is read right after chiffrage and kept in
                                    ' chiffre2d, because later chiffrage calls in this handler run
                                    ' before the window is filled and would leave other values
                                    ' behind.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle31_3.Top = ctrl.Top
                                    triangle31_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is what the
                                    ' candidate tests in this and other pieces' handlers look for;
                                    ' the later rejection paths therefore turn Enabled back on.
                                    triangle31_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch returns the piece to triangle31_2's
                                    ' position and stops; the piece has not been disabled yet at
                                    ' this point, so no Enabled reset is needed here.
                                    triangle31_3.Top = triangle31_2.Top
                                    triangle31_3.Left = triangle31_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next ctrl
            Next b
        Next a

        ' Runs only after an anchor was found; the piece now sits on exact coordinates, so the
        ' neighbour tests below use exact equality rather than the 10-pixel tolerance.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' A placed piece exactly 30 pixels to the right at the same Top
                                ' touches this piece's right side; its "g" side value is compared
                                ' and read.
                                If triangle31_3.Left + 30 = ctrl2.Left And triangle31_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch with a second neighbour undoes the snap: the
                                        ' piece goes back to triangle31_2's position and is
                                        ' enabled again so it can be dragged once more.
                                        triangle31_3.Top = triangle31_2.Top
                                        triangle31_3.Left = triangle31_2.Left
                                        triangle31_3.Enabled = True ' rajout (plus bas aussi)
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' Looks for a placed piece exactly 53 pixels below at the same Left and compares its "h"
        ' side; a match fills chiffre4h and sets trh1.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle31_3.Top + 53 = ctrl3.Top And triangle31_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' As with the right-hand neighbour, a mismatch below
                                        ' undoes the snap and re-enables the piece before leaving.
                                        triangle31_3.Top = triangle31_2.Top
                                        triangle31_3.Left = triangle31_2.Left
                                        triangle31_3.Enabled = True ' rajout (plus bas aussi)
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        ' Overlap check over names ending in 1, 3 or 5: if any other placed piece already occupies
        ' exactly this spot, the drop is undone. It must run before the window is created so that
        ' a rejected drop never opens one.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' The name test excludes this piece itself, since it is in the scanned
                            ' set (suffix 3) and is disabled once snapped, which would otherwise
                            ' always count as an overlap.
                            If triangle31_3.Top = ctrl4.Top And triangle31_3.Left = ctrl4.Left And ctrl4.Name <> "triangle31_3" Then
                                triangle31_3.Enabled = True
                                triangle31_3.Top = triangle31_2.Top
                                triangle31_3.Left = triangle31_2.Left
                                triangle31_3.Enabled = True ' rajout
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        If trg1 = 1 Then
            ' A new calculseul window is created for each accepted drop; Show is non-modal and
            ' returns at once, so the fields are filled while the window is already on screen.
            Dim addcalcul As New calculseul
            addcalcul.Show()

            ' The first slot pair always holds the anchor value against this piece's own matching
            ' side. Addition keeps a fixed order; subtraction and division put the larger value
            ' first, so with chiffre2d 5 and chiffre1g 8 the window shows 8 - 5.
            If operation = 1 Then
                addcalcul.chiffre1.Text = chiffre2d
                addcalcul.chiffre2.Text = chiffre1g
                addcalcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    addcalcul.chiffre1.Text = chiffre2d
                    addcalcul.chiffre2.Text = chiffre1g
                Else
                    addcalcul.chiffre1.Text = chiffre1g
                    addcalcul.chiffre2.Text = chiffre2d
                End If
                addcalcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2, picking one of the two operand orders at random for multiplication.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    addcalcul.chiffre1.Text = chiffre2d
                    addcalcul.chiffre2.Text = chiffre1g
                Else
                    addcalcul.chiffre1.Text = chiffre1g
                    addcalcul.chiffre2.Text = chiffre2d
                End If
                addcalcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    addcalcul.chiffre1.Text = chiffre2d
                    addcalcul.chiffre2.Text = chiffre1g
                Else
                    addcalcul.chiffre1.Text = chiffre1g
                    addcalcul.chiffre2.Text = chiffre2d
                End If
                addcalcul.signe1.Text = ":"
            End If

            ' The second slot pair is filled only when a neighbour on the other horizontal side
            ' matched, pairing its value with this piece's right-side constant.
            If trd1 = 1 Then
                If operation = 1 Then
                    addcalcul.chiffre3.Text = chiffre3g
                    addcalcul.chiffre4.Text = chiffre1d
                    addcalcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        addcalcul.chiffre3.Text = chiffre3g
                        addcalcul.chiffre4.Text = chiffre1d
                    Else
                        addcalcul.chiffre3.Text = chiffre1d
                        addcalcul.chiffre4.Text = chiffre3g
                    End If
                    addcalcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        addcalcul.chiffre3.Text = chiffre3g
                        addcalcul.chiffre4.Text = chiffre1d
                    Else
                        addcalcul.chiffre3.Text = chiffre1d
                        addcalcul.chiffre4.Text = chiffre3g
                    End If
                    addcalcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        addcalcul.chiffre3.Text = chiffre3g
                        addcalcul.chiffre4.Text = chiffre1d
                    Else
                        addcalcul.chiffre3.Text = chiffre1d
                        addcalcul.chiffre4.Text = chiffre3g
                    End If
                    addcalcul.signe2.Text = ":"
                End If
            End If
            ' The third slot pair is filled only when the neighbour below matched, pairing
            ' chiffre4h with this piece's bottom constant using the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    addcalcul.chiffre5.Text = chiffre4h
                    addcalcul.chiffre6.Text = chiffre1b
                    addcalcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        addcalcul.chiffre5.Text = chiffre4h
                        addcalcul.chiffre6.Text = chiffre1b
                    Else
                        addcalcul.chiffre5.Text = chiffre1b
                        addcalcul.chiffre6.Text = chiffre4h
                    End If
                    addcalcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        addcalcul.chiffre5.Text = chiffre4h
                        addcalcul.chiffre6.Text = chiffre1b
                    Else
                        addcalcul.chiffre5.Text = chiffre1b
                        addcalcul.chiffre6.Text = chiffre4h
                    End If
                    addcalcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        addcalcul.chiffre5.Text = chiffre4h
                        addcalcul.chiffre6.Text = chiffre1b
                    Else
                        addcalcul.chiffre5.Text = chiffre1b
                        addcalcul.chiffre6.Text = chiffre4h
                    End If
                    addcalcul.signe3.Text = ":"
                End If
            End If
            ' Slots with no matching neighbour show "/" and their result box is disabled, so only
            ' the pairs that were actually formed can be answered.
            If trd1 = 0 Then
                addcalcul.chiffre3.Text = "/"
                addcalcul.chiffre4.Text = "/"
                addcalcul.resultat2.Text = "/"
                addcalcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                addcalcul.chiffre5.Text = "/"
                addcalcul.chiffre6.Text = "/"
                addcalcul.resultat3.Text = "/"
                addcalcul.resultat3.Enabled = False
            End If
            ' The total box is disabled when only the anchor pair exists, because there is nothing
            ' to add up.
            If trd1 = 0 And trh1 = 0 Then
                addcalcul.total.Text = "/"
                addcalcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the labels of each filled pair get a multiplier prefix;
            ' with nombrechiffre 3 each label reads "3 x". Labels for unfilled pairs stay
            ' untouched.
            If chiffremultiple = 1 Then
                addcalcul.m1.Text = nombrechiffre & " x"
                addcalcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    addcalcul.m3.Text = nombrechiffre & " x"
                    addcalcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    addcalcul.m5.Text = nombrechiffre & " x"
                    addcalcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second anchor pass, tried only when the first found nothing: the piece may sit 30 pixels
        ' to the left of a placed piece, against its "g" side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 pixels left of the candidate with the same
                                ' 10-pixel tolerance. Example: candidate at Left 100 gives target
                                ' 70; a piece released at Left 62 gives 62 - 70 = -8, in range, so
                                ' it snaps to Left 70.
                                If triangle31_3.Top - ctrl.Top <= 10 And triangle31_3.Top - ctrl.Top >= -10 And triangle31_3.Left - (ctrl.Left - 30) <= 10 And triangle31_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A left-hand anchor accepts colour values 2 or 4. On success
                                    ' gauche is set to 1 as well; it is read nowhere in this
                                    ' handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle31_3.Top = ctrl.Top
                                        triangle31_3.Left = ctrl.Left - 30
                                        triangle31_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' A mismatch here also leaves before the piece is
                                        ' disabled, returning it to triangle31_2's position.
                                        triangle31_3.Top = triangle31_2.Top
                                        triangle31_3.Left = triangle31_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next ctrl
                Next b
            Next a

            ' After a left-hand anchor, a placed piece exactly 30 pixels to the left is compared
            ' on its "d" side, which fills chiffre3d and trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle31_3.Left - 30 = ctrl2.Left And triangle31_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            triangle31_3.Top = triangle31_2.Top
                                            triangle31_3.Left = triangle31_2.Left
                                            triangle31_3.Enabled = True ' rajout (plus bas aussi)
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The piece below, exactly 53 pixels lower at the same Left, is checked the same way
            ' as in the first pass, and a match fills chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle31_3.Top + 53 = ctrl3.Top And triangle31_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle31_3.Top = triangle31_2.Top
                                            triangle31_3.Left = triangle31_2.Left
                                            triangle31_3.Enabled = True ' rajout (plus bas aussi)
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If


            ' Same overlap check as after the first pass, repeated here because this branch places
            ' the piece at a different spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle31_3.Top = ctrl4.Top And triangle31_3.Left = ctrl4.Left And ctrl4.Name <> "triangle31_3" Then
                                    triangle31_3.Enabled = True
                                    triangle31_3.Top = triangle31_2.Top
                                    triangle31_3.Left = triangle31_2.Left
                                    triangle31_3.Enabled = True ' rajout
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' The window layout mirrors the first pass, but the anchor pair uses chiffre2g with
            ' this piece's right-side constant, and the second pair uses chiffre3d with its
            ' left-side constant.
            If trg2 = 1 Then


                Dim addcalcul As New calculseul
                addcalcul.Show()


                ' With operation 2 and chiffre2g 7 against chiffre1d 2, the larger value leads and
                ' the first pair reads 7 - 2; division orders the values the same way.
                If operation = 1 Then
                    addcalcul.chiffre1.Text = chiffre2g
                    addcalcul.chiffre2.Text = chiffre1d
                    addcalcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        addcalcul.chiffre1.Text = chiffre2g
                        addcalcul.chiffre2.Text = chiffre1d
                    Else
                        addcalcul.chiffre1.Text = chiffre1d
                        addcalcul.chiffre2.Text = chiffre2g
                    End If
                    addcalcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        addcalcul.chiffre1.Text = chiffre2g
                        addcalcul.chiffre2.Text = chiffre1d
                    Else
                        addcalcul.chiffre1.Text = chiffre1d
                        addcalcul.chiffre2.Text = chiffre2g
                    End If
                    addcalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        addcalcul.chiffre1.Text = chiffre2g
                        addcalcul.chiffre2.Text = chiffre1d
                    Else
                        addcalcul.chiffre1.Text = chiffre1d
                        addcalcul.chiffre2.Text = chiffre2g
                    End If
                    addcalcul.signe1.Text = ":"
                End If

                ' The second pair is built from the neighbour found 30 pixels to the left and the
                ' left-side constant 8, with the larger value first for subtraction and division.
                If trd2 = 1 Then
                    If operation = 1 Then
                        addcalcul.chiffre3.Text = chiffre3d
                        addcalcul.chiffre4.Text = chiffre1g
                        addcalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            addcalcul.chiffre3.Text = chiffre3d
                            addcalcul.chiffre4.Text = chiffre1g
                        Else
                            addcalcul.chiffre3.Text = chiffre1g
                            addcalcul.chiffre4.Text = chiffre3d
                        End If
                        addcalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            addcalcul.chiffre3.Text = chiffre3d
                            addcalcul.chiffre4.Text = chiffre1g
                        Else
                            addcalcul.chiffre3.Text = chiffre1g
                            addcalcul.chiffre4.Text = chiffre3d
                        End If
                        addcalcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            addcalcul.chiffre3.Text = chiffre3d
                            addcalcul.chiffre4.Text = chiffre1g
                        Else
                            addcalcul.chiffre3.Text = chiffre1g
                            addcalcul.chiffre4.Text = chiffre3d
                        End If
                        addcalcul.signe2.Text = ":"
                    End If
                End If
                ' The third pair uses the neighbour below, exactly as in the first pass.
                If trh2 = 1 Then
                    If operation = 1 Then
                        addcalcul.chiffre5.Text = chiffre4h
                        addcalcul.chiffre6.Text = chiffre1b
                        addcalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            addcalcul.chiffre5.Text = chiffre4h
                            addcalcul.chiffre6.Text = chiffre1b
                        Else
                            addcalcul.chiffre5.Text = chiffre1b
                            addcalcul.chiffre6.Text = chiffre4h
                        End If
                        addcalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            addcalcul.chiffre5.Text = chiffre4h
                            addcalcul.chiffre6.Text = chiffre1b
                        Else
                            addcalcul.chiffre5.Text = chiffre1b
                            addcalcul.chiffre6.Text = chiffre4h
                        End If
                        addcalcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            addcalcul.chiffre5.Text = chiffre4h
                            addcalcul.chiffre6.Text = chiffre1b
                        Else
                            addcalcul.chiffre5.Text = chiffre1b
                            addcalcul.chiffre6.Text = chiffre4h
                        End If
                        addcalcul.signe3.Text = ":"
                    End If
                End If
                ' Unfilled slots are blanked with "/" and disabled, and the total is disabled when
                ' only the anchor pair exists.
                If trd2 = 0 Then
                    addcalcul.chiffre3.Text = "/"
                    addcalcul.chiffre4.Text = "/"
                    addcalcul.resultat2.Text = "/"
                    addcalcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    addcalcul.chiffre5.Text = "/"
                    addcalcul.chiffre6.Text = "/"
                    addcalcul.resultat3.Text = "/"
                    addcalcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    addcalcul.total.Text = "/"
                    addcalcul.total.Enabled = False
                End If
                ' The multiplier prefix rule is the same as in the first pass, applied to the
                ' flags of this pass.
                If chiffremultiple = 1 Then
                    addcalcul.m1.Text = nombrechiffre & " x"
                    addcalcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        addcalcul.m3.Text = nombrechiffre & " x"
                        addcalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        addcalcul.m5.Text = nombrechiffre & " x"
                        addcalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third anchor pass, tried only when neither horizontal pass matched: the piece may sit
        ' directly above a placed piece, against its "h" side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top - ctrl.Top + 53 being within 10 means the piece is about 53
                                ' pixels above the candidate. Example: candidate at Top 300, Left
                                ' 100 and piece at Top 250, Left 104 gives 3 and 4, so the piece
                                ' snaps to Top 247, Left 100.
                                If triangle31_3.Top - ctrl.Top + 53 <= 10 And triangle31_3.Top - ctrl.Top + 53 >= -10 And triangle31_3.Left - ctrl.Left <= 10 And triangle31_3.Left - ctrl.Left >= -10 Then
                                    ' An anchor from above accepts colour values 3 or 4, the same
                                    ' set required of a neighbour below in the other passes.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle31_3.Top = ctrl.Top - 53
                                        triangle31_3.Left = ctrl.Left
                                        triangle31_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A mismatch leaves before the piece is disabled and
                                        ' returns it to triangle31_2's position.
                                        triangle31_3.Top = triangle31_2.Top
                                        triangle31_3.Left = triangle31_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next ctrl
                Next b
            Next a

            ' A placed piece exactly 30 pixels to the left at the same Top is compared on its "d"
            ' side.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle31_3.Left - 30 = ctrl2.Left And triangle31_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            triangle31_3.Top = triangle31_2.Top
                                            triangle31_3.Left = triangle31_2.Left
                                            triangle31_3.Enabled = True ' rajout (plus bas aussi)
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' A placed piece exactly 30 pixels to the right at the same Top is compared on its "g"
            ' side.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle31_3.Left + 30 = ctrl3.Left And triangle31_3.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle31_3.Top = triangle31_2.Top
                                            triangle31_3.Left = triangle31_2.Left
                                            triangle31_3.Enabled = True ' rajout (plus bas aussi)
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If


            ' Overlap check for the spot chosen by the third pass, again placed before the window
            ' is opened.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle31_3.Top = ctrl4.Top And triangle31_3.Left = ctrl4.Left And ctrl4.Name <> "triangle31_3" Then
                                    triangle31_3.Enabled = True
                                    triangle31_3.Top = triangle31_2.Top
                                    triangle31_3.Left = triangle31_2.Left
                                    triangle31_3.Enabled = True ' rajout
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' The anchor pair here combines chiffre2h with this piece's bottom constant, following
            ' the same ordering rules for each operation.
            If trg3 = 1 Then
                Dim addcalcul As New calculseul
                addcalcul.Show()
                If operation = 1 Then
                    addcalcul.chiffre1.Text = chiffre2h
                    addcalcul.chiffre2.Text = chiffre1b
                    addcalcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        addcalcul.chiffre1.Text = chiffre2h
                        addcalcul.chiffre2.Text = chiffre1b
                    Else
                        addcalcul.chiffre1.Text = chiffre1b
                        addcalcul.chiffre2.Text = chiffre2h
                    End If
                    addcalcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        addcalcul.chiffre1.Text = chiffre2h
                        addcalcul.chiffre2.Text = chiffre1b
                    Else
                        addcalcul.chiffre1.Text = chiffre1b
                        addcalcul.chiffre2.Text = chiffre2h
                    End If
                    addcalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        addcalcul.chiffre1.Text = chiffre2h
                        addcalcul.chiffre2.Text = chiffre1b
                    Else
                        addcalcul.chiffre1.Text = chiffre1b
                        addcalcul.chiffre2.Text = chiffre2h
                    End If
                    addcalcul.signe1.Text = ":"
                End If

                ' The second pair combines chiffre3d with the left-side constant; the flag that
                ' gates it is set by either of the two side checks above.
                If trd3 = 1 Then
                    If operation = 1 Then
                        addcalcul.chiffre3.Text = chiffre3d
                        addcalcul.chiffre4.Text = chiffre1g
                        addcalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            addcalcul.chiffre3.Text = chiffre3d
                            addcalcul.chiffre4.Text = chiffre1g
                        Else
                            addcalcul.chiffre3.Text = chiffre1g
                            addcalcul.chiffre4.Text = chiffre3d
                        End If
                        addcalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            addcalcul.chiffre3.Text = chiffre3d
                            addcalcul.chiffre4.Text = chiffre1g
                        Else
                            addcalcul.chiffre3.Text = chiffre1g
                            addcalcul.chiffre4.Text = chiffre3d
                        End If
                        addcalcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            addcalcul.chiffre3.Text = chiffre3d
                            addcalcul.chiffre4.Text = chiffre1g
                        Else
                            addcalcul.chiffre3.Text = chiffre1g
                            addcalcul.chiffre4.Text = chiffre3d
                        End If
                        addcalcul.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        addcalcul.chiffre5.Text = chiffre4h
                        addcalcul.chiffre6.Text = chiffre1b
                        addcalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            addcalcul.chiffre5.Text = chiffre4h
                            addcalcul.chiffre6.Text = chiffre1b
                        Else
                            addcalcul.chiffre5.Text = chiffre1b
                            addcalcul.chiffre6.Text = chiffre4h
                        End If
                        addcalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            addcalcul.chiffre5.Text = chiffre4h
                            addcalcul.chiffre6.Text = chiffre1b
                        Else
                            addcalcul.chiffre5.Text = chiffre1b
                            addcalcul.chiffre6.Text = chiffre4h
                        End If
                        addcalcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            addcalcul.chiffre5.Text = chiffre4h
                            addcalcul.chiffre6.Text = chiffre1b
                        Else
                            addcalcul.chiffre5.Text = chiffre1b
                            addcalcul.chiffre6.Text = chiffre4h
                        End If
                        addcalcul.signe3.Text = ":"
                    End If
                End If
                ' Blanking of unused slots and the total follows the same rules as in the other
                ' passes.
                If trd3 = 0 Then

                    addcalcul.chiffre3.Text = "/"
                    addcalcul.chiffre4.Text = "/"
                    addcalcul.resultat2.Text = "/"
                    addcalcul.resultat2.Enabled = False


                End If
                If trh3 = 0 Then
                    addcalcul.chiffre5.Text = "/"
                    addcalcul.chiffre6.Text = "/"
                    addcalcul.resultat3.Text = "/"
                    addcalcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    addcalcul.total.Text = "/"
                    addcalcul.total.Enabled = False
                End If
                ' The multiplier prefix is applied the same way, keyed on this pass's flags.
                If chiffremultiple = 1 Then
                    addcalcul.m1.Text = nombrechiffre & " x"
                    addcalcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        addcalcul.m3.Text = nombrechiffre & " x"
                        addcalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        addcalcul.m5.Text = nombrechiffre & " x"
                        addcalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' The counter goes up only when an anchor pass succeeded and no later check exited early,
        ' so every rejected drop leaves it unchanged.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no anchor matched at all, the piece returns to triangle31_2's position. Enabled is
        ' not touched here, because it is only cleared after a successful snap.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle31_3.Top = triangle31_2.Top
            triangle31_3.Left = triangle31_2.Left
        End If

    End Sub


End Class
