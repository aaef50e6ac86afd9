' Handles the release of the draggable piece triangle30_3 on Panel1. It tries to snap the piece
' next to a piece that is already fixed, checks the colour codes on the touching sides of its
' neighbours and, when the drop is accepted, opens a calculseul form filled with arithmetic rows
' built from the digit pairs that meet. Three attempts run in order (anchor on the left, anchor on
' the right, anchor below), and each later attempt runs only when no earlier one snapped. Each
' attempt follows the same steps: find an anchor within 10 px, snap and disable the piece, look
' for exact neighbours beside and below it, reject an exact overlap with another odd-numbered
' piece, then fill the form. State is shared through form-level fields: the tr* flags, the
' chiffre* digits, couleur1/couleur and chiffre around the calls to couleur_triangle and
' chiffrage, and the operation, chiffremultiple and nombrechiffre settings. Any rejection puts the
' piece back at triangle30_2's position and leaves early.
Imports System.Math

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over the piece. e.button is compared with vbRightButton and
    ''' vbLeftButton, so any other button skips both branches and still runs the whole placement
    ''' search.
    ''' </summary>
    Private Sub triangle30_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_3.MouseUpEvent


        ' A right click swaps in triangle30_4 and returns, so the placement search below does not
        ' run for triangle30_3.
        If e.button = vbRightButton Then
            triangle30_3.Visible = False
            triangle30_4.Visible = True
            ' BringToFront raises triangle30_4 to the top of Panel1's z-order, so it is drawn over
            ' the other pieces at the same spot.
            triangle30_4.BringToFront()
            Exit Sub
        End If
        If e.button = vbLeftButton Then
            ' Only a left release clears _mouseDown; a release of another non-right button leaves
            ' the flag as it was but still goes through the search below.
            _mouseDown = False
        End If


        '=============DANS LE TABLEAU PRINCIPAL=========================
        trg1 = 0
        ' These flags are form-level and keep their values from the previous release, so all nine
        ' are reset here. trgN means attempt N snapped to an anchor, trdN that a side neighbour
        ' was accepted and trhN that a neighbour 53 px lower was accepted; later blocks test them
        ' to decide which attempts run and which form rows are filled.
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed digits on triangle30_3's own sides. The form rows below pair
        ' chiffre1g with a neighbour's d digit, chiffre1d with a neighbour's g digit and chiffre1b
        ' with a neighbour's h digit.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1b = 1

        '============================================================================
        '=========ON CHERCHE SI ON PEUT RAJOUTER UN TRIANGLE A GAUCHE DU TRIANGLE (triangle30_3) QUE L'ON VIENT DE LACHER=========
        '============================================================================
        '============================================================================
        For a = 1 To 61
            ' Only names ending in _2, _4 or _6 are tried as anchors, from triangle1_2 to
            ' triangle61_6. A name with no matching control just finds nothing in the inner scan.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' The full Panel1 control list is walked for each of the 183 candidate names, so
                ' the work grows as 183 times the number of controls.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a piece already fixed, since this handler
                        ' disables triangle30_3 itself when it snaps. The Top test keeps only
                        ' pieces whose top is more than one triangle1_1 height above socle1's top,
                        ' so pieces sitting lower are never used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, because a length of 12 runs past the end. So triangle12_4
                            ' gives the key coul12_4d; the d suffix selects the anchor side that
                            ' triangle30_3 touches when it sits on the anchor's right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set before this call and couleur is read after it, so
                            ' this call is what turns the key into the colour code tested below.
                            couleur_triangle()



                            ' The piece snaps when it lies within 10 px, in both axes, of the slot
                            ' 30 px right of the anchor at the same height. For example, anchor
                            ' Left 100, Top 200 and a release at Left 135, Top 195 give 135 - 130
                            ' = 5 and 195 - 200 = -5, both inside the range.
                            If triangle30_3.Top - ctrl.Top <= 10 And triangle30_3.Top - ctrl.Top >= -10 And triangle30_3.Left - (ctrl.Left + 30) <= 10 And triangle30_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' This side accepts the piece on colour 1 or on 4. Any other
                                ' colour rejects the whole drop.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre must hold the same key before chiffrage runs. The
                                    ' value it leaves in chiffred is kept as chiffre2d, which the
                                    ' first form row pairs with chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping puts the piece exactly on the 30 px step beside the
                                    ' anchor. That lets the neighbour searches and the overlap
                                    ' check below use exact equality instead of a tolerance.
                                    triangle30_3.Top = ctrl.Top
                                    triangle30_3.Left = ctrl.Left + 30
                                    ' Being disabled marks triangle30_3 as placed, which is the
                                    ' same test every search here uses to recognise fixed pieces.
                                    triangle30_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle30_2's
                                    ' position and the handler stops before any counter or form
                                    ' change. Enabled is not touched on this path.
                                    triangle30_3.Top = triangle30_2.Top
                                    triangle30_3.Left = triangle30_2.Left
                                    Exit Sub
                                End If

                            End If

                        End If
                    End If

                Next
            Next
        Next
        ' The neighbour searches run only after a snap, because they compare against the snapped,
        ' grid-aligned position.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor search, this search has no socle1 height filter,
                            ' so any disabled even-numbered piece can be a neighbour.
                            If ctrl2.Enabled = False Then
                                ' The g key reads the left side of the piece that sits on
                                ' triangle30_3's right.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' This needs an exact match: the neighbour must sit 30 px to the
                                ' right at the same Top. For example, triangle30_3 snapped at Left
                                ' 130 needs a neighbour at Left 160.
                                If (triangle30_3.Left + 30) = ctrl2.Left And triangle30_3.Top = ctrl2.Top Then
                                    ' The left side of the right neighbour accepts colour 2 or 4.
                                    ' Its digit becomes chiffre3g for the second form row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A mismatching right neighbour undoes the placement. The
                                        ' piece goes back to triangle30_2's position and is
                                        ' re-enabled, because the snap had disabled it. trg1 stays
                                        ' 1, but the early exit skips the counter and the form.
                                        triangle30_3.Top = triangle30_2.Top
                                        triangle30_3.Left = triangle30_2.Left
                                        triangle30_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' A neighbour directly below is also accepted only after a snap. It is checked
        ' independently of the right-neighbour result, so either, both or neither may be set.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The h key reads the side of the lower piece that faces
                                ' triangle30_3.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()


                                ' The neighbour below must sit exactly 53 px lower at the same
                                ' Left. For example, Top 200 requires a piece at Top 253.
                                If (triangle30_3.Top + 53) = ctrl3.Top And triangle30_3.Left = ctrl3.Left Then
                                    ' Colour 3 or 4 accepts it, and its digit becomes chiffre4h
                                    ' for the third row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        ' Rejecting the lower neighbour also undoes the snap and
                                        ' re-enables the piece before leaving.
                                        triangle30_3.Top = triangle30_2.Top
                                        triangle30_3.Left = triangle30_2.Left
                                        triangle30_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' The overlap check runs after the attempt even when nothing snapped. It tests names
        ' ending in _1, _3 or _5, and excludes triangle30_3 by name so the piece never matches
        ' itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            ' The same Top and Left as another disabled odd-numbered piece means
                            ' the slot is taken. The piece is re-enabled and sent back to
                            ' triangle30_2's position before any form opens.
                            If triangle30_3.Top = ctrl4.Top And triangle30_3.Left = ctrl4.Left And ctrl4.Name <> "triangle30_3" Then
                                triangle30_3.Enabled = True
                                triangle30_3.Top = triangle30_2.Top
                                triangle30_3.Left = triangle30_2.Left
                                triangle30_3.Enabled = True
                                Exit Sub

                            End If

                        End If
                    End If

                Next
            Next
        Next
        ' The form is built only when this first attempt snapped. Each attempt creates and shows
        ' its own calculseul instance before filling its labels.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation chooses the exercise for every row: 1 adds in the given order, 2 subtracts
            ' with the larger digit first, 3 multiplies in a random order, and 4 divides with the
            ' larger digit first.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' With chiffre2d 7 and chiffre1g 4 the row reads 7 - 4. With equal digits the Else
                ' branch runs, which gives the same pair either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize without an argument reseeds Rnd from the system timer. Rnd returns a
                ' value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2: Rnd 0.3 gives Int(1.6) = 1 and
                ' Rnd 0.7 gives Int(2.4) = 2, which decides which digit comes first.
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
                ' Division also puts the larger digit first, so chiffre2d 8 and chiffre1g 2 become
                ' 8 : 2.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If

            ' The second row is filled only when a right-hand neighbour was accepted. It pairs
            ' that neighbour's g digit, chiffre3g, with this piece's chiffre1d.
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
                    ' Each multiplication row draws its own order, independent of the draw for the
                    ' first row.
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
            ' The third row exists only when a lower neighbour was accepted. It pairs chiffre4h
            ' with chiffre1b under the same ordering rules.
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
            ' A row with no neighbour gets "/" in its digit fields, and its answer box resultat2
            ' is disabled so nothing can be typed there.
            If trd1 = 0 Then 'Modif 18-12-13
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            ' The third row is blanked the same way when no neighbour below was accepted,
            ' disabling resultat3.
            If trh1 = 0 Then 'Modif 18-12-13
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are missing, so a drop that
            ' touches just the anchor leaves a single answerable row.
            If trd1 = 0 And trh1 = 0 Then 'Modif 18-12-13
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown row's multiplier labels get nombrechiffre
            ' followed by " x". m1 and m2 are always set; m3 to m6 are set only for rows that
            ' exist.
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

        '============================================================================
        '=========ON CHERCHE SI ON PEUT RAJOUTER UN TRIANGLE A DROITE DU TRIANGLE (triangle30_3)========

        '============================================================================

        If trg1 = 0 Then
        ' The right-anchor attempt runs only when the left-anchor attempt did not snap. It looks
        ' for an anchor whose left edge lies 30 px to the right of the dropped piece, again
        ' limited to pieces above socle1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' The g key reads the anchor's left side, which faces triangle30_3
                            ' when the piece sits to the anchor's left.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                            couleur_triangle()

                            ' For example, anchor Left 200, Top 100 and a release at Left 165, Top
                            ' 108 give 165 - 170 = -5 and 108 - 100 = 8, so the piece snaps to
                            ' Left 170, Top 100.
                            If triangle30_3.Top - ctrl.Top <= 10 And triangle30_3.Top - ctrl.Top >= -10 And triangle30_3.Left - (ctrl.Left - 30) <= 10 And triangle30_3.Left - (ctrl.Left - 30) >= -10 Then
                                ' The anchor's left side accepts colour 2 or 4. Its digit becomes
                                ' chiffre2g, which the first row pairs with chiffre1d.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                    chiffrage()
                                    chiffre2g = chiffreg
                                    triangle30_3.Top = ctrl.Top
                                    ' The snap places the piece one 30 px step left of the anchor
                                    ' and disables it, as in the first attempt.
                                    triangle30_3.Left = ctrl.Left - 30
                                    triangle30_3.Enabled = False
                                    trg2 = 1
                                    gauche = 1
                                Else
                                    ' On a colour mismatch the piece goes back to triangle30_2 and
                                    ' the handler ends, leaving the trg2 flag at 0.
                                    triangle30_3.Top = triangle30_2.Top
                                    triangle30_3.Left = triangle30_2.Left
                                    Exit Sub
                                End If

                            End If

                        End If
                    End If

                Next
            Next
        Next
        If trg2 = 1 Then


            ' Here the extra side neighbour is looked for on the left, because the anchor already
            ' occupies the right.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The d key reads the right side of the piece on triangle30_3's
                                ' left. Colour 1 or 4 accepts it.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()

                                ' The neighbour must sit exactly 30 px left at the same Top. For
                                ' example, a piece snapped at Left 170 needs one at Left 140.
                                If (triangle30_3.Left - 30) = ctrl2.Left And triangle30_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd2 = 1

                                    Else
                                        ' A rejected left neighbour undoes the snap and re-enables
                                        ' the piece.
                                        triangle30_3.Top = triangle30_2.Top
                                        triangle30_3.Left = triangle30_2.Left
                                        triangle30_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next
            Next

        End If
        ' The check below uses the same 53 px offset and h key as in the first attempt, and sets
        ' trh2 instead.
        If trg2 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()


                                ' For example, triangle30_3 at Top 100 needs the lower piece at
                                ' Top 153 with the same Left.
                                If (triangle30_3.Top + 53) = ctrl3.Top And triangle30_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh2 = 1

                                    Else
                                        ' A rejected lower neighbour also undoes the snap and
                                        ' re-enables the piece before leaving.
                                        triangle30_3.Top = triangle30_2.Top
                                        triangle30_3.Left = triangle30_2.Left
                                        triangle30_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' The overlap check repeats for this attempt against odd-numbered pieces, including when
        ' trg2 stayed 0 and the piece was never moved.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            If triangle30_3.Top = ctrl4.Top And triangle30_3.Left = ctrl4.Left And ctrl4.Name <> "triangle30_3" Then
                                triangle30_3.Enabled = True
                                triangle30_3.Top = triangle30_2.Top
                                triangle30_3.Left = triangle30_2.Left
                                triangle30_3.Enabled = True
                                Exit Sub

                            End If

                        End If
                    End If

                Next
            Next
        Next
        ' The form for this attempt pairs chiffre2g with chiffre1d in the first row, because the
        ' anchor touches this piece's d side.
        If trg2 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2g
                calcul.chiffre2.Text = chiffre1d
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2g > chiffre1d Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                Else
                    calcul.chiffre1.Text = chiffre1d
                    calcul.chiffre2.Text = chiffre2g
                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' The first row's multiplication order is drawn here, giving 1 or 2 as in the
                ' first attempt.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                Else
                    calcul.chiffre1.Text = chiffre1d
                    calcul.chiffre2.Text = chiffre2g
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2g > chiffre1d Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                Else
                    calcul.chiffre1.Text = chiffre1d
                    calcul.chiffre2.Text = chiffre2g
                End If
                calcul.signe1.Text = ":"

            End If

            ' The second row pairs the left neighbour's chiffre3d with this piece's chiffre1g.
            If trd2 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3d
                    calcul.chiffre4.Text = chiffre1g
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3d > chiffre1g Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                    Else
                        calcul.chiffre3.Text = chiffre1g
                        calcul.chiffre4.Text = chiffre3d
                    End If

                    calcul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' The second row draws its own order, separate from the first row.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                    Else
                        calcul.chiffre3.Text = chiffre1g
                        calcul.chiffre4.Text = chiffre3d
                    End If
                    calcul.signe2.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre3d > chiffre1g Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                    Else
                        calcul.chiffre3.Text = chiffre1g
                        calcul.chiffre4.Text = chiffre3d
                    End If
                    calcul.signe2.Text = ":"

                End If
            End If
            ' The third row is the same as in the first attempt: chiffre4h from the piece below
            ' paired with chiffre1b.
            If trh2 = 1 Then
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
            ' Rows left without a neighbour are blanked with "/" and their answer boxes disabled,
            ' as in the first attempt.
            If trd2 = 0 Then 'Modif 18-12-13
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh2 = 0 Then 'Modif 18-12-13
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when neither extra row exists.
            If trd2 = 0 And trh2 = 0 Then 'Modif 18-12-13
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' Multiplier prefixes follow trd2 and trh2, so labels appear only on rows that are
            ' shown.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd2 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh2 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        End If

        '============================================================================
        '=========ON CHERCHE SI ON PEUT RAJOUTER UN TRIANGLE Au monileu DU TRIANGLE (triangle30_3)========
        '============================================================================
        '============================================================================


        If trg1 = 0 And trg2 = 0 Then
        ' The third attempt runs only when neither side anchor snapped. It looks for an anchor
        ' directly below: the test holds when triangle30_3.Top is within 10 px of ctrl.Top - 53
        ' and Left is within 10 px of ctrl.Left.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' The h key reads the anchor's side that faces the piece resting above
                            ' it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                            couleur_triangle()

                            ' For example, anchor Top 300, Left 90 and a release at Top 250, Left
                            ' 95 give 250 - 300 + 53 = 3 and 95 - 90 = 5, so the piece snaps to
                            ' Top 247, Left 90.
                            If triangle30_3.Top - ctrl.Top + 53 <= 10 And triangle30_3.Top - ctrl.Top + 53 >= -10 And triangle30_3.Left - ctrl.Left <= 10 And triangle30_3.Left - ctrl.Left >= -10 Then
                                ' The anchor's h side accepts colour 3 or 4. Its digit becomes
                                ' chiffre2h, which the first row pairs with chiffre1b.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                    chiffrage()
                                    chiffre2h = chiffreh
                                    ' Snapping moves the piece exactly 53 px above the anchor and
                                    ' disables it.
                                    triangle30_3.Top = ctrl.Top - 53
                                    triangle30_3.Left = ctrl.Left
                                    triangle30_3.Enabled = False
                                    trg3 = 1

                                Else
                                    ' A colour mismatch sends the piece back to triangle30_2 and
                                    ' ends the handler.
                                    triangle30_3.Top = triangle30_2.Top
                                    triangle30_3.Left = triangle30_2.Left
                                    Exit Sub
                                End If

                            End If

                        End If
                    End If

                Next
            Next
        Next

        ' With the anchor below, both sides are free, so this attempt checks the left side with
        ' the d key.
        If trg3 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()

                                ' For example, a piece snapped at Left 90 needs a left neighbour
                                ' at Left 60 with the same Top.
                                If (triangle30_3.Left - 30) = ctrl2.Left And triangle30_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd3 = 1

                                    Else
                                        ' A rejected left neighbour undoes the snap and re-enables
                                        ' the piece.
                                        triangle30_3.Top = triangle30_2.Top
                                        triangle30_3.Left = triangle30_2.Left
                                        triangle30_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' The right side is then checked with the g key, 30 px to the right at the same Top. Both
        ' side checks set trd3.
        If trg3 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                couleur_triangle()

                                ' For example, a piece snapped at Left 90 needs a right neighbour
                                ' at Left 120 with the same Top.
                                If (triangle30_3.Left + 30) = ctrl3.Left And triangle30_3.Top = ctrl3.Top Then
                                    ' The right neighbour's left side accepts colour 2 or 4, as in
                                    ' the first attempt.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd3 = 1

                                    Else
                                        ' A rejected right neighbour undoes the snap and
                                        ' re-enables the piece.
                                        triangle30_3.Top = triangle30_2.Top
                                        triangle30_3.Left = triangle30_2.Left
                                        triangle30_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' The last overlap check guards this attempt's snapped position against odd-numbered
        ' pieces already there.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            If triangle30_3.Top = ctrl4.Top And triangle30_3.Left = ctrl4.Left And ctrl4.Name <> "triangle30_3" Then
                                triangle30_3.Enabled = True
                                triangle30_3.Top = triangle30_2.Top
                                triangle30_3.Left = triangle30_2.Left
                                triangle30_3.Enabled = True
                                Exit Sub

                            End If

                        End If
                    End If

                Next
            Next
        Next
        ' The form for this attempt pairs the anchor's chiffre2h with chiffre1b in the first row.
        If trg3 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2h
                calcul.chiffre2.Text = chiffre1b
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2h > chiffre1b Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                Else
                    calcul.chiffre1.Text = chiffre1b
                    calcul.chiffre2.Text = chiffre2h
                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' The first row's multiplication order is drawn here, giving 1 or 2.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                Else
                    calcul.chiffre1.Text = chiffre1b
                    calcul.chiffre2.Text = chiffre2h
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2h > chiffre1b Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                Else
                    calcul.chiffre1.Text = chiffre1b
                    calcul.chiffre2.Text = chiffre2h
                End If
                calcul.signe1.Text = ":"

            End If

            ' The second row is shown when trd3 is 1 and pairs chiffre3d with chiffre1g.
            If trd3 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3d
                    calcul.chiffre4.Text = chiffre1g
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3d > chiffre1g Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                    Else
                        calcul.chiffre3.Text = chiffre1g
                        calcul.chiffre4.Text = chiffre3d
                    End If

                    calcul.signe2.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                    Else
                        calcul.chiffre3.Text = chiffre1g
                        calcul.chiffre4.Text = chiffre3d
                    End If
                    calcul.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3d > chiffre1g Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                    Else
                        calcul.chiffre3.Text = chiffre1g
                        calcul.chiffre4.Text = chiffre3d
                    End If
                    calcul.signe2.Text = ":"

                End If
            End If
            If trh3 = 1 Then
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
            ' A missing second row is blanked with "/" and its answer box resultat2 disabled.
            If trd3 = 0 Then 'Modif 18-12-13
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh3 = 0 Then 'Modif 18-12-13
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, as in the other
            ' attempts.
            If trd3 = 0 And trh3 = 0 Then 'Modif 18-12-13
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' Multiplier labels beyond the first row follow trd3 and trh3.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd3 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh3 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        End If
        ' The placed-piece counter goes up once per accepted drop, whichever attempt snapped, and
        ' is shown in compteur. Rejected drops leave earlier, so they never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then 'Modif 20-12-13 + bug trg1 et trg2 raccorder

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
        ' With no anchor found the piece is put back at triangle30_2's position. It is still
        ' enabled, because only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then 'il n'a pas trouver de trinagle pour se coller a lui donc on le laisse ou il etait
            triangle30_3.Top = triangle30_2.Top
            triangle30_3.Left = triangle30_2.Left

        End If
        '============================================================================

    End Sub

End Class
