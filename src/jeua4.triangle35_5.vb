' Handles the release of the draggable piece triangle35_5 on the jeua4 board. It tries to snap the
' piece next to a piece already placed in Panel1, checks the colour of each edge that touches a
' neighbour, and opens a calculseul window with one arithmetic row per matched edge. Placement is
' tried in a fixed order: first to the right of a placed piece, then to its left, then on top of
' it. Only the first direction that snaps is followed. If any edge colour does not fit, or the
' snapped spot lands on another placed odd-numbered piece, the piece goes back to triangle35_2's
' position and the handler returns. Class fields carry the state between steps: couleur_triangle
' is called right after couleur1 is set and before couleur is read, and chiffrage is called right
' after chiffre is set and before chiffred, chiffreg or chiffreh is read.
Imports AxTransPicture
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Any button other than 2 runs the whole placement pass below. The trg, trd and trh flags are
    ''' reset at the start, but the chiffre2d…chiffre4h fields are only written when their edge
    ''' matches, so they keep values from earlier drops until then.
    ''' </summary>
    Private Sub triangle35_5_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle35_5.MouseUpEvent
        ' There is one calculseul window per placement direction: y when the piece sits right of
        ' an anchor, x when it sits left of one, z when it sits on top of one. Each is created
        ' only after a successful snap.
        Dim y As calculseul
        Dim x As calculseul
        Dim z As calculseul


        ' A right click swaps this piece for triangle35_6, brought to the front so it is drawn
        ' over the pieces around it. The rest of the handler does not run after the swap.
        If e.button = 2 Then
            triangle35_5.Visible = False
            triangle35_6.Visible = True
            triangle35_6.BringToFront()
            Exit Sub
        End If


        ' Releasing the left button ends the drag. The placement logic below runs for any button but
        ' the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' trgN records that branch N found an anchor and snapped to it. trdN and trhN record the
        ' extra neighbours found afterwards, and they decide which calculator rows get numbers.
        ' All are cleared on every release so matches from one drop never carry into the next.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own values. 3 is paired with a neighbour on its left (chiffre2d
        ' or chiffre3d), 9 with a neighbour on its right (chiffre2g or chiffre3g), and 4 with
        ' chiffre4h or chiffre2h.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1b = 4


        ' Scans the even-numbered names triangle1_2 through triangle61_6 (b = 2, 4, 6), which is
        ' 183 names, each compared with every control in Panel1. Names with no control are
        ' skipped. The loop does not stop at a match, so a later anchor in range can re-snap the
        ' piece.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed anchors, and only those whose Top
                        ' is above socle1.Top minus triangle1_1.Height. Pieces at or below that
                        ' line are ignored here.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-character prefix "triangle", so
                            ' triangle12_4 gives couleur1 = "coul12_4d". The length 12 is longer
                            ' than any suffix built here, so Mid always takes the rest of the
                            ' name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a box of ±10 px around the spot directly right of the anchor
                            ' (anchor Left + 30, same Top). Example: an anchor at Left 100, Top
                            ' 200 with the piece dropped at Left 137, Top 195 gives 137 − 130 = 7
                            ' and 195 − 200 = −5. Both are in range, so the piece snaps to Left
                            ' 130, Top 200.
                            If triangle35_5.Top - ctrl.Top <= 10 And triangle35_5.Top - ctrl.Top >= -10 And triangle35_5.Left - (ctrl.Left + 30) <= 10 And triangle35_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour 3 or 4 is accepted for this edge. Any other colour
                                ' sends the piece back to triangle35_2's spot and ends the
                                ' handler, so the drop is not counted.
                                If couleur = 3 Or couleur = 4 Then
                                    ' The same edge key is given to chiffrage, and chiffred is
                                    ' stored in chiffre2d right away. The later neighbour tests
                                    ' reuse chiffre and chiffrage, and the calculator reads
                                    ' chiffre2d.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The piece is snapped to the exact spot so the later
                                    ' neighbour tests can use exact equality instead of a
                                    ' tolerance.
                                    triangle35_5.Top = ctrl.Top
                                    triangle35_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. Every scan here treats
                                    ' only disabled pieces as placed, which is why the overlap
                                    ' check must exclude triangle35_5 by name.
                                    triangle35_5.Enabled = False

                                    trg1 = 1

                                Else
                                    triangle35_5.Top = triangle35_2.Top
                                    triangle35_5.Left = triangle35_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The second neighbour is a placed even-numbered piece exactly 30 px right of the snapped
        ' piece, on the same Top. Its g key must have colour 2 or 4, and its value goes to
        ' chiffre3g for row 2.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor scan, this test has no socle height limit.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle35_5.Left + 30 = ctrl2.Left And triangle35_5.Top = ctrl2.Top Then


                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' A wrong colour undoes the snap: the piece returns to
                                        ' triangle35_2's position and is enabled again so it can
                                        ' be dragged. trg1 stays 1, but the handler ends before
                                        ' reading it.
                                        triangle35_5.Top = triangle35_2.Top
                                        triangle35_5.Left = triangle35_2.Left
                                        triangle35_5.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The third neighbour is a placed even-numbered piece at the same Left and exactly 53 px
        ' lower. Its h key must have colour 1 or 4, and its value goes to chiffre4h for row 3.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Exact equality works here because the snap copied the anchor's
                                ' Top, so the piece's position is exact.
                                If triangle35_5.Top + 53 = ctrl3.Top And triangle35_5.Left = ctrl3.Left Then


                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else
                                        triangle35_5.Top = triangle35_2.Top
                                        triangle35_5.Left = triangle35_2.Left
                                        triangle35_5.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This is the overlap check over odd-numbered pieces (i = 1, 3, 5). If a placed one sits
        ' at exactly this piece's Top and Left, the drop is refused. It runs even when nothing
        ' snapped, and then it tests the unmoved position.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle35_5 is odd-numbered itself and disabled after a snap.
                            ' Without the name test it would match itself and every snapped drop
                            ' would be refused.
                            If triangle35_5.Top = ctrl4.Top And triangle35_5.Left = ctrl4.Left And ctrl4.Name <> "triangle35_5" Then
                                triangle35_5.Enabled = True

                                triangle35_5.Top = triangle35_2.Top
                                triangle35_5.Left = triangle35_2.Left
                                triangle35_5.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A successful snap opens a calculseul window. Show is non-modal, so the fields below are
        ' filled after the window is already on screen.
        If trg1 = 1 Then
            y = New calculseul
            y.Show()
            ' Row 1 pairs the anchor's chiffre2d with this piece's 3. Operation 1 puts the
            ' anchor's value first. Operations 2 and 4 put the larger value first, so chiffre2d =
            ' 7 gives 7 and 3 under both. Operation 3 picks the order at random. Any other
            ' operation value leaves row 1 untouched.
            If operation = 1 Then
                y.chiffre1.Text = chiffre2d
                y.chiffre2.Text = chiffre1g
                y.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    y.chiffre1.Text = chiffre2d
                    y.chiffre2.Text = chiffre1g
                Else
                    y.chiffre1.Text = chiffre1g
                    y.chiffre2.Text = chiffre2d
                End If
                y.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so Rnd * 2 + 1 lies in [1, 3) and Int gives 1 or
                ' 2 with equal chance. Randomize reseeds from the system timer before each draw.
                mul = Int((Rnd() * 2) + 1)
                If mul = 1 Then
                    y.chiffre1.Text = chiffre2d
                    y.chiffre2.Text = chiffre1g
                Else
                    y.chiffre1.Text = chiffre1g
                    y.chiffre2.Text = chiffre2d
                End If
                y.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    y.chiffre1.Text = chiffre2d
                    y.chiffre2.Text = chiffre1g
                Else
                    y.chiffre1.Text = chiffre1g
                    y.chiffre2.Text = chiffre2d
                End If
                y.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right neighbour matched: chiffre3g against this piece's
            ' 9, with the same ordering rules. Example: chiffre3g = 5 under operation 2 shows 9
            ' then 5, because 5 > 9 is false.
            If trd1 = 1 Then
                If operation = 1 Then
                    y.chiffre3.Text = chiffre3g
                    y.chiffre4.Text = chiffre1d
                    y.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        y.chiffre3.Text = chiffre3g
                        y.chiffre4.Text = chiffre1d
                    Else
                        y.chiffre3.Text = chiffre1d
                        y.chiffre4.Text = chiffre3g
                    End If
                    y.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((Rnd() * 2) + 1)
                    If mul = 1 Then
                        y.chiffre3.Text = chiffre3g
                        y.chiffre4.Text = chiffre1d
                    Else
                        y.chiffre3.Text = chiffre1d
                        y.chiffre4.Text = chiffre3g
                    End If
                    y.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        y.chiffre3.Text = chiffre3g
                        y.chiffre4.Text = chiffre1d
                    Else
                        y.chiffre3.Text = chiffre1d
                        y.chiffre4.Text = chiffre3g
                    End If
                    y.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when a piece below matched: chiffre4h against this piece's 4,
            ' again under the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    y.chiffre5.Text = chiffre4h
                    y.chiffre6.Text = chiffre1b
                    y.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        y.chiffre5.Text = chiffre4h
                        y.chiffre6.Text = chiffre1b
                    Else
                        y.chiffre5.Text = chiffre1b
                        y.chiffre6.Text = chiffre4h
                    End If
                    y.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((Rnd() * 2) + 1)
                    If mul = 1 Then
                        y.chiffre5.Text = chiffre4h
                        y.chiffre6.Text = chiffre1b
                    Else
                        y.chiffre5.Text = chiffre1b
                        y.chiffre6.Text = chiffre4h
                    End If
                    y.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        y.chiffre5.Text = chiffre4h
                        y.chiffre6.Text = chiffre1b
                    Else
                        y.chiffre5.Text = chiffre1b
                        y.chiffre6.Text = chiffre4h
                    End If
                    y.signe3.Text = ":"
                End If
            End If


            ' Rows with no neighbour show "/" and have their result box disabled so no answer can
            ' be typed. When rows 2 and 3 both lack a neighbour, the total box is blanked and
            ' disabled the same way.
            If trd1 = 0 Then
                y.chiffre3.Text = "/"
                y.chiffre4.Text = "/"
                y.resultat2.Text = "/"
                y.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                y.chiffre5.Text = "/"
                y.chiffre6.Text = "/"
                y.resultat3.Text = "/"
                y.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                y.total.Text = "/"
                y.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each row that holds numbers gets nombrechiffre followed
            ' by " x" in both of its m labels. Rows 2 and 3 get the labels only if their neighbour
            ' matched, so blanked rows stay unlabelled.
            If chiffremultiple = 1 Then
                y.m1.Text = nombrechiffre & " x"
                y.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    y.m3.Text = nombrechiffre & " x"
                    y.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    y.m5.Text = nombrechiffre & " x"
                    y.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' The second branch runs only if the first scan snapped nothing. It looks for a placed
        ' even-numbered anchor that the drop lies just left of (anchor Left − 30). It uses the
        ' same ±10 px box and the same socle limit, and requires the anchor's g key to have colour
        ' 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: an anchor at Left 100, Top 200 with a drop at Left 65,
                                ' Top 206 gives 65 − 70 = −5 and 206 − 200 = 6. Both are in range,
                                ' so the piece snaps to Left 70, Top 200.
                                If triangle35_5.Top - ctrl.Top <= 10 And triangle35_5.Top - ctrl.Top >= -10 And triangle35_5.Left - (ctrl.Left - 30) <= 10 And triangle35_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle35_5.Top = ctrl.Top
                                        triangle35_5.Left = ctrl.Left - 30
                                        triangle35_5.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only by this branch of the handler.
                                        gauche = 1

                                    Else
                                        ' A colour mismatch on the anchor's edge returns the piece
                                        ' to triangle35_2's spot and ends the handler before any
                                        ' count or window.
                                        triangle35_5.Top = triangle35_2.Top
                                        triangle35_5.Left = triangle35_2.Left

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This neighbour sits exactly 30 px left of the snapped piece, on the same Top. Its d
            ' key must have colour 3 or 4, and its value becomes chiffre3d, paired in row 2 with
            ' this piece's 3.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle35_5.Left - 30 = ctrl2.Left And triangle35_5.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle35_5.Top = triangle35_2.Top
                                            triangle35_5.Left = triangle35_2.Left
                                            triangle35_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The neighbour 53 px lower at the same Left is checked as in the first branch, and
            ' its value also lands in chiffre4h for row 3.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle35_5.Top + 53 = ctrl3.Top And triangle35_5.Left = ctrl3.Left Then


                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else
                                            triangle35_5.Top = triangle35_2.Top
                                            triangle35_5.Left = triangle35_2.Left
                                            triangle35_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This repeats the overlap refusal on this branch's snapped position, again skipping
            ' triangle35_5 itself by name.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_5.Top = ctrl4.Top And triangle35_5.Left = ctrl4.Left And ctrl4.Name <> "triangle35_5" Then
                                    triangle35_5.Enabled = True

                                    triangle35_5.Top = triangle35_2.Top
                                    triangle35_5.Left = triangle35_2.Left
                                    triangle35_5.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window x: row 1 pairs the anchor's chiffre2g with this piece's 9, row 2 pairs the
            ' left neighbour's chiffre3d with 3, and row 3 pairs chiffre4h with 4, all under the
            ' same operation and ordering rules as window y.
            If trg2 = 1 Then
                x = New calculseul
                x.Show()

                If operation = 1 Then
                    x.chiffre1.Text = chiffre2g
                    x.chiffre2.Text = chiffre1d
                    x.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        x.chiffre1.Text = chiffre2g
                        x.chiffre2.Text = chiffre1d
                    Else
                        x.chiffre1.Text = chiffre1d
                        x.chiffre2.Text = chiffre2g
                    End If
                    x.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((Rnd() * 2) + 1)
                    If mul = 1 Then
                        x.chiffre1.Text = chiffre2g
                        x.chiffre2.Text = chiffre1d
                    Else
                        x.chiffre1.Text = chiffre1d
                        x.chiffre2.Text = chiffre2g
                    End If
                    x.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        x.chiffre1.Text = chiffre2g
                        x.chiffre2.Text = chiffre1d
                    Else
                        x.chiffre1.Text = chiffre1d
                        x.chiffre2.Text = chiffre2g
                    End If
                    x.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        x.chiffre3.Text = chiffre3d
                        x.chiffre4.Text = chiffre1g
                        x.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            x.chiffre3.Text = chiffre3d
                            x.chiffre4.Text = chiffre1g
                        Else
                            x.chiffre3.Text = chiffre1g
                            x.chiffre4.Text = chiffre3d
                        End If
                        x.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((Rnd() * 2) + 1)
                        If mul = 1 Then
                            x.chiffre3.Text = chiffre3d
                            x.chiffre4.Text = chiffre1g
                        Else
                            x.chiffre3.Text = chiffre1g
                            x.chiffre4.Text = chiffre3d
                        End If
                        x.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            x.chiffre3.Text = chiffre3d
                            x.chiffre4.Text = chiffre1g
                        Else
                            x.chiffre3.Text = chiffre1g
                            x.chiffre4.Text = chiffre3d
                        End If
                        x.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        x.chiffre5.Text = chiffre4h
                        x.chiffre6.Text = chiffre1b
                        x.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            x.chiffre5.Text = chiffre4h
                            x.chiffre6.Text = chiffre1b
                        Else
                            x.chiffre5.Text = chiffre1b
                            x.chiffre6.Text = chiffre4h
                        End If
                        x.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((Rnd() * 2) + 1)
                        If mul = 1 Then
                            x.chiffre5.Text = chiffre4h
                            x.chiffre6.Text = chiffre1b
                        Else
                            x.chiffre5.Text = chiffre1b
                            x.chiffre6.Text = chiffre4h
                        End If
                        x.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            x.chiffre5.Text = chiffre4h
                            x.chiffre6.Text = chiffre1b
                        Else
                            x.chiffre5.Text = chiffre1b
                            x.chiffre6.Text = chiffre4h
                        End If
                        x.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows and the total are blanked and disabled exactly as in window y.
                If trd2 = 0 Then
                    x.chiffre3.Text = "/"
                    x.chiffre4.Text = "/"
                    x.resultat2.Text = "/"
                    x.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    x.chiffre5.Text = "/"
                    x.chiffre6.Text = "/"
                    x.resultat3.Text = "/"
                    x.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    x.total.Text = "/"
                    x.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as window y: rows 1 always, rows 2
                ' and 3 only when their neighbour flag is 1.
                If chiffremultiple = 1 Then
                    x.m1.Text = nombrechiffre & " x"
                    x.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        x.m3.Text = nombrechiffre & " x"
                        x.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        x.m5.Text = nombrechiffre & " x"
                        x.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The third branch runs only if neither side snapped. It looks for a placed anchor this
        ' piece can sit on top of: 53 px above the anchor, within ±10 px on both axes. The
        ' anchor's h key must have colour 1 or 4, and its value goes to chiffre2h.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Top − ctrl.Top + 53 is the vertical miss from the spot 53 px
                                ' above the anchor. Example: an anchor at Top 300 with a drop at
                                ' Top 250 gives 250 − 300 + 53 = 3, inside the box, so the piece
                                ' snaps to Top 247.
                                If triangle35_5.Top - ctrl.Top + 53 <= 10 And triangle35_5.Top - ctrl.Top + 53 >= -10 And triangle35_5.Left - ctrl.Left <= 10 And triangle35_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle35_5.Top = ctrl.Top - 53
                                        triangle35_5.Left = ctrl.Left
                                        triangle35_5.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle35_5.Top = triangle35_2.Top
                                        triangle35_5.Left = triangle35_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This neighbour sits exactly 30 px to the left on the snapped Top. Its d key must
            ' have colour 3 or 4, and its value becomes chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle35_5.Left - 30 = ctrl2.Left And triangle35_5.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle35_5.Top = triangle35_2.Top
                                            triangle35_5.Left = triangle35_2.Left
                                            triangle35_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This neighbour sits exactly 30 px to the right on the snapped Top. Its g key must
            ' have colour 2 or 4. A mismatch sends the piece back to triangle35_2 and enables it
            ' again, like the other neighbour tests.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle35_5.Left + 30 = ctrl3.Left And triangle35_5.Top = ctrl3.Top Then


                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else
                                            triangle35_5.Top = triangle35_2.Top
                                            triangle35_5.Left = triangle35_2.Left
                                            triangle35_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap refusal, run on the position snapped above the anchor.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_5.Top = ctrl4.Top And triangle35_5.Left = ctrl4.Left And ctrl4.Name <> "triangle35_5" Then
                                    triangle35_5.Enabled = True

                                    triangle35_5.Top = triangle35_2.Top
                                    triangle35_5.Left = triangle35_2.Left
                                    triangle35_5.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window z: row 1 pairs the anchor's chiffre2h with this piece's 4, and row 2 pairs
            ' chiffre3d with 3, under the same ordering rules as the other windows.
            If trg3 = 1 Then
                z = New calculseul
                z.Show()

                If operation = 1 Then
                    z.chiffre1.Text = chiffre2h
                    z.chiffre2.Text = chiffre1b
                    z.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        z.chiffre1.Text = chiffre2h
                        z.chiffre2.Text = chiffre1b
                    Else
                        z.chiffre1.Text = chiffre1b
                        z.chiffre2.Text = chiffre2h
                    End If
                    z.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((Rnd() * 2) + 1)
                    If mul = 1 Then
                        z.chiffre1.Text = chiffre2h
                        z.chiffre2.Text = chiffre1b
                    Else
                        z.chiffre1.Text = chiffre1b
                        z.chiffre2.Text = chiffre2h
                    End If
                    z.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        z.chiffre1.Text = chiffre2h
                        z.chiffre2.Text = chiffre1b
                    Else
                        z.chiffre1.Text = chiffre1b
                        z.chiffre2.Text = chiffre2h
                    End If
                    z.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        z.chiffre3.Text = chiffre3d
                        z.chiffre4.Text = chiffre1g
                        z.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            z.chiffre3.Text = chiffre3d
                            z.chiffre4.Text = chiffre1g
                        Else
                            z.chiffre3.Text = chiffre1g
                            z.chiffre4.Text = chiffre3d
                        End If
                        z.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((Rnd() * 2) + 1)
                        If mul = 1 Then
                            z.chiffre3.Text = chiffre3d
                            z.chiffre4.Text = chiffre1g
                        Else
                            z.chiffre3.Text = chiffre1g
                            z.chiffre4.Text = chiffre3d
                        End If
                        z.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            z.chiffre3.Text = chiffre3d
                            z.chiffre4.Text = chiffre1g
                        Else
                            z.chiffre3.Text = chiffre1g
                            z.chiffre4.Text = chiffre3d
                        End If
                        z.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        z.chiffre5.Text = chiffre4h
                        z.chiffre6.Text = chiffre1b
                        z.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            z.chiffre5.Text = chiffre4h
                            z.chiffre6.Text = chiffre1b
                        Else
                            z.chiffre5.Text = chiffre1b
                            z.chiffre6.Text = chiffre4h
                        End If
                        z.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((Rnd() * 2) + 1)
                        If mul = 1 Then
                            z.chiffre5.Text = chiffre4h
                            z.chiffre6.Text = chiffre1b
                        Else
                            z.chiffre5.Text = chiffre1b
                            z.chiffre6.Text = chiffre4h
                        End If
                        z.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            z.chiffre5.Text = chiffre4h
                            z.chiffre6.Text = chiffre1b
                        Else
                            z.chiffre5.Text = chiffre1b
                            z.chiffre6.Text = chiffre4h
                        End If
                        z.signe3.Text = ":"
                    End If
                End If


                ' Unmatched rows and the total are blanked and disabled in the same way as the
                ' other windows.
                If trd3 = 0 Then
                    z.chiffre3.Text = "/"
                    z.chiffre4.Text = "/"
                    z.resultat2.Text = "/"
                    z.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    z.chiffre5.Text = "/"
                    z.chiffre6.Text = "/"
                    z.resultat3.Text = "/"
                    z.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    z.total.Text = "/"
                    z.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    z.m1.Text = nombrechiffre & " x"
                    z.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        z.m3.Text = nombrechiffre & " x"
                        z.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        z.m5.Text = nombrechiffre & " x"
                        z.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' Each accepted drop adds one to compteurtriangle, which is then shown in compteur. A
        ' rejected drop has already left through Exit Sub and is never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' If no anchor was found in any direction, the piece goes back to triangle35_2's position.
        ' It stays enabled, since only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle35_5.Top = triangle35_2.Top
            triangle35_5.Left = triangle35_2.Left
        End If

    End Sub

End Class
