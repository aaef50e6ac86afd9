' Handles the mouse release on the draggable piece triangle17_1. It tries to snap the piece next
' to a piece already placed on Panel1, checks each touching edge through the shared couleur value,
' and then opens a calculseul window with one sum per touching edge. Placement is tried in a fixed
' order: to the right of an anchor, then to its left, then on top of it, and each later attempt
' runs only if the earlier ones found nothing. The helpers are driven through form fields:
' couleur1 is written before couleur_triangle and couleur is read after it, and chiffre is written
' before chiffrage and chiffred, chiffreg or chiffreh is read after it. Any refused drop sends the
' piece back to triangle17_2's position and leaves the handler; an accepted one leaves the piece
' disabled on the grid and raises the counter.
Imports AxTransPicture
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle17_1_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle17_1.MouseUpEvent
        ' Button 2 is the right mouse button. A right-click does no placement at all: it hides
        ' this piece and brings triangle17_2 to the front in its place.
        If e.button = 2 Then
            triangle17_1.Visible = False

            triangle17_2.Visible = True
            triangle17_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag, but the placement logic below runs for any
        ' button other than 2.
        If e.button = 1 Then _mouseDown = False

        ' All nine flags are reset on every release. Suffixes 1, 2 and 3 belong to the three
        ' placement attempts. The g flag records that an anchor was found, and d and h record the
        ' extra neighbours matched in that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are this piece's own digits. The code pairs chiffre1g with the value read from a
        ' piece on its left, chiffre1d with one on its right, and chiffre1b with one below it.
        chiffre1g = 4
        chiffre1d = 5
        chiffre1b = 2


        ' Anchor scan over the names triangle1_2 to triangle61_6 with even suffixes 2, 4 and 6.
        ' This handler disables the piece it places, so only disabled controls count, and only
        ' those whose Top is above socle1.Top minus one piece height.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                ' Each generated name is found by walking all of Panel1's controls, so one scan
                ' makes 61 × 3 passes over the panel.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle5_2 gives "coul5_2d". The length of 12 just takes the rest
                            ' of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop must land within 10 pixels each way of the spot 30 pixels
                            ' right of the anchor, on the same Top. Example: anchor Left 100 and
                            ' drop Left 137 give 137 − 130 = 7, which is inside the window, so the
                            ' piece snaps to Left 130.
                            If triangle17_1.Top - ctrl.Top <= 10 And triangle17_1.Top - ctrl.Top >= -10 And triangle17_1.Left - (ctrl.Left + 30) <= 10 And triangle17_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 accepts a piece on this side. Any other
                                ' value returns the piece to triangle17_2's spot and ends the
                                ' handler, so nothing is counted.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The snap happens inside the scan, so anchors met later in
                                    ' the loop are tested against the snapped position, not the
                                    ' drop point. Disabling the piece gives it the same state the
                                    ' scans look for in other pieces.
                                    triangle17_1.Top = ctrl.Top
                                    triangle17_1.Left = ctrl.Left + 30
                                    triangle17_1.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle17_1.Top = triangle17_2.Top
                                    triangle17_1.Left = triangle17_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next

        Next
        ' A second neighbour is looked for only after an anchor was found. It is a placed piece
        ' exactly 30 pixels further right on the same row; equality is enough here because the
        ' snap has put the piece on exact coordinates. Its "g" value must give couleur 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle17_1.Left + 30 = ctrl2.Left And triangle17_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A refused neighbour undoes the snap: the piece goes back
                                        ' to triangle17_2's spot and is re-enabled so it can be
                                        ' dragged again.
                                        triangle17_1.Top = triangle17_2.Top
                                        triangle17_1.Left = triangle17_2.Left
                                        triangle17_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Piece below: a placed piece with the same Left and a Top exactly 53 pixels lower. It is
        ' read with suffix "h", accepted on couleur 1 or 4, and its value goes into chiffre4h for
        ' the third sum.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle17_1.Top + 53 = ctrl3.Top And triangle17_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle17_1.Top = triangle17_2.Top
                                        triangle17_1.Left = triangle17_2.Left
                                        triangle17_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard on the odd suffixes 1, 3 and 5. If a placed piece already sits on exactly
        ' this spot, the drop is refused. It runs before any calculseul window is built, so a
        ' refused drop never opens one and never reaches the counter. It also runs when no anchor
        ' was found, and then it tests the raw drop position.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle17_1.Top = ctrl4.Top And triangle17_1.Left = ctrl4.Left And ctrl4.Name <> "triangle17_1" Then
                                triangle17_1.Enabled = True
                                triangle17_1.Top = triangle17_2.Top
                                triangle17_1.Left = triangle17_2.Left
                                triangle17_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' One calculseul window is opened per accepted drop and filled row by row. Row 1 pairs the
        ' anchor's value with this piece's matching digit; rows 2 and 3 cover the optional
        ' neighbours.
        If trg1 = 1 Then
            Dim l As New calculseul
            l.Show()
            ' operation picks the sign: 1 is +, 2 is −, 3 is x and 4 is :. For addition the anchor
            ' value is always placed first.
            If operation = 1 Then
                l.chiffre1.Text = chiffre2d

                l.chiffre2.Text = chiffre1g
                l.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division the operand that compares greater goes first, so a
                ' 7 and a 4 show as 7 − 4 and never as 4 − 7.
                If chiffre2d > chiffre1g Then
                    l.chiffre1.Text = chiffre2d
                    l.chiffre2.Text = chiffre1g
                Else
                    l.chiffre1.Text = chiffre1g
                    l.chiffre2.Text = chiffre2d
                End If

                l.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' (2 − 1 + 1) × Rnd() + 1 lies in [1, 3), so Int returns 1 or 2 with even odds.
                ' For example, Rnd() = 0.7 gives Int(2.4) = 2, which swaps the two factors.
                mul = Int((2 - 1 + 1) * Rnd() + 1) ' le tableau peut être inversé si la multiplication aléatoirement demandée est 2 x 4.
                If mul = 1 Then
                    l.chiffre1.Text = chiffre2d
                    l.chiffre2.Text = chiffre1g
                Else
                    l.chiffre1.Text = chiffre1g
                    l.chiffre2.Text = chiffre2d
                End If
                l.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    l.chiffre1.Text = chiffre2d
                    l.chiffre2.Text = chiffre1g
                Else
                    l.chiffre1.Text = chiffre1g
                    l.chiffre2.Text = chiffre2d
                End If
                l.signe1.Text = ":"

            End If
            ' Row 2 is filled only when the right-hand neighbour matched. It pairs chiffre3g with
            ' chiffre1d under the same sign rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    l.chiffre3.Text = chiffre3g

                    l.chiffre4.Text = chiffre1d
                    l.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        l.chiffre3.Text = chiffre3g
                        l.chiffre4.Text = chiffre1d
                    Else
                        l.chiffre3.Text = chiffre1d
                        l.chiffre4.Text = chiffre3g
                    End If
                    l.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        l.chiffre3.Text = chiffre3g
                        l.chiffre4.Text = chiffre1d
                    Else
                        l.chiffre3.Text = chiffre1d
                        l.chiffre4.Text = chiffre3g
                    End If
                    l.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        l.chiffre3.Text = chiffre3g
                        l.chiffre4.Text = chiffre1d
                    Else
                        l.chiffre3.Text = chiffre1d
                        l.chiffre4.Text = chiffre3g
                    End If
                    l.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the value from the piece below, chiffre4h, with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    l.chiffre5.Text = chiffre4h
                    l.chiffre6.Text = chiffre1b
                    l.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        l.chiffre5.Text = chiffre4h
                        l.chiffre6.Text = chiffre1b
                    Else
                        l.chiffre5.Text = chiffre1b
                        l.chiffre6.Text = chiffre4h
                    End If
                    l.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        l.chiffre5.Text = chiffre4h
                        l.chiffre6.Text = chiffre1b
                    Else
                        l.chiffre5.Text = chiffre1b
                        l.chiffre6.Text = chiffre4h
                    End If
                    l.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        l.chiffre5.Text = chiffre4h
                        l.chiffre6.Text = chiffre1b
                    Else
                        l.chiffre5.Text = chiffre1b
                        l.chiffre6.Text = chiffre4h
                    End If
                    l.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour is shown as "/" in every field, and its result box is
            ' disabled so no answer can be typed there.
            If trd1 = 0 Then
                l.chiffre3.Text = "/"
                l.chiffre4.Text = "/"
                l.resultat2.Text = "/"

                l.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                l.chiffre5.Text = "/"
                l.chiffre6.Text = "/"

                l.resultat3.Text = "/"

                l.resultat3.Enabled = False
            End If
            ' With neither extra row present, the total box is closed too, which leaves only the
            ' first sum to answer.
            If trd1 = 0 And trh1 = 0 Then
                l.total.Text = "/"
                l.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand gets the prefix nombrechiffre & " x". Rows 2
            ' and 3 get it only when their neighbour matched, so the "/" rows stay bare.
            If chiffremultiple = 1 Then
                l.m1.Text = nombrechiffre & " x"
                l.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    l.m3.Text = nombrechiffre & " x"
                    l.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    l.m5.Text = nombrechiffre & " x"
                    l.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' Attempt two runs only when no anchor was found on the left. It tries to place the piece
        ' 30 pixels to the left of a placed piece.
        If trg1 = 0 Then


            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' In this attempt the anchor is read with suffix "g" and must give
                                ' couleur 3 or 4. Its value goes into chiffre2g, which is later
                                ' paired with chiffre1d.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is centred on ctrl.Left − 30. Example: anchor Left
                                ' 100 and drop Left 64 give 64 − 70 = −6, which is accepted, and
                                ' the piece snaps to Left 70.
                                If triangle17_1.Top - ctrl.Top <= 10 And triangle17_1.Top - ctrl.Top >= -10 And triangle17_1.Left - (ctrl.Left - 30) <= 10 And triangle17_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle17_1.Top = ctrl.Top
                                        triangle17_1.Left = ctrl.Left - 30
                                        triangle17_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, and this handler never
                                        ' reads it.
                                        gauche = 1
                                    Else
                                        triangle17_1.Top = triangle17_2.Top
                                        triangle17_1.Left = triangle17_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next

            Next
            ' The second neighbour is now on the other side, exactly 30 pixels left of the snapped
            ' piece. It is read with "d", accepted on couleur 2 or 4, and stored in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle17_1.Left - 30 = ctrl2.Left And triangle17_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle17_1.Top = triangle17_2.Top
                                            triangle17_1.Left = triangle17_2.Left
                                            triangle17_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece below uses the same 53-pixel rule as in attempt one and overwrites
            ' chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle17_1.Top + 53 = ctrl3.Top And triangle17_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle17_1.Top = triangle17_2.Top
                                            triangle17_1.Left = triangle17_2.Left
                                            triangle17_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap guard as in attempt one, run on the snapped position or,
            ' when nothing snapped, on the raw drop position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle17_1.Top = ctrl4.Top And triangle17_1.Left = ctrl4.Left And ctrl4.Name <> "triangle17_1" Then
                                    triangle17_1.Enabled = True
                                    triangle17_1.Top = triangle17_2.Top
                                    triangle17_1.Left = triangle17_2.Left
                                    triangle17_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The window for attempt two mirrors attempt one with the sides swapped. Row 1 pairs
            ' chiffre2g with chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row 3 is
            ' unchanged.
            If trg2 = 1 Then
                Dim m As New calculseul
                m.Show()
                If operation = 1 Then
                    m.chiffre1.Text = chiffre2g

                    m.chiffre2.Text = chiffre1d
                    m.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        m.chiffre1.Text = chiffre2g
                        m.chiffre2.Text = chiffre1d
                    Else
                        m.chiffre1.Text = chiffre1d
                        m.chiffre2.Text = chiffre2g
                    End If

                    m.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    ' The draw again gives 1 or 2, and 2 puts this piece's digit chiffre1d first.
                    mul = Int((2 - 1 + 1) * Rnd() + 1) ' le tableau peut être inversé si la multiplication aléatoirement demandée est 2 x 4.
                    If mul = 1 Then
                        m.chiffre1.Text = chiffre2g
                        m.chiffre2.Text = chiffre1d
                    Else
                        m.chiffre1.Text = chiffre1d
                        m.chiffre2.Text = chiffre2g
                    End If
                    m.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        m.chiffre1.Text = chiffre2g
                        m.chiffre2.Text = chiffre1d
                    Else
                        m.chiffre1.Text = chiffre1d
                        m.chiffre2.Text = chiffre2g
                    End If
                    m.signe1.Text = ":"

                End If
                ' Row 2 here uses the neighbour found 30 pixels to the left.
                If trd2 = 1 Then
                    If operation = 1 Then
                        m.chiffre3.Text = chiffre3d

                        m.chiffre4.Text = chiffre1g
                        m.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            m.chiffre3.Text = chiffre3d
                            m.chiffre4.Text = chiffre1g
                        Else
                            m.chiffre3.Text = chiffre1g
                            m.chiffre4.Text = chiffre3d
                        End If

                        m.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1) ' le tableau peut être inversé si la multiplication aléatoirement demandée est 2 x 4.
                        If mul = 1 Then
                            m.chiffre3.Text = chiffre3d
                            m.chiffre4.Text = chiffre1g
                        Else
                            m.chiffre3.Text = chiffre1g
                            m.chiffre4.Text = chiffre3d
                        End If
                        m.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            m.chiffre3.Text = chiffre3d
                            m.chiffre4.Text = chiffre1g
                        Else
                            m.chiffre3.Text = chiffre1g
                            m.chiffre4.Text = chiffre3d
                        End If
                        m.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        m.chiffre5.Text = chiffre4h
                        m.chiffre6.Text = chiffre1b
                        m.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            m.chiffre5.Text = chiffre4h
                            m.chiffre6.Text = chiffre1b
                        Else
                            m.chiffre5.Text = chiffre1b
                            m.chiffre6.Text = chiffre4h
                        End If
                        m.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            m.chiffre5.Text = chiffre4h
                            m.chiffre6.Text = chiffre1b
                        Else
                            m.chiffre5.Text = chiffre1b
                            m.chiffre6.Text = chiffre4h
                        End If
                        m.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            m.chiffre5.Text = chiffre4h
                            m.chiffre6.Text = chiffre1b
                        Else
                            m.chiffre5.Text = chiffre1b
                            m.chiffre6.Text = chiffre4h
                        End If
                        m.signe3.Text = ":"

                    End If
                End If
                ' Absent rows get the same "/" filling and disabled result boxes as in the first
                ' window.
                If trd2 = 0 Then
                    m.chiffre3.Text = "/"
                    m.chiffre4.Text = "/"
                    m.resultat2.Text = "/"

                    m.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    m.chiffre5.Text = "/"
                    m.chiffre6.Text = "/"

                    m.resultat3.Text = "/"

                    m.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    m.total.Text = "/"
                    m.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    m.m1.Text = nombrechiffre & " x"
                    m.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        m.m3.Text = nombrechiffre & " x"
                        m.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        m.m5.Text = nombrechiffre & " x"
                        m.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Attempt three runs only when both side attempts failed. It tries to sit the piece
        ' directly on top of a placed one.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor is read with suffix "h" here, because this piece will
                                ' sit above it.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 compares the drop Top with ctrl.Top − 53, the row
                                ' above the anchor. Example: anchor Top 200 and drop Top 150 give
                                ' 150 − 200 + 53 = 3, which is accepted, and the piece snaps to
                                ' Top 147 on the anchor's Left.
                                If triangle17_1.Top - ctrl.Top + 53 <= 10 And triangle17_1.Top - ctrl.Top + 53 >= -10 And triangle17_1.Left - ctrl.Left <= 10 And triangle17_1.Left - ctrl.Left >= -10 Then
                                    ' Only couleur 1 or 4 accepts a piece above. The value goes
                                    ' into chiffre2h, which is later paired with chiffre1b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle17_1.Top = ctrl.Top - 53
                                        triangle17_1.Left = ctrl.Left
                                        triangle17_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle17_1.Top = triangle17_2.Top
                                        triangle17_1.Left = triangle17_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next

            Next
            ' Left neighbour on the snapped row: exactly 30 pixels left, suffix "d", couleur 2 or
            ' 4, stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle17_1.Left - 30 = ctrl2.Left And triangle17_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle17_1.Top = triangle17_2.Top
                                            triangle17_1.Left = triangle17_2.Left
                                            triangle17_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Right neighbour on the snapped row: exactly 30 pixels right, suffix "g", couleur 3
            ' or 4. A match stores chiffre3g and sets the same trd3 flag as the left neighbour.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle17_1.Left + 30 = ctrl3.Left And triangle17_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle17_1.Top = triangle17_2.Top
                                            triangle17_1.Left = triangle17_2.Left
                                            triangle17_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the overlap guard again, before the window for attempt three is built.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle17_1.Top = ctrl4.Top And triangle17_1.Left = ctrl4.Left And ctrl4.Name <> "triangle17_1" Then
                                    triangle17_1.Enabled = True
                                    triangle17_1.Top = triangle17_2.Top
                                    triangle17_1.Left = triangle17_2.Left
                                    triangle17_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The window for attempt three pairs chiffre2h with chiffre1b in row 1 and chiffre3d
            ' with chiffre1g in row 2. Row 3 is filled only when trh3 is 1.
            If trg3 = 1 Then

                Dim o As New calculseul
                o.Show()
                If operation = 1 Then
                    o.chiffre1.Text = chiffre2h

                    o.chiffre2.Text = chiffre1b
                    o.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        o.chiffre1.Text = chiffre2h
                        o.chiffre2.Text = chiffre1b
                    Else
                        o.chiffre1.Text = chiffre1b
                        o.chiffre2.Text = chiffre2h
                    End If

                    o.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    ' The draw again gives 1 or 2, and 2 puts chiffre1b first.
                    mul = Int((2 - 1 + 1) * Rnd() + 1) ' le tableau peut être inversé si la multiplication aléatoirement demandée est 2 x 4.
                    If mul = 1 Then
                        o.chiffre1.Text = chiffre2h
                        o.chiffre2.Text = chiffre1b
                    Else
                        o.chiffre1.Text = chiffre1b
                        o.chiffre2.Text = chiffre2h
                    End If
                    o.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        o.chiffre1.Text = chiffre2h
                        o.chiffre2.Text = chiffre1b
                    Else
                        o.chiffre1.Text = chiffre1b
                        o.chiffre2.Text = chiffre2h
                    End If
                    o.signe1.Text = ":"

                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        o.chiffre3.Text = chiffre3d

                        o.chiffre4.Text = chiffre1g
                        o.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            o.chiffre3.Text = chiffre3d
                            o.chiffre4.Text = chiffre1g
                        Else
                            o.chiffre3.Text = chiffre1g
                            o.chiffre4.Text = chiffre3d
                        End If

                        o.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1) ' le tableau peut être inversé si la multiplication aléatoirement demandée est 2 x 4.
                        If mul = 1 Then
                            o.chiffre3.Text = chiffre3d
                            o.chiffre4.Text = chiffre1g
                        Else
                            o.chiffre3.Text = chiffre1g
                            o.chiffre4.Text = chiffre3d
                        End If
                        o.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            o.chiffre3.Text = chiffre3d
                            o.chiffre4.Text = chiffre1g
                        Else
                            o.chiffre3.Text = chiffre1g
                            o.chiffre4.Text = chiffre3d
                        End If
                        o.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        o.chiffre5.Text = chiffre4h
                        o.chiffre6.Text = chiffre1b
                        o.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            o.chiffre5.Text = chiffre4h
                            o.chiffre6.Text = chiffre1b
                        Else
                            o.chiffre5.Text = chiffre1b
                            o.chiffre6.Text = chiffre4h
                        End If
                        o.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            o.chiffre5.Text = chiffre4h
                            o.chiffre6.Text = chiffre1b
                        Else
                            o.chiffre5.Text = chiffre1b
                            o.chiffre6.Text = chiffre4h
                        End If
                        o.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            o.chiffre5.Text = chiffre4h
                            o.chiffre6.Text = chiffre1b
                        Else
                            o.chiffre5.Text = chiffre1b
                            o.chiffre6.Text = chiffre4h
                        End If
                        o.signe3.Text = ":"

                    End If
                End If
                ' Absent rows are filled with "/" and their result boxes disabled, as in the other
                ' two windows.
                If trd3 = 0 Then
                    o.chiffre3.Text = "/"
                    o.chiffre4.Text = "/"
                    o.resultat2.Text = "/"
                    o.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    o.chiffre5.Text = "/"
                    o.chiffre6.Text = "/"

                    o.resultat3.Text = "/"

                    o.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    o.total.Text = "/"
                    o.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    o.m1.Text = nombrechiffre & " x"
                    o.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        o.m3.Text = nombrechiffre & " x"
                        o.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        o.m5.Text = nombrechiffre & " x"
                        o.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' This is reached only when no Exit Sub fired, so the counter grows by exactly one per
        ' accepted drop and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' With no anchor on any side, the piece returns to triangle17_2's spot. It stays enabled
        ' because it was never disabled on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle17_1.Top = triangle17_2.Top
            triangle17_1.Left = triangle17_2.Left
        End If
    End Sub
End Class
