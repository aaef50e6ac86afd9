' Handles the release of the draggable piece triangle2_1 on Panel1. It tries to snap the piece
' beside or above an already placed piece, checking the colour code of each touching side through
' couleur_triangle and reading that side's number through chiffrage. If a colour does not match,
' or the slot is already taken, the piece goes back to triangle2_2's position. After a successful
' snap it opens a calculseul window with one operation row per touching side, marks missing rows
' with "/", and increments compteurtriangle. The handler shares class-level fields (couleur1,
' couleur, chiffre, chiffred/chiffreg/chiffreh, operation, chiffremultiple, nombrechiffre) with
' those helpers, so each input field must be set before its helper is called.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Placement is tried in a fixed order: first to the right of an anchor (attempt 1), then to
    ''' its left (attempt 2), then above it (attempt 3). A later attempt runs only if the earlier
    ''' ones found no anchor, and any rejection ends the handler at once, before the counter is
    ''' touched.
    ''' </summary>
    Private Sub triangle2_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_1.MouseUpEvent
        ' Right button (2) hides triangle2_1 and shows triangle2_2 instead. The handler leaves here,
        ' so the placement search below does not run on the now hidden triangle2_1.
        If e.button = 2 Then
            triangle2_1.Visible = False
            triangle2_2.Visible = True
            triangle2_2.BringToFront()
            Exit Sub
        End If

        ' Releasing the left button ends the drag state; a release with any button other than 2
        ' still goes through the placement search below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on every release. trgN marks that attempt N snapped to an
        ' anchor, and trdN/trhN mark a second and third touching side found in that attempt;
        ' together they decide which window rows are filled and whether the counter moves.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed numbers for this piece's own sides. Each is paired with a
        ' neighbour's touching side: chiffre1g with a left-hand neighbour's right side, chiffre1d
        ' with a right-hand neighbour's left side, and chiffre1b with the vertical neighbour's h
        ' side.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1b = 5

        ' Attempt 1 builds the names triangle1_2 to triangle61_6 with even second indices only,
        ' 183 names in all, and walks all of Panel1.Controls for each one. Odd-suffixed pieces,
        ' this one included, are never anchors here.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed, because a successful snap disables
                        ' the piece. Anchors whose Top is at or below socle1.Top minus
                        ' triangle1_1.Height are ignored.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the 8-letter "triangle" prefix, and the
                            ' length 12 just runs to the end of the string, so "triangle7_4" gives
                            ' "coul7_4d". The suffix d selects the anchor's right side, and
                            ' couleur is read right after couleur_triangle runs with this
                            ' couleur1.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop tolerance is ±10 px on each axis around the slot 30 px to
                            ' the right of the anchor. For example, with the anchor at Top 100,
                            ' Left 200 and the piece released at Top 105, Left 223, the
                            ' differences 5 and −7 both pass and the piece snaps to Top 100, Left
                            ' 230.
                            If (triangle2_1.Top - ctrl.Top) <= 10 And (triangle2_1.Top - ctrl.Top) >= -10 And (triangle2_1.Left - (ctrl.Left + 30)) <= 10 And (triangle2_1.Left - (ctrl.Left + 30)) >= -10 Then
                                ' The anchor's right side is accepted with colour 3 or 4. Colour 4
                                ' appears in the accepted pair on all three sides, so it matches
                                ' any side.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is called with chiffre already set, and its value
                                    ' for a d side is taken from chiffred. That number becomes the
                                    ' row 1 operand paired with chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle2_1.Top = ctrl.Top
                                    triangle2_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The scan keeps going,
                                    ' so a later anchor within tolerance of the new position can
                                    ' move the piece again and overwrite chiffre2d.
                                    triangle2_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle2_2's
                                    ' position and the handler ends, so no window opens and the
                                    ' counter is unchanged.
                                    triangle2_1.Top = triangle2_2.Top
                                    triangle2_1.Left = triangle2_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' This is the second side for attempt 1: a placed piece exactly 30 px to the right at the
        ' same Top. Exact equality is enough because the piece has just been snapped to the
        ' anchor's coordinates. That piece's left side (g) must have colour 2 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle2_1.Left + 30) = ctrl2.Left And triangle2_1.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here also re-enables the piece, since the
                                        ' snap above disabled it, so it can be dragged again.
                                        triangle2_1.Top = triangle2_2.Top
                                        triangle2_1.Left = triangle2_2.Left
                                        triangle2_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This is the third side: a placed piece exactly 53 px lower at the same Left, checked on
        ' its h side for colour 1 or 4. Unlike the anchor scan, no socle1 height limit applies
        ' here.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle2_1.Top + 53) = ctrl3.Top And triangle2_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle2_1.Top = triangle2_2.Top
                                        triangle2_1.Left = triangle2_2.Left
                                        triangle2_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This is the occupancy check over odd-suffixed names. A disabled odd piece, other than
        ' this one, at exactly the same Top and Left means the slot is taken, so the piece goes
        ' home and nothing is counted. The check runs even when trg1 is 0, and an exit here also
        ' skips attempts 2 and 3.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle2_1.Top = ctrl4.Top And triangle2_1.Left = ctrl4.Left And ctrl4.Name <> "triangle2_1" Then
                                triangle2_1.Enabled = True
                                triangle2_1.Top = triangle2_2.Top
                                triangle2_1.Left = triangle2_2.Left
                                triangle2_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' One calculseul window is created per successful placement and shown before its fields
        ' are filled. Row 1 pairs the anchor's number chiffre2d with chiffre1g.
        If trg1 = 1 Then
            Dim fenetre1 As New calculseul
            fenetre1.Show()

            ' operation selects the sign: 1 gives '+', 2 gives '-', 3 gives 'x' and 4 gives ':'.
            ' With any other value this handler leaves row 1's operands and sign unset.
            If operation = 1 Then
                fenetre1.chiffre1.Text = chiffre2d
                fenetre1.chiffre2.Text = chiffre1g
                fenetre1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For '-' and ':' the larger number goes first. For example, chiffre2d 3 against
                ' chiffre1g 8 shows 8 - 3, and on equality the Else branch gives the same text.
                If chiffre2d > chiffre1g Then
                    fenetre1.chiffre1.Text = chiffre2d
                    fenetre1.chiffre2.Text = chiffre1g
                Else
                    fenetre1.chiffre1.Text = chiffre1g
                    fenetre1.chiffre2.Text = chiffre2d
                End If

                fenetre1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0,1), so 2*Rnd()+1 falls
                ' in [1,3) and Int gives 1 or 2, each with even odds; this picks which operand
                ' comes first for 'x'.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    fenetre1.chiffre1.Text = chiffre2d
                    fenetre1.chiffre2.Text = chiffre1g
                Else
                    fenetre1.chiffre1.Text = chiffre1g
                    fenetre1.chiffre2.Text = chiffre2d
                End If
                fenetre1.signe1.Text = "x"

            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    fenetre1.chiffre1.Text = chiffre2d
                    fenetre1.chiffre2.Text = chiffre1g
                Else
                    fenetre1.chiffre1.Text = chiffre1g
                    fenetre1.chiffre2.Text = chiffre2d
                End If

                fenetre1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right-hand neighbour was found. It pairs that
            ' neighbour's left number chiffre3g with chiffre1d, using the same sign and ordering
            ' rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    fenetre1.chiffre3.Text = chiffre3g
                    fenetre1.chiffre4.Text = chiffre1d
                    fenetre1.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        fenetre1.chiffre3.Text = chiffre3g
                        fenetre1.chiffre4.Text = chiffre1d
                    Else
                        fenetre1.chiffre3.Text = chiffre1d
                        fenetre1.chiffre4.Text = chiffre3g
                    End If

                    fenetre1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetre1.chiffre3.Text = chiffre3g
                        fenetre1.chiffre4.Text = chiffre1d
                    Else
                        fenetre1.chiffre3.Text = chiffre1d
                        fenetre1.chiffre4.Text = chiffre3g
                    End If
                    fenetre1.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        fenetre1.chiffre3.Text = chiffre3g
                        fenetre1.chiffre4.Text = chiffre1d
                    Else
                        fenetre1.chiffre3.Text = chiffre1d
                        fenetre1.chiffre4.Text = chiffre3g
                    End If

                    fenetre1.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b, with the same sign and
            ' ordering rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    fenetre1.chiffre5.Text = chiffre4h
                    fenetre1.chiffre6.Text = chiffre1b
                    fenetre1.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        fenetre1.chiffre5.Text = chiffre4h
                        fenetre1.chiffre6.Text = chiffre1b
                    Else
                        fenetre1.chiffre5.Text = chiffre1b
                        fenetre1.chiffre6.Text = chiffre4h
                    End If

                    fenetre1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetre1.chiffre5.Text = chiffre4h
                        fenetre1.chiffre6.Text = chiffre1b
                    Else
                        fenetre1.chiffre5.Text = chiffre1b
                        fenetre1.chiffre6.Text = chiffre4h
                    End If
                    fenetre1.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        fenetre1.chiffre5.Text = chiffre4h
                        fenetre1.chiffre6.Text = chiffre1b
                    Else
                        fenetre1.chiffre5.Text = chiffre1b
                        fenetre1.chiffre6.Text = chiffre4h
                    End If

                    fenetre1.signe3.Text = ":"
                End If
            End If


            ' A missing side gets "/" in its operands and result box, and that box is disabled.
            ' total is disabled only when both extra rows are missing, which leaves just row 1 to
            ' answer.
            If trd1 = 0 Then
                fenetre1.chiffre3.Text = "/"
                fenetre1.chiffre4.Text = "/"
                fenetre1.resultat2.Text = "/"
                fenetre1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                fenetre1.chiffre5.Text = "/"
                fenetre1.chiffre6.Text = "/"
                fenetre1.resultat3.Text = "/"
                fenetre1.resultat3.Enabled = False
            End If

            If trd1 = 0 And trh1 = 0 Then
                fenetre1.total.Text = "/"
                fenetre1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels beside each filled operand show
            ' nombrechiffre followed by " x". Labels for rows 2 and 3 are set only when those rows
            ' exist.
            If chiffremultiple = 1 Then
                fenetre1.m1.Text = nombrechiffre & " x"
                fenetre1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    fenetre1.m3.Text = nombrechiffre & " x"
                    fenetre1.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    fenetre1.m5.Text = nombrechiffre & " x"
                    fenetre1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Attempt 2 runs only when attempt 1 found no anchor. It is the same scan with the slot 30
        ' px to the left of the anchor, so the anchor's left side (g, colour 2 or 4) touches this
        ' piece's right side and chiffre2g pairs with chiffre1d.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, with the anchor at Top 100, Left 200 and the piece
                                ' released at Top 96, Left 178, the differences −4 and 8 both pass
                                ' and the piece snaps to Top 100, Left 170.
                                If (triangle2_1.Top - ctrl.Top) <= 10 And (triangle2_1.Top - ctrl.Top) >= -10 And (triangle2_1.Left - (ctrl.Left - 30)) <= 10 And (triangle2_1.Left - (ctrl.Left - 30)) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle2_1.Top = ctrl.Top
                                        triangle2_1.Left = ctrl.Left - 30
                                        triangle2_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not cleared at
                                        ' the start of this handler.
                                        gauche = 1
                                    Else
                                        triangle2_1.Top = triangle2_2.Top
                                        triangle2_1.Left = triangle2_2.Left
                                        ' On a colour mismatch the piece goes home and the handler
                                        ' ends, so attempt 3 is not tried.
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' This is the second side for attempt 2: a placed piece exactly 30 px to the left,
            ' checked on its right side (d) for colour 3 or 4. Its chiffre3d then pairs with
            ' chiffre1g in row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle2_1.Left - 30) = ctrl2.Left And triangle2_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle2_1.Top = triangle2_2.Top
                                            triangle2_1.Left = triangle2_2.Left
                                            triangle2_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The third side works as in attempt 1: a piece 53 px lower at the same Left, h side,
            ' colour 1 or 4. It writes the same chiffre4h field used by attempt 1.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle2_1.Top + 53) = ctrl3.Top And triangle2_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle2_1.Top = triangle2_2.Top
                                            triangle2_1.Left = triangle2_2.Left
                                            triangle2_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This repeats the occupancy check for the position snapped in attempt 2; a hit sends
            ' the piece home before any window opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_1.Top = ctrl4.Top And triangle2_1.Left = ctrl4.Left And ctrl4.Name <> "triangle2_1" Then
                                    triangle2_1.Enabled = True
                                    triangle2_1.Top = triangle2_2.Top
                                    triangle2_1.Left = triangle2_2.Left
                                    triangle2_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This window is for attempt 2: row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim fenetre2 As New calculseul
                fenetre2.Show()

                If operation = 1 Then
                    fenetre2.chiffre1.Text = chiffre2g
                    fenetre2.chiffre2.Text = chiffre1d
                    fenetre2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' The larger value goes first for '-', as in attempt 1. For example, chiffre2g
                    ' 6 with chiffre1d 2 shows 6 - 2.
                    If chiffre2g > chiffre1d Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If

                    fenetre2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' The coin flip is the same as in attempt 1: Int(2*Rnd()+1) yields 1 or 2 and
                    ' picks the operand order for 'x'.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If

                    fenetre2.signe1.Text = ":"
                End If


                If trd2 = 1 Then
                    If operation = 1 Then
                        fenetre2.chiffre3.Text = chiffre3d
                        fenetre2.chiffre4.Text = chiffre1g
                        fenetre2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If

                        fenetre2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If

                        fenetre2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then

                    If operation = 1 Then
                        fenetre2.chiffre5.Text = chiffre4h
                        fenetre2.chiffre6.Text = chiffre1b
                        fenetre2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            fenetre2.chiffre5.Text = chiffre4h
                            fenetre2.chiffre6.Text = chiffre1b
                        Else
                            fenetre2.chiffre5.Text = chiffre1b
                            fenetre2.chiffre6.Text = chiffre4h
                        End If

                        fenetre2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetre2.chiffre5.Text = chiffre4h
                            fenetre2.chiffre6.Text = chiffre1b
                        Else
                            fenetre2.chiffre5.Text = chiffre1b
                            fenetre2.chiffre6.Text = chiffre4h
                        End If
                        fenetre2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            fenetre2.chiffre5.Text = chiffre4h
                            fenetre2.chiffre6.Text = chiffre1b
                        Else
                            fenetre2.chiffre5.Text = chiffre1b
                            fenetre2.chiffre6.Text = chiffre4h
                        End If

                        fenetre2.signe3.Text = ":"
                    End If
                End If


                ' Missing rows are marked "/" and disabled with the same rules as in attempt 1's
                ' window.
                If trd2 = 0 Then
                    fenetre2.chiffre3.Text = "/"
                    fenetre2.chiffre4.Text = "/"
                    fenetre2.resultat2.Text = "/"
                    fenetre2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    fenetre2.chiffre5.Text = "/"
                    fenetre2.chiffre6.Text = "/"
                    fenetre2.resultat3.Text = "/"
                    fenetre2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    fenetre2.total.Text = "/"
                    fenetre2.total.Enabled = False
                End If


                ' The nombrechiffre prefixes follow the same rule as in attempt 1, limited to rows
                ' that were found.
                If chiffremultiple = 1 Then
                    fenetre2.m1.Text = nombrechiffre & " x"
                    fenetre2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        fenetre2.m3.Text = nombrechiffre & " x"
                        fenetre2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        fenetre2.m5.Text = nombrechiffre & " x"
                        fenetre2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Attempt 3 runs only when neither side anchor matched. It looks for a slot 53 px above an
        ' anchor at the same Left, within ±10 px, and checks the anchor's h side for colour 1 or
        ' 4. For example, with the anchor at Top 300, Left 120 and the piece released at Top 250,
        ' Left 115, 250−300+53 = 3 and −5 both pass, so the piece snaps to Top 247, Left 120.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle2_1.Top - ctrl.Top + 53) <= 10 And (triangle2_1.Top - ctrl.Top + 53) >= -10 And (triangle2_1.Left - ctrl.Left) <= 10 And (triangle2_1.Left - ctrl.Left) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h becomes row 1's operand, paired with
                                        ' chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle2_1.Top = ctrl.Top - 53
                                        triangle2_1.Left = ctrl.Left
                                        triangle2_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle2_1.Top = triangle2_2.Top
                                        triangle2_1.Left = triangle2_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' This looks for a placed piece exactly 30 px to the left at the snapped Top, checked
            ' on its d side for colour 3 or 4. Its chiffre3d goes to row 2, paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle2_1.Left - 30) = ctrl2.Left And triangle2_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle2_1.Top = triangle2_2.Top
                                            triangle2_1.Left = triangle2_2.Left
                                            triangle2_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This looks for a placed piece exactly 30 px to the right, checked on its g side for
            ' colour 2 or 4. A mismatch sends the piece home re-enabled.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle2_1.Left + 30) = ctrl3.Left And triangle2_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle2_1.Top = triangle2_2.Top
                                            triangle2_1.Left = triangle2_2.Left
                                            triangle2_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This repeats the occupancy check for the position snapped in attempt 3.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_1.Top = ctrl4.Top And triangle2_1.Left = ctrl4.Left And ctrl4.Name <> "triangle2_1" Then
                                    triangle2_1.Enabled = True
                                    triangle2_1.Top = triangle2_2.Top
                                    triangle2_1.Left = triangle2_2.Left
                                    triangle2_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This window is for attempt 3: row 1 pairs chiffre2h with chiffre1b, and row 2 pairs
            ' chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim fenetre3 As New calculseul
                fenetre3.Show()

                If operation = 1 Then
                    fenetre3.chiffre1.Text = chiffre2h
                    fenetre3.chiffre2.Text = chiffre1b
                    fenetre3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' The larger value goes first for '-'. For example, chiffre2h 4 with chiffre1b
                    ' 5 shows 5 - 4.
                    If chiffre2h > chiffre1b Then
                        fenetre3.chiffre1.Text = chiffre2h
                        fenetre3.chiffre2.Text = chiffre1b
                    Else
                        fenetre3.chiffre1.Text = chiffre1b
                        fenetre3.chiffre2.Text = chiffre2h
                    End If

                    fenetre3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' The same 1-or-2 coin flip orders the operands for 'x'.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetre3.chiffre1.Text = chiffre2h
                        fenetre3.chiffre2.Text = chiffre1b
                    Else
                        fenetre3.chiffre1.Text = chiffre1b
                        fenetre3.chiffre2.Text = chiffre2h
                    End If
                    fenetre3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        fenetre3.chiffre1.Text = chiffre2h
                        fenetre3.chiffre2.Text = chiffre1b
                    Else
                        fenetre3.chiffre1.Text = chiffre1b
                        fenetre3.chiffre2.Text = chiffre2h
                    End If

                    fenetre3.signe1.Text = ":"
                End If

                If trd3 = 1 Then

                    If operation = 1 Then
                        fenetre3.chiffre3.Text = chiffre3d
                        fenetre3.chiffre4.Text = chiffre1g
                        fenetre3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If

                        fenetre3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If

                        fenetre3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        fenetre3.chiffre5.Text = chiffre4h
                        fenetre3.chiffre6.Text = chiffre1b
                        fenetre3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            fenetre3.chiffre5.Text = chiffre4h
                            fenetre3.chiffre6.Text = chiffre1b
                        Else
                            fenetre3.chiffre5.Text = chiffre1b
                            fenetre3.chiffre6.Text = chiffre4h
                        End If

                        fenetre3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetre3.chiffre5.Text = chiffre4h
                            fenetre3.chiffre6.Text = chiffre1b
                        Else
                            fenetre3.chiffre5.Text = chiffre1b
                            fenetre3.chiffre6.Text = chiffre4h
                        End If
                        fenetre3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            fenetre3.chiffre5.Text = chiffre4h
                            fenetre3.chiffre6.Text = chiffre1b
                        Else
                            fenetre3.chiffre5.Text = chiffre1b
                            fenetre3.chiffre6.Text = chiffre4h
                        End If

                        fenetre3.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are marked "/" and their boxes disabled, as in the other two
                ' windows.
                If trd3 = 0 Then
                    fenetre3.chiffre3.Text = "/"
                    fenetre3.chiffre4.Text = "/"
                    fenetre3.resultat2.Text = "/"
                    fenetre3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    fenetre3.chiffre5.Text = "/"
                    fenetre3.chiffre6.Text = "/"
                    fenetre3.resultat3.Text = "/"
                    fenetre3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    fenetre3.total.Text = "/"
                    fenetre3.total.Enabled = False
                End If


                ' The nombrechiffre prefixes are applied to the rows that were filled, following
                ' the same rule as the earlier windows.
                If chiffremultiple = 1 Then
                    fenetre3.m1.Text = nombrechiffre & " x"
                    fenetre3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        fenetre3.m3.Text = nombrechiffre & " x"
                        fenetre3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        fenetre3.m5.Text = nombrechiffre & " x"
                        fenetre3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Reaching this point with no anchor from any attempt means nothing matched within
        ' tolerance, so the piece returns to triangle2_2's position and stays enabled for another
        ' drag.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle2_1.Top = triangle2_2.Top
            triangle2_1.Left = triangle2_2.Left
        End If

        ' The counter rises by exactly one per release that snapped in any attempt, and compteur
        ' shows the new total. Every early exit above skips this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
