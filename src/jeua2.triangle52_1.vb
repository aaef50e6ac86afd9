' Handles the release of the draggable tile triangle52_1 on Panel1. A right release swaps it for
' triangle52_2. A left release tries to snap it beside a placed (disabled) tile within 10 pixels,
' trying three layouts in turn: anchor on the left, anchor on the right, then anchor below. After
' a snap, exact neighbours on the other sides are checked through
' couleur1/couleur_triangle/couleur and read through chiffre/chiffrage, and the numbers go into a
' new calculseul form whose signs depend on the shared field operation. A rejected code, an
' overlap with another placed tile, or no match at all sends the tile back to triangle52_2's
' position; only a drop that passes every check raises compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on each mouse release over triangle52_1. After a left release the tile is first tried
    ''' against the right side of a placed tile, then its left side, then its top. Each later
    ''' attempt runs only when the earlier ones found no snap.
    ''' </summary>
    Private Sub triangle52_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_1.MouseUpEvent
        ' A right click swaps in triangle52_2 and brings it to the front. The snapping checks below
        ' do not run for triangle52_1.
        If e.button = 2 Then
            triangle52_1.Visible = False
            triangle52_2.Visible = True
            triangle52_2.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; any other button value other than 2 still runs
        ' all the snapping below with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Flags ending in 1, 2 and 3 belong to the three layouts (anchor on the left, on the
        ' right, below). trg marks the anchor snap, trd a side neighbour and trh a neighbour
        ' below. All nine are cleared on every release, so a previous drop cannot leak into this
        ' drop's form rows or into the counter.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed operands for this tile's left, right and bottom edges. Each number read from a
        ' touching edge is paired with the edge it touches; for example, the anchor's right-edge
        ' number is paired with chiffre1g = 2 when the tile lands to the anchor's right.
        chiffre1g = 2
        chiffre1d = 4
        chiffre1b = 6

        ''''''boucle pour le triangle1''''''
        For a = 1 To 61
            ' Candidate names are "triangle<a>_<b>" with a from 1 to 61 and b even (2, 4, 6); the
            ' odd suffixes are checked only by the overlap loops. Each name is found by scanning
            ' every control in Panel1, so one pass costs 61 × 3 full scans of the panel.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then


                        ' A disabled control counts as a placed tile. It must also have its Top
                        ' above socle1.Top minus one tile height, so tiles lower than that line
                        ' never serve as anchors for this first attempt.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) skips the 8 characters of "triangle" and keeps
                            ' the rest, so "triangle7_4" gives "coul7_4d"; the final letter (d, g
                            ' or h) selects which edge's code is wanted.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The order matters: couleur1 is set first, couleur_triangle is
                            ' called, and couleur is tested only afterwards. The same
                            ' set-then-call order is used for chiffre with chiffrage and the
                            ' chiffred/chiffreg/chiffreh fields read after it.
                            couleur_triangle()


                            ' Snap window: the drop must be within 10 pixels of the anchor's Top
                            ' and within 10 pixels of a spot 30 pixels to its right. Example: an
                            ' anchor at Left 200, Top 100 and a drop at Left 236, Top 95 give 236
                            ' - 230 = 6 and 95 - 100 = -5. Both are inside the window, so the tile
                            ' snaps to Left 230, Top 100.
                            If (triangle52_1.Top - ctrl.Top <= 10 And triangle52_1.Top - ctrl.Top >= -10) And (triangle52_1.Left - (ctrl.Left + 30) <= 10 And triangle52_1.Left - (ctrl.Left + 30) >= -10) Then

                                ' The anchor's right edge accepts every code from 1 to 4. Any
                                ' other value sends the tile back and ends the handler.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre2d keeps the anchor's right-edge number for the first
                                    ' operand pair of the form, where it is paired with chiffre1g.
                                    chiffre2d = chiffred
                                    triangle52_1.Top = ctrl.Top
                                    triangle52_1.Left = ctrl.Left + 30
                                    ' Disabling marks triangle52_1 as placed, which is the same
                                    ' test the neighbour and overlap loops apply to other tiles.
                                    ' The scan keeps going after a snap, so a later anchor that is
                                    ' also in range can move the tile again.
                                    triangle52_1.Enabled = False
                                    ' trg1 = 1 lets the neighbour checks and the form for this
                                    ' layout run, and it keeps the right-anchored and
                                    ' below-anchored attempts from running.
                                    trg1 = 1
                                Else
                                    ' On a rejected code the tile jumps to triangle52_2's
                                    ' position. Enabled has not been changed yet on this path, so
                                    ' the tile stays draggable.
                                    triangle52_1.Top = triangle52_2.Top
                                    triangle52_1.Left = triangle52_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The snap has just copied an anchor's coordinates, so neighbours are matched by exact
        ' equality of Left and Top rather than by the 10-pixel window.
        If trg1 = 1 Then
            'boucle pour le triangle2 gauche'
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' A placed tile exactly 30 pixels to the right at the same Top is
                                ' the right neighbour. Its left-edge code ('g') is read, and if it
                                ' is accepted its number is later paired with chiffre1d = 4.
                                If triangle52_1.Left + 30 = ctrl2.Left And triangle52_1.Top = ctrl2.Top Then
                                    ' A neighbour's left edge accepts only codes 3 and 4; any
                                    ' other code undoes the whole drop.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection here undoes the snap: the tile goes back to
                                        ' triangle52_2's position and is re-enabled, because the
                                        ' snap above disabled it. trg1 stays 1, but Exit Sub skips
                                        ' the form and the counter.
                                        triangle52_1.Top = triangle52_2.Top
                                        triangle52_1.Left = triangle52_2.Left
                                        triangle52_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        If trg1 = 1 Then
            'boucle pour le triangle3 basgauche'
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' A placed tile exactly 53 pixels lower at the same Left is the
                                ' one below. Its top-edge code ('h') must be 1 or 4, and its
                                ' number is later paired with chiffre1b = 6.
                                If triangle52_1.Top + 53 = ctrl3.Top And triangle52_1.Left = ctrl3.Left Then


                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' As with the side neighbour, a rejected code below undoes
                                        ' the snap and re-enables the tile before leaving.
                                        triangle52_1.Top = triangle52_2.Top
                                        triangle52_1.Left = triangle52_2.Left
                                        triangle52_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If


                    Next
                Next
            Next
        End If

        'boucle pour la fleche de retour'

        For h = 1 To 61
            ' Overlap check over the odd-suffix names "triangle<h>_1/3/5". A placed one at exactly
            ' the same Top and Left as triangle52_1 means the spot is taken, so the tile is sent
            ' back, re-enabled and the handler ends. triangle52_1 is itself in this range and is
            ' disabled after a snap, which is why its own name is excluded. This loop runs whether
            ' or not trg1 was set.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If (triangle52_1.Top = ctrl4.Top And triangle52_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle52_1" Then
                                triangle52_1.Enabled = True
                                triangle52_1.Top = triangle52_2.Top
                                triangle52_1.Left = triangle52_2.Left
                                triangle52_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        If trg1 = 1 Then
            Dim newform As New calculseul
            ' Show is non-modal, so the handler keeps running and fills the texts on the form
            ' after it is already open.
            newform.Show()
            ' operation picks the sign and the order. 1 (+) keeps the anchor's number first, 2 (-)
            ' and 4 (:) put the larger number first, and 3 (x) picks the order at random. Example
            ' for operation 2 with chiffre2d = 3 and chiffre1g = 2: since 3 > 2, the row reads 3 -
            ' 2.
            If operation = 1 Then
                newform.chiffre1.Text = chiffre2d
                newform.chiffre2.Text = chiffre1g
                newform.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' On equal values the Else branch runs, which gives the same row because both
                ' numbers are the same.
                If chiffre2d > chiffre1g Then
                    newform.chiffre1.Text = chiffre2d
                    newform.chiffre2.Text = chiffre1g
                Else
                    newform.chiffre1.Text = chiffre1g
                    newform.chiffre2.Text = chiffre2d
                End If
                newform.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with equal chance. A result of 1 keeps the anchor's number first. Randomize
                ' reseeds from the system timer on every call.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    newform.chiffre1.Text = chiffre2d
                    newform.chiffre2.Text = chiffre1g
                Else
                    newform.chiffre1.Text = chiffre1g
                    newform.chiffre2.Text = chiffre2d
                End If
                newform.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    newform.chiffre1.Text = chiffre2d
                    newform.chiffre2.Text = chiffre1g
                Else
                    newform.chiffre1.Text = chiffre1g
                    newform.chiffre2.Text = chiffre2d
                End If
                newform.signe1.Text = ":"
            End If

            ' The second row pairs the right neighbour's left-edge number chiffre3g with
            ' chiffre1d, using the same sign and order rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    newform.chiffre3.Text = chiffre3g
                    newform.chiffre4.Text = chiffre1d
                    newform.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        newform.chiffre3.Text = chiffre3g
                        newform.chiffre4.Text = chiffre1d
                    Else
                        newform.chiffre3.Text = chiffre1d
                        newform.chiffre4.Text = chiffre3g
                    End If
                    newform.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        newform.chiffre3.Text = chiffre3g
                        newform.chiffre4.Text = chiffre1d
                    Else
                        newform.chiffre3.Text = chiffre1d
                        newform.chiffre4.Text = chiffre3g
                    End If
                    newform.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        newform.chiffre3.Text = chiffre3g
                        newform.chiffre4.Text = chiffre1d
                    Else
                        newform.chiffre3.Text = chiffre1d
                        newform.chiffre4.Text = chiffre3g
                    End If
                    newform.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the lower neighbour's number chiffre4h with chiffre1b, again
            ' with the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    newform.chiffre5.Text = chiffre4h
                    newform.chiffre6.Text = chiffre1b
                    newform.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        newform.chiffre5.Text = chiffre4h
                        newform.chiffre6.Text = chiffre1b
                    Else
                        newform.chiffre5.Text = chiffre1b
                        newform.chiffre6.Text = chiffre4h
                    End If
                    newform.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        newform.chiffre5.Text = chiffre4h
                        newform.chiffre6.Text = chiffre1b
                    Else
                        newform.chiffre5.Text = chiffre1b
                        newform.chiffre6.Text = chiffre4h
                    End If
                    newform.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        newform.chiffre5.Text = chiffre4h
                        newform.chiffre6.Text = chiffre1b
                    Else
                        newform.chiffre5.Text = chiffre1b
                        newform.chiffre6.Text = chiffre4h
                    End If
                    newform.signe3.Text = ":"
                End If
            End If
            ' A row with no matched neighbour shows "/" in both operands and in its result box,
            ' and the box is disabled so nothing can be typed there.
            If trd1 = 0 Then
                newform.chiffre3.Text = "/"
                newform.chiffre4.Text = "/"
                newform.resultat2.Text = "/"
                newform.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                newform.chiffre5.Text = "/"
                newform.chiffre6.Text = "/"
                newform.resultat3.Text = "/"
                newform.resultat3.Enabled = False
            End If
            ' With neither extra row present, total is disabled too, so only the first row's
            ' result remains to answer.
            If trd1 = 0 And trh1 = 0 Then
                newform.total.Text = "/"
                newform.total.Enabled = False
            End If

            ' When chiffremultiple is 1, m1 and m2 always get nombrechiffre followed by " x",
            ' since the first row always exists. m3 to m6 get it only for rows that matched; rows
            ' shown as "/" get no text here.
            If chiffremultiple = 1 Then
                newform.m1.Text = nombrechiffre & " x"
                newform.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    newform.m3.Text = nombrechiffre & " x"
                    newform.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    newform.m5.Text = nombrechiffre & " x"
                    newform.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second attempt, run only when the first found no snap. The tile is tried 30 pixels to
        ' the left of a placed tile, and the anchor's left edge ('g') is read.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 200, Top 100 and a drop at Left 165,
                                ' Top 108 give 165 - 170 = -5 and 108 - 100 = 8. Both are within
                                ' ±10, so the tile snaps to Left 170, Top 100.
                                If (triangle52_1.Top - ctrl.Top <= 10 And triangle52_1.Top - ctrl.Top >= -10) And (triangle52_1.Left - (ctrl.Left - 30) <= 10 And triangle52_1.Left - (ctrl.Left - 30) >= -10) Then
                                    ' As with every left edge in this handler, only codes 3 and 4
                                    ' are accepted.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle52_1.Top = ctrl.Top
                                        triangle52_1.Left = ctrl.Left - 30
                                        triangle52_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and nothing in
                                        ' this handler clears it again.
                                        gauche = 1
                                    Else
                                        ' Same rejection as in the first attempt: the tile goes
                                        ' back to triangle52_2's position, is still enabled, and
                                        ' the handler ends.
                                        triangle52_1.Top = triangle52_2.Top
                                        triangle52_1.Left = triangle52_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then
                'boucle pour le triangle2 droit'
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Here the neighbour is sought exactly 30 pixels to the left.
                                    ' Its right edge ('d') accepts codes 1 to 4, and its number
                                    ' chiffre3d is later paired with chiffre1g.
                                    If triangle52_1.Left - 30 = ctrl2.Left And triangle52_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The tile was disabled by this layout's snap, so the
                                            ' rejection re-enables it while sending it back.
                                            triangle52_1.Top = triangle52_2.Top
                                            triangle52_1.Left = triangle52_2.Left
                                            triangle52_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            If trg2 = 1 Then
                'boucle pour le triangle3 bashaut'
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' The tile below is matched as in the first layout, 53 pixels
                                    ' lower at the same Left, accepting codes 1 and 4 and storing
                                    ' chiffre4h.
                                    If triangle52_1.Top + 53 = ctrl3.Top And triangle52_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle52_1.Top = triangle52_2.Top
                                            triangle52_1.Left = triangle52_2.Left
                                            triangle52_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            For h = 1 To 61
                ' This overlap check runs even when trg2 is 0; in that case triangle52_1 is still
                ' at its raw drop position, and that position is what gets compared.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle52_1.Top = ctrl4.Top And triangle52_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle52_1" Then
                                    triangle52_1.Enabled = True
                                    triangle52_1.Top = triangle52_2.Top
                                    triangle52_1.Left = triangle52_2.Left
                                    triangle52_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next


            If trg2 = 1 Then
                ' This layout's form pairs the anchor's left-edge number chiffre2g with chiffre1d
                ' in the first row, and the left neighbour's chiffre3d with chiffre1g in the
                ' second.
                Dim newform As New calculseul
                newform.Show()
                If operation = 1 Then
                    newform.chiffre1.Text = chiffre2g
                    newform.chiffre2.Text = chiffre1d
                    newform.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        newform.chiffre1.Text = chiffre2g
                        newform.chiffre2.Text = chiffre1d
                    Else
                        newform.chiffre1.Text = chiffre1d
                        newform.chiffre2.Text = chiffre2g
                    End If
                    newform.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        newform.chiffre1.Text = chiffre2g
                        newform.chiffre2.Text = chiffre1d
                    Else
                        newform.chiffre1.Text = chiffre1d
                        newform.chiffre2.Text = chiffre2g
                    End If
                    newform.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        newform.chiffre1.Text = chiffre2g
                        newform.chiffre2.Text = chiffre1d
                    Else
                        newform.chiffre1.Text = chiffre1d
                        newform.chiffre2.Text = chiffre2g
                    End If
                    newform.signe1.Text = ":"
                End If

                ' The second row appears only when a left neighbour passed its code check.
                If trd2 = 1 Then
                    If operation = 1 Then
                        newform.chiffre3.Text = chiffre3d
                        newform.chiffre4.Text = chiffre1g
                        newform.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            newform.chiffre3.Text = chiffre3d
                            newform.chiffre4.Text = chiffre1g
                        Else
                            newform.chiffre3.Text = chiffre1g
                            newform.chiffre4.Text = chiffre3d
                        End If
                        newform.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            newform.chiffre3.Text = chiffre3d
                            newform.chiffre4.Text = chiffre1g
                        Else
                            newform.chiffre3.Text = chiffre1g
                            newform.chiffre4.Text = chiffre3d
                        End If
                        newform.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            newform.chiffre3.Text = chiffre3d
                            newform.chiffre4.Text = chiffre1g
                        Else
                            newform.chiffre3.Text = chiffre1g
                            newform.chiffre4.Text = chiffre3d
                        End If
                        newform.signe2.Text = ":"
                    End If

                End If
                ' The third row reuses chiffre4h from the tile below with chiffre1b, exactly as in
                ' the first layout.
                If trh2 = 1 Then
                    If operation = 1 Then
                        newform.chiffre5.Text = chiffre4h
                        newform.chiffre6.Text = chiffre1b
                        newform.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            newform.chiffre5.Text = chiffre4h
                            newform.chiffre6.Text = chiffre1b
                        Else
                            newform.chiffre5.Text = chiffre1b
                            newform.chiffre6.Text = chiffre4h
                        End If
                        newform.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            newform.chiffre5.Text = chiffre4h
                            newform.chiffre6.Text = chiffre1b
                        Else
                            newform.chiffre5.Text = chiffre1b
                            newform.chiffre6.Text = chiffre4h
                        End If
                        newform.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            newform.chiffre5.Text = chiffre4h
                            newform.chiffre6.Text = chiffre1b
                        Else
                            newform.chiffre5.Text = chiffre1b
                            newform.chiffre6.Text = chiffre4h
                        End If
                        newform.signe3.Text = ":"
                    End If
                End If
                ' Missing rows get "/" and disabled result boxes, and total is disabled when both
                ' extra rows are missing.
                If trd2 = 0 Then
                    newform.chiffre3.Text = "/"
                    newform.chiffre4.Text = "/"
                    newform.resultat2.Text = "/"
                    newform.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    newform.chiffre5.Text = "/"
                    newform.chiffre6.Text = "/"
                    newform.resultat3.Text = "/"
                    newform.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    newform.total.Text = "/"
                    newform.total.Enabled = False
                End If

                ' The m fields follow the same rule as in the first layout: m1 and m2 always, and
                ' the others only for rows that matched.
                If chiffremultiple = 1 Then
                    newform.m1.Text = nombrechiffre & " x"
                    newform.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        newform.m3.Text = nombrechiffre & " x"
                        newform.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        newform.m5.Text = nombrechiffre & " x"
                        newform.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' Third attempt, run only when neither side snap worked. The tile is tried 53 pixels above
        ' a placed tile, and that tile's top edge ('h') is read.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: an anchor at Top 300, Left 120 and a drop at Top 250,
                                ' Left 125 give 250 - 300 + 53 = 3 and 125 - 120 = 5. Both are
                                ' within ±10, so the tile snaps to Top 247, Left 120.
                                If (triangle52_1.Top - ctrl.Top + 53 <= 10 And triangle52_1.Top - ctrl.Top + 53 >= -10) And (triangle52_1.Left - ctrl.Left <= 10 And triangle52_1.Left - ctrl.Left >= -10) Then
                                    ' A top edge accepts only codes 1 and 4, the same as in the
                                    ' below-neighbour checks of the other layouts.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle52_1.Top = ctrl.Top - 53
                                        triangle52_1.Left = ctrl.Left
                                        triangle52_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle52_1.Top = triangle52_2.Top
                                        triangle52_1.Left = triangle52_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next


            If trg3 = 1 Then
                'boucle pour le triangle2 droit'
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The left neighbour is found exactly 30 pixels to the left;
                                    ' its right-edge number goes to chiffre3d and raises trd3.
                                    If triangle52_1.Left - 30 = ctrl2.Left And triangle52_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle52_1.Top = triangle52_2.Top
                                            triangle52_1.Left = triangle52_2.Left
                                            triangle52_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg3 = 1 Then
                'boucle pour le triangle3 basgauche'
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right neighbour is found exactly 30 pixels to the right;
                                    ' its left-edge number goes to chiffre3g, and it also raises
                                    ' trd3 rather than trh3.
                                    If triangle52_1.Left + 30 = ctrl3.Left And triangle52_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle52_1.Top = triangle52_2.Top
                                            triangle52_1.Left = triangle52_2.Left
                                            triangle52_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'boucle pour la fleche de retour'

            For h = 1 To 61
                ' The overlap check for this layout works the same way as in the others: any other
                ' placed odd-suffix tile at the identical position sends triangle52_1 back and
                ' re-enables it.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle52_1.Top = ctrl4.Top And triangle52_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle52_1" Then
                                    triangle52_1.Enabled = True
                                    triangle52_1.Top = triangle52_2.Top
                                    triangle52_1.Left = triangle52_2.Left
                                    triangle52_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next


            If trg3 = 1 Then
                ' This layout's first row pairs the lower tile's top-edge number chiffre2h with
                ' this tile's bottom operand chiffre1b.
                Dim newform As New calculseul
                newform.Show()
                If operation = 1 Then
                    newform.chiffre1.Text = chiffre2h
                    newform.chiffre2.Text = chiffre1b
                    newform.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        newform.chiffre1.Text = chiffre2h
                        newform.chiffre2.Text = chiffre1b
                    Else
                        newform.chiffre1.Text = chiffre1b
                        newform.chiffre2.Text = chiffre2h
                    End If
                    newform.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        newform.chiffre1.Text = chiffre2h
                        newform.chiffre2.Text = chiffre1b
                    Else
                        newform.chiffre1.Text = chiffre1b
                        newform.chiffre2.Text = chiffre2h
                    End If
                    newform.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        newform.chiffre1.Text = chiffre2h
                        newform.chiffre2.Text = chiffre1b
                    Else
                        newform.chiffre1.Text = chiffre1b
                        newform.chiffre2.Text = chiffre2h
                    End If
                    newform.signe1.Text = ":"
                End If

                ' The second row is filled when either side neighbour matched, using chiffre3d
                ' with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        newform.chiffre3.Text = chiffre3d
                        newform.chiffre4.Text = chiffre1g
                        newform.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            newform.chiffre3.Text = chiffre3d
                            newform.chiffre4.Text = chiffre1g
                        Else
                            newform.chiffre3.Text = chiffre1g
                            newform.chiffre4.Text = chiffre3d
                        End If
                        newform.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            newform.chiffre3.Text = chiffre3d
                            newform.chiffre4.Text = chiffre1g
                        Else
                            newform.chiffre3.Text = chiffre1g
                            newform.chiffre4.Text = chiffre3d
                        End If
                        newform.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            newform.chiffre3.Text = chiffre3d
                            newform.chiffre4.Text = chiffre1g
                        Else
                            newform.chiffre3.Text = chiffre1g
                            newform.chiffre4.Text = chiffre3d
                        End If
                        newform.signe2.Text = ":"
                    End If
                End If

                ' trh3 is cleared at the start and nothing in this layout sets it, so this block
                ' is skipped and the check further down fills the third row with "/".
                If trh3 = 1 Then
                    If operation = 1 Then
                        newform.chiffre5.Text = chiffre4h
                        newform.chiffre6.Text = chiffre1b
                        newform.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            newform.chiffre5.Text = chiffre4h
                            newform.chiffre6.Text = chiffre1b
                        Else
                            newform.chiffre5.Text = chiffre1b
                            newform.chiffre6.Text = chiffre4h
                        End If
                        newform.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            newform.chiffre5.Text = chiffre4h
                            newform.chiffre6.Text = chiffre1b
                        Else
                            newform.chiffre5.Text = chiffre1b
                            newform.chiffre6.Text = chiffre4h
                        End If
                        newform.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            newform.chiffre5.Text = chiffre4h
                            newform.chiffre6.Text = chiffre1b
                        Else
                            newform.chiffre5.Text = chiffre1b
                            newform.chiffre6.Text = chiffre4h
                        End If
                        newform.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    newform.chiffre3.Text = "/"
                    newform.chiffre4.Text = "/"
                    newform.resultat2.Text = "/"
                    newform.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    newform.chiffre5.Text = "/"
                    newform.chiffre6.Text = "/"
                    newform.resultat3.Text = "/"
                    newform.resultat3.Enabled = False
                End If
                ' total is disabled only when no side neighbour matched, because trh3 is always 0
                ' here.
                If trd3 = 0 And trh3 = 0 Then
                    newform.total.Text = "/"
                    newform.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    newform.m1.Text = nombrechiffre & " x"
                    newform.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        newform.m3.Text = nombrechiffre & " x"
                        newform.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        newform.m5.Text = nombrechiffre & " x"
                        newform.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If


        ' The counter grows only for a drop that snapped and passed every neighbour and overlap
        ' check; every rejection above leaves through Exit Sub before reaching this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no snap in any layout, the tile returns to triangle52_2's position. It was never
        ' disabled in this case, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle52_1.Top = triangle52_2.Top
            triangle52_1.Left = triangle52_2.Left
        End If
    End Sub

End Class
