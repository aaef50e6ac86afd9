' Handles the release of the draggable tile triangle39_5 on the Panel1 board: it tries to snap the
' tile next to an already placed tile, then builds an arithmetic exercise from the numbers on the
' edges that touch. Three anchor placements are tried in a fixed order: beside the right side of a
' placed tile, beside its left side, then directly above it. A later placement is tried only when
' every earlier one found no anchor. Once anchored, exact-coordinate scans look for more placed
' neighbours, an overlap scan refuses a spot already held by an odd-suffixed tile, and a
' calculseul form gets one row per touching edge. Colour codes and edge numbers pass through the
' shared fields couleur1/couleur and chiffre/chiffreg/chiffred/chiffreh, so each name must be set
' right before its couleur_triangle or chiffrage call. Any refusal puts the tile back at
' triangle39_2's position, while a completed placement raises the shared compteurtriangle counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs whenever a mouse button is released over triangle39_5. Only button value 2 takes the
    ''' early exit, so any other value, not just 1, goes through the whole placement logic below.
    ''' </summary>
    Private Sub triangle39_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle39_5.MouseUpEvent
        ' The right button swaps this tile for triangle39_6 and brings that one to the front. The
        ' placement check below does not run afterwards.
        If e.button = 2 Then
            triangle39_5.Visible = False
            triangle39_6.Visible = True
            triangle39_6.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only the left button ends the drag state; other non-right buttons reach placement
            ' with _mouseDown left as it was.
            _mouseDown = False
        End If
        ' Per-release flags. trg1, trg2 and trg3 mark which anchor placement succeeded (right of,
        ' left of, or above a placed tile), and the trd and trh flags mark extra neighbours found
        ' afterwards. They must start at 0 because later branches test them for 0 to decide what
        ' to try next and which form rows to blank out.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge numbers of this tile. chiffre1g is paired with the number of a tile touching
        ' its left side, chiffre1d with one touching its right side, and chiffre1b with one
        ' touching its bottom when the exercise rows are filled.
        chiffre1g = 9
        chiffre1d = 3
        chiffre1b = 6
        ' First anchor search. It walks every name triangle<a>_<b> for a in 1..61 and b in 2, 4,
        ' 6, and for each name it scans all of Panel1.Controls, which makes 183 full passes over
        ' the panel. Only even-suffixed tiles can serve as anchors.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only tiles already placed (disabled) count, and only those whose Top is
                        ' above socle1.Top minus one tile height; tiles at or below that line are
                        ' skipped.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid(triangle, 9, 12) drops the eight-character prefix "triangle", so
                            ' triangle12_4 gives coul12_4d. The d-suffixed key is the one used
                            ' whenever this tile ends up to the right of the placed tile, and
                            ' couleur is tested after couleur_triangle runs.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of ±10 px around the spot 30 px right of the placed tile
                            ' at the same Top. Example: a placed tile at Left 100, Top 200 and
                            ' this tile dropped at Left 135, Top 195 give differences 5 and -5,
                            ' both inside, so the tile snaps to Left 130, Top 200. At Left 145 the
                            ' difference is 15 and the tile does not snap.
                            If triangle39_5.Top - ctrl.Top <= 10 And triangle39_5.Top - ctrl.Top >= -10 And triangle39_5.Left - (ctrl.Left + 30) <= 10 And triangle39_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 3 or 4 are accepted on this edge. Every edge
                                ' test in this handler accepts 4 next to its own code, and a
                                ' mismatch inside the window sends the tile back and ends the
                                ' handler with nothing counted.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is set just before chiffrage, and chiffred is copied
                                    ' into chiffre2d right away so the value outlives the later
                                    ' chiffrage calls, whose results are also read from these
                                    ' shared fields.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is required, because the
                                    ' neighbour and overlap scans below compare positions with =
                                    ' and no tolerance. Disabling the tile marks it as placed,
                                    ' which is the same Enabled = False test these scans apply to
                                    ' other tiles.
                                    triangle39_5.Top = ctrl.Top
                                    triangle39_5.Left = ctrl.Left + 30
                                    triangle39_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The tile goes back to triangle39_2's position, and Enabled
                                    ' is left as it was.
                                    triangle39_5.Top = triangle39_2.Top
                                    triangle39_5.Left = triangle39_2.Left
                                    Exit Sub
                                End If
                            End If


                        End If
                    End If
                Next
            Next
        Next
        ' Right-hand neighbour of the anchored tile. A placed even tile exactly 30 px to its right
        ' on the same Top supplies a second row from its g key. For example, a tile snapped at
        ' Left 130 matches a neighbour at Left 160.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor scan, the neighbour scans skip the socle height
                            ' filter, so any placed even tile can match.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle39_5.Left + 30 = ctrl2.Left And triangle39_5.Top = ctrl2.Top Then
                                    ' A neighbour with the wrong colour undoes the whole
                                    ' placement, including re-enabling the tile, even though the
                                    ' anchor matched.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle39_5.Top = triangle39_2.Top
                                        triangle39_5.Left = triangle39_2.Left
                                        triangle39_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Lower neighbour. A placed even tile whose Top is exactly 53 px below this tile's Top,
        ' with the same Left, supplies the third row from its h key. For example, a tile at Top
        ' 200 matches one at Top 253.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle39_5.Top + 53 = ctrl3.Top And triangle39_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle39_5.Top = triangle39_2.Top
                                        triangle39_5.Left = triangle39_2.Left
                                        triangle39_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check against the odd-suffixed tiles _1, _3 and _5. If a placed one already sits
        ' at exactly this tile's Top and Left, the spot is taken and the tile goes back. The check
        ' runs even when trg1 is 0, and it has to follow the snap for exact equality to hit. The
        ' name test keeps this tile, which has just been disabled at that very spot, from matching
        ' itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle39_5.Top = ctrl4.Top And triangle39_5.Left = ctrl4.Left And ctrl4.Name <> "triangle39_5" Then
                                triangle39_5.Enabled = True
                                triangle39_5.Top = triangle39_2.Top
                                triangle39_5.Left = triangle39_2.Left
                                triangle39_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' One calculseul form per completed placement. Row 1 always pairs the anchor's number with
        ' this tile's facing edge, and rows 2 and 3 are filled only when trd1 or trh1 matched.
        If trg1 = 1 Then
            Dim calcul3 = New calculseul
            ' Show comes before the labels are filled, so the fields are written on the already
            ' visible form.
            calcul3.Show()

            ' operation selects the exercise: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division, with the sign label set to match. Any other value leaves row 1's labels
            ' untouched by this handler.
            If operation = 1 Then
                calcul3.chiffre1.Text = chiffre2d
                calcul3.chiffre2.Text = chiffre1g
                calcul3.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction and division put the larger value first by the > comparison. With
                ' chiffre2d 4 and chiffre1g 9 the row reads 9 - 4, and on a tie the Else branch
                ' puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g
                Else
                    calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d
                End If
                calcul3.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the operand order is random. Rnd() lies in [0, 1), so Int(2 *
                ' Rnd() + 1) is 1 or 2 with even odds, and 1 keeps the neighbour's number first.
                ' Randomize with no argument reseeds from the system timer each time.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g
                Else
                    calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d
                End If
                calcul3.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g
                Else
                    calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d
                End If
                calcul3.signe1.Text = ":"
            End If
            ' Row 2 pairs the right-hand neighbour's number chiffre3g with chiffre1d, using the
            ' same per-operation ordering as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul3.chiffre3.Text = chiffre3g
                    calcul3.chiffre4.Text = chiffre1d
                    calcul3.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul3.chiffre3.Text = chiffre3g
                        calcul3.chiffre4.Text = chiffre1d
                    Else
                        calcul3.chiffre3.Text = chiffre1d
                        calcul3.chiffre4.Text = chiffre3g
                    End If
                    calcul3.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre3.Text = chiffre3g
                        calcul3.chiffre4.Text = chiffre1d
                    Else
                        calcul3.chiffre3.Text = chiffre1d
                        calcul3.chiffre4.Text = chiffre3g
                    End If
                    calcul3.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul3.chiffre3.Text = chiffre3g
                        calcul3.chiffre4.Text = chiffre1d
                    Else
                        calcul3.chiffre3.Text = chiffre1d
                        calcul3.chiffre4.Text = chiffre3g
                    End If
                    calcul3.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's number chiffre4h with this tile's bottom number
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul3.chiffre5.Text = chiffre4h
                    calcul3.chiffre6.Text = chiffre1b
                    calcul3.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                    Else
                        calcul3.chiffre5.Text = chiffre1b
                        calcul3.chiffre6.Text = chiffre4h
                    End If
                    calcul3.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                    Else
                        calcul3.chiffre5.Text = chiffre1b
                        calcul3.chiffre6.Text = chiffre4h
                    End If
                    calcul3.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                    Else
                        calcul3.chiffre5.Text = chiffre1b
                        calcul3.chiffre6.Text = chiffre4h
                    End If
                    calcul3.signe3.Text = ":"
                End If
            End If
            ' Absent rows show "/" and have their result box disabled. total is disabled only when
            ' rows 2 and 3 are both absent, which leaves a single-row exercise.
            If trd1 = 0 Then
                calcul3.chiffre3.Text = "/"
                calcul3.chiffre4.Text = "/"
                calcul3.resultat2.Text = "/"
                calcul3.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul3.chiffre5.Text = "/"
                calcul3.chiffre6.Text = "/"
                calcul3.resultat3.Text = "/"
                calcul3.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calcul3.total.Text = "/"
                calcul3.total.Enabled = False
            End If
            'multiplication à chiffres
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each present row's m labels get nombrechiffre
                ' followed by " x", so nombrechiffre 3 gives "3 x". Labels of absent rows are not
                ' touched.
                calcul3.m1.Text = nombrechiffre & " x"
                calcul3.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul3.m3.Text = nombrechiffre & " x"
                    calcul3.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul3.m5.Text = nombrechiffre & " x"
                    calcul3.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second anchor attempt, made only when no right-side anchor was found. The tile may sit
        ' 30 px to the left of a placed even tile and is matched against that tile's g key with
        ' codes 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a placed tile at Left 200, Top 100 and this tile at
                                ' Left 176, Top 104 give differences 6 and 4, so the tile snaps to
                                ' Left 170, Top 100.
                                If triangle39_5.Top - ctrl.Top <= 10 And triangle39_5.Top - ctrl.Top >= -10 And triangle39_5.Left - (ctrl.Left - 30) <= 10 And triangle39_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle39_5.Top = ctrl.Top
                                        triangle39_5.Left = ctrl.Left - 30
                                        triangle39_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is never reset by
                                        ' this handler, so it keeps its value into later releases.
                                        gauche = 1
                                    Else
                                        triangle39_5.Top = triangle39_2.Top
                                        triangle39_5.Left = triangle39_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the tile now left of its anchor, a placed even tile exactly 30 px further left
            ' on the same Top is its left-hand neighbour. That tile's d key (codes 3 or 4)
            ' supplies chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle39_5.Left - 30 = ctrl2.Left And triangle39_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle39_5.Top = triangle39_2.Top
                                            triangle39_5.Left = triangle39_2.Left
                                            triangle39_5.Enabled = True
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
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' Same lower-neighbour test as for the first anchor, writing
                                    ' the shared chiffre4h and setting trh2.
                                    If triangle39_5.Top + 53 = ctrl3.Top And triangle39_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle39_5.Top = triangle39_2.Top
                                            triangle39_5.Left = triangle39_2.Left
                                            triangle39_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated for this placement, so a spot already holding a placed
            ' odd tile is refused before any form opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_5.Top = ctrl4.Top And triangle39_5.Left = ctrl4.Left And ctrl4.Name <> "triangle39_5" Then
                                    triangle39_5.Enabled = True
                                    triangle39_5.Top = triangle39_2.Top
                                    triangle39_5.Left = triangle39_2.Left
                                    triangle39_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows here pair chiffre2g with chiffre1d (anchor on the right), chiffre3d with
            ' chiffre1g (neighbour on the left) and chiffre4h with chiffre1b (neighbour below).
            ' Each operation uses the same ordering rules as in the first form.
            If trg2 = 1 Then
                Dim calcul4 = New calculseul
                calcul4.Show()

                If operation = 1 Then
                    calcul4.chiffre1.Text = chiffre2g
                    calcul4.chiffre2.Text = chiffre1d
                    calcul4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul4.chiffre1.Text = chiffre2g
                        calcul4.chiffre2.Text = chiffre1d
                    Else
                        calcul4.chiffre1.Text = chiffre1d
                        calcul4.chiffre2.Text = chiffre2g
                    End If
                    calcul4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own Rnd value, so rows in one form may come out in
                    ' different operand orders.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul4.chiffre1.Text = chiffre2g
                        calcul4.chiffre2.Text = chiffre1d
                    Else
                        calcul4.chiffre1.Text = chiffre1d
                        calcul4.chiffre2.Text = chiffre2g
                    End If
                    calcul4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul4.chiffre1.Text = chiffre2g
                        calcul4.chiffre2.Text = chiffre1d
                    Else
                        calcul4.chiffre1.Text = chiffre1d
                        calcul4.chiffre2.Text = chiffre2g
                    End If
                    calcul4.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul4.chiffre3.Text = chiffre3d
                        calcul4.chiffre4.Text = chiffre1g
                        calcul4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else
                            calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d
                        End If
                        calcul4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else
                            calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d
                        End If
                        calcul4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else
                            calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d
                        End If
                        calcul4.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul4.chiffre5.Text = chiffre4h
                        calcul4.chiffre6.Text = chiffre1b
                        calcul4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul4.chiffre5.Text = chiffre4h
                            calcul4.chiffre6.Text = chiffre1b
                        Else
                            calcul4.chiffre5.Text = chiffre1b
                            calcul4.chiffre6.Text = chiffre4h
                        End If
                        calcul4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul4.chiffre5.Text = chiffre4h
                            calcul4.chiffre6.Text = chiffre1b
                        Else
                            calcul4.chiffre5.Text = chiffre1b
                            calcul4.chiffre6.Text = chiffre4h
                        End If
                        calcul4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul4.chiffre5.Text = chiffre4h
                            calcul4.chiffre6.Text = chiffre1b
                        Else
                            calcul4.chiffre5.Text = chiffre1b
                            calcul4.chiffre6.Text = chiffre4h
                        End If
                        calcul4.signe3.Text = ":"
                    End If
                End If
                ' Absent rows are blanked with "/" in the same way as for the first placement.
                If trd2 = 0 Then
                    calcul4.chiffre3.Text = "/"
                    calcul4.chiffre4.Text = "/"
                    calcul4.resultat2.Text = "/"
                    calcul4.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul4.chiffre5.Text = "/"
                    calcul4.chiffre6.Text = "/"
                    calcul4.resultat3.Text = "/"
                    calcul4.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul4.total.Text = "/"
                    calcul4.total.Enabled = False
                End If
                'multiplication à chiffres
                If chiffremultiple = 1 Then
                    calcul4.m1.Text = nombrechiffre & " x"
                    calcul4.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul4.m3.Text = nombrechiffre & " x"
                        calcul4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul4.m5.Text = nombrechiffre & " x"
                        calcul4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third anchor attempt, made only when both side attempts failed. The tile may sit
        ' directly above a placed even tile and is matched against that tile's h key with codes 1
        ' or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The window is ±10 px around Top = ctrl.Top - 53 and the same
                                ' Left. Example: a placed tile at Top 300, Left 100 and this tile
                                ' at Top 250, Left 104 give 250 - 300 + 53 = 3 and a Left
                                ' difference of 4, so the tile snaps to Top 247, Left 100.
                                If triangle39_5.Top - ctrl.Top + 53 <= 10 And triangle39_5.Top - ctrl.Top + 53 >= -10 And triangle39_5.Left - ctrl.Left <= 10 And triangle39_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle39_5.Top = ctrl.Top - 53
                                        triangle39_5.Left = ctrl.Left
                                        triangle39_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle39_5.Top = triangle39_2.Top
                                        triangle39_5.Left = triangle39_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-hand neighbour of the raised tile: a placed even tile exactly 30 px to its left
            ' on the same Top, checked on its d key with codes 3 or 4, into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle39_5.Left - 30 = ctrl2.Left And triangle39_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle39_5.Top = triangle39_2.Top
                                            triangle39_5.Left = triangle39_2.Left
                                            triangle39_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-hand neighbour: a placed even tile exactly 30 px to its right, checked on its
            ' g key with codes 2 or 4, into chiffre3g. It sets trd3, the same flag the left-hand
            ' check uses.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle39_5.Left + 30 = ctrl3.Left And triangle39_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle39_5.Top = triangle39_2.Top
                                            triangle39_5.Left = triangle39_2.Left
                                            triangle39_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap check for the raised placement, run after both neighbour scans and before
            ' the form opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_5.Top = ctrl4.Top And triangle39_5.Left = ctrl4.Left And ctrl4.Name <> "triangle39_5" Then
                                    triangle39_5.Enabled = True
                                    triangle39_5.Top = triangle39_2.Top
                                    triangle39_5.Left = triangle39_2.Left
                                    triangle39_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this form row 1 pairs the lower anchor's top number chiffre2h with this tile's
            ' bottom number chiffre1b.
            If trg3 = 1 Then
                Dim calcul5 = New calculseul
                calcul5.Show()

                If operation = 1 Then
                    calcul5.chiffre1.Text = chiffre2h
                    calcul5.chiffre2.Text = chiffre1b
                    calcul5.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul5.chiffre1.Text = chiffre2h
                        calcul5.chiffre2.Text = chiffre1b
                    Else
                        calcul5.chiffre1.Text = chiffre1b
                        calcul5.chiffre2.Text = chiffre2h
                    End If
                    calcul5.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul5.chiffre1.Text = chiffre2h
                        calcul5.chiffre2.Text = chiffre1b
                    Else
                        calcul5.chiffre1.Text = chiffre1b
                        calcul5.chiffre2.Text = chiffre2h
                    End If
                    calcul5.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul5.chiffre1.Text = chiffre2h
                        calcul5.chiffre2.Text = chiffre1b
                    Else
                        calcul5.chiffre1.Text = chiffre1b
                        calcul5.chiffre2.Text = chiffre2h
                    End If
                    calcul5.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul5.chiffre3.Text = chiffre3d
                        calcul5.chiffre4.Text = chiffre1g
                        calcul5.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul5.chiffre3.Text = chiffre3d
                            calcul5.chiffre4.Text = chiffre1g
                        Else
                            calcul5.chiffre3.Text = chiffre1g
                            calcul5.chiffre4.Text = chiffre3d
                        End If
                        calcul5.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul5.chiffre3.Text = chiffre3d
                            calcul5.chiffre4.Text = chiffre1g
                        Else
                            calcul5.chiffre3.Text = chiffre1g
                            calcul5.chiffre4.Text = chiffre3d
                        End If
                        calcul5.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul5.chiffre3.Text = chiffre3d
                            calcul5.chiffre4.Text = chiffre1g
                        Else
                            calcul5.chiffre3.Text = chiffre1g
                            calcul5.chiffre4.Text = chiffre3d
                        End If
                        calcul5.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul5.chiffre5.Text = chiffre4h
                        calcul5.chiffre6.Text = chiffre1b
                        calcul5.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul5.chiffre5.Text = chiffre4h
                            calcul5.chiffre6.Text = chiffre1b
                        Else
                            calcul5.chiffre5.Text = chiffre1b
                            calcul5.chiffre6.Text = chiffre4h
                        End If
                        calcul5.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul5.chiffre5.Text = chiffre4h
                            calcul5.chiffre6.Text = chiffre1b
                        Else
                            calcul5.chiffre5.Text = chiffre1b
                            calcul5.chiffre6.Text = chiffre4h
                        End If
                        calcul5.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul5.chiffre5.Text = chiffre4h
                            calcul5.chiffre6.Text = chiffre1b
                        Else
                            calcul5.chiffre5.Text = chiffre1b
                            calcul5.chiffre6.Text = chiffre4h
                        End If
                        calcul5.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calcul5.chiffre3.Text = "/"
                    calcul5.chiffre4.Text = "/"
                    calcul5.resultat2.Text = "/"
                    calcul5.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul5.chiffre5.Text = "/"
                    calcul5.chiffre6.Text = "/"
                    calcul5.resultat3.Text = "/"
                    calcul5.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul5.total.Text = "/"
                    calcul5.total.Enabled = False
                End If
                'multiplication à chiffres
                If chiffremultiple = 1 Then
                    calcul5.m1.Text = nombrechiffre & " x"
                    calcul5.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul5.m3.Text = nombrechiffre & " x"
                        calcul5.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul5.m5.Text = nombrechiffre & " x"
                        calcul5.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' compteurtriangle counts completed placements. Every refusal leaves through an earlier
        ' Exit Sub, so only a release that ends anchored, with no colour mismatch or overlap, adds
        ' one. compteur shows the running count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' No attempt found an anchor, so the tile returns to triangle39_2's position. Enabled was
        ' not changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle39_5.Top = triangle39_2.Top
            triangle39_5.Left = triangle39_2.Left
        End If
    End Sub

End Class
