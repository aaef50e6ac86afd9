' Handles the release of the draggable piece triangle44_6 in Panel1. On release it tries to snap
' the piece beside an already placed odd-numbered triangle, checks the colour codes of the other
' touching triangles, and on success opens a calculseul window holding the arithmetic pairs formed
' by the touching numbers. Three placements are tried in order: right of an anchor, left of one,
' then below one, and each later one runs only if no earlier one snapped. The work runs through
' form-level state: couleur1 and chiffre are set before couleur_triangle and chiffrage are called,
' and their answers are read back from couleur and chiffred, chiffreg or chiffreb. A rejected
' placement puts the piece back at triangle44_1's position and leaves early, so no window opens
' and the counter is not increased.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class jeua4
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' A right-button release swaps this piece for triangle44_1, and any other release runs the
	''' placement logic. A placed triangle is marked by Enabled = False, and the scans below use
	''' that same marker to recognise the other triangles already on the board.
	''' </summary>
	Private Sub triangle44_6_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_6.MouseUpEvent
        ' Button value 2 is the right button in the ActiveX event's button mask. triangle44_1
        ' keeps its own position and is brought to the front so it is not drawn under other
        ' pictures.
        If eventArgs.button = 2 Then
            triangle44_6.Visible = False
            triangle44_1.Visible = True
            triangle44_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. The placement checks below run for any button but
        ' the right one.
        If eventArgs.button = 1 Then _mouseDown = False
        ' All nine flags start at 0 on each release. trg1, trg2 and trg3 record which of the three
        ' placements snapped, and the trd and trh flags record whether the second and third
        ' neighbour rows exist for that placement. Together they decide the later branches and
        ' which rows of the calculation window are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own numbers for the g, d and h keys. Each is paired with the
        ' number of the neighbour it touches, for example chiffre1g = 2 against the d number of an
        ' anchor on its left.
        chiffre1g = 2
        chiffre1d = 6
        chiffre1h = 3
        ' First placement: every name triangleA_B is built with A from 1 to 61 and B odd (1, 3 or
        ' 5), and each name is matched by walking Panel1.Controls. Names that have no control are
        ' simply never matched.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                'affection de la couleur2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only already placed (disabled) triangles act as anchors. The piece's Top
                        ' must also be less than socle1.Top minus one triangle1_1 height, so a
                        ' drop lower than that never snaps in this placement.
                        If ctrl.Enabled = False And triangle44_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character prefix "triangle", so
                            ' triangle12_3 gives the key coul12_3d. couleur_triangle runs for
                            ' every placed anchor before the distance test, and its answer is read
                            ' from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' The tolerance is ±10 pixels on both axes around (ctrl.Left + 30,
                            ' ctrl.Top). Example: an anchor at Left 100, Top 200 and a release at
                            ' Left 137, Top 195 give differences 7 and -5, so the piece snaps to
                            ' Left 130, Top 200.
                            If triangle44_6.Top - ctrl.Top <= 10 And triangle44_6.Top - ctrl.Top >= -10 And triangle44_6.Left - (ctrl.Left + 30) <= 10 And triangle44_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' To the right of an anchor, colour codes 1 to 4 are accepted. Any
                                ' other value sends the piece back to triangle44_1's position and
                                ' ends the handler with the piece still enabled.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the key in chiffre, and the anchor's number
                                    ' is taken from chiffred. In the first row of the window it is
                                    ' paired with chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle44_6.Top = ctrl.Top
                                    triangle44_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, so it can anchor
                                    ' later drops and the neighbour checks below can compare exact
                                    ' coordinates. The scan is not stopped here, so the remaining
                                    ' controls are still tested against the new position.
                                    triangle44_6.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle44_6.Top = triangle44_1.Top
                                    triangle44_6.Left = triangle44_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        ' With the piece snapped, this looks for a placed odd triangle exactly 30 pixels to its
        ' right on the same row. Exact equality is enough because both positions come from
        ' snapping. That triangle's g key must give colour 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle44_6.Left + 30 = ctrl2.Left And triangle44_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is the right-hand neighbour's number, which is
                                        ' paired with chiffre1d in the second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatched neighbour undoes the snap: the piece
                                        ' returns to triangle44_1's position and is re-enabled so
                                        ' it can be dragged again. trg1 stays 1, but Exit Sub
                                        ' means nothing uses it.
                                        triangle44_6.Top = triangle44_1.Top
                                        triangle44_6.Left = triangle44_1.Left
                                        triangle44_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        ' The third neighbour check looks for a placed odd triangle whose Top is 53 pixels less
        ' than the piece's and whose Left is equal. Its b key must give colour 2 or 4, and its
        ' number chiffre4b is paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' For example, a piece at Top 253, Left 130 matches a placed
                                ' triangle at Top 200, Left 130.
                                If triangle44_6.Top - 53 = ctrl3.Top And triangle44_6.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle44_6.Top = triangle44_1.Top
                                        triangle44_6.Left = triangle44_1.Left
                                        triangle44_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        ' This overlap check runs over the even-numbered names (2, 4, 6): a placed even triangle
        ' at exactly the piece's position rejects the drop. The name test excludes triangle44_6
        ' itself, which h = 44 and i = 6 produce and which is disabled after a snap; without it,
        ' every snap would be rejected.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle44_6.Top = ctrl4.Top And triangle44_6.Left = ctrl4.Left And ctrl4.Name <> "triangle44_6" Then
                                triangle44_6.Enabled = True
                                triangle44_6.Top = triangle44_1.Top
                                triangle44_6.Left = triangle44_1.Left
                                triangle44_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h
        ' Builds the calculation window for a placement to the right of an anchor. Each row pairs
        ' a neighbour's number with one of this piece's numbers, and operation chooses + (1), -
        ' (2), x (3) or : (4).
        If trg1 = 1 Then
            ' Show is modeless, so the fields are filled after the window is already open. Each
            ' successful drop creates a new window.
            Dim calcul As New calculseul()
            calcul.Show()
            If operation = 1 Then
                calcul.chiffre1.Text = CStr(chiffre2d)
                calcul.chiffre2.Text = CStr(chiffre1g)
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. On a tie the Else branch puts
                ' chiffre1g first, so 5 and 2 give 5 - 2 and 2 and 2 give 2 - 2.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = CStr(chiffre2d)
                    calcul.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul.chiffre1.Text = CStr(chiffre1g)
                    calcul.chiffre2.Text = CStr(chiffre2d)
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication order is random. Randomize reseeds Rnd, and since Rnd is in [0,
                ' 1), Int(2 * Rnd + 1) is 1 or 2, each of which picks one operand order.
                VB.Randomize()
                mul = Int((2 * Rnd) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = CStr(chiffre2d)
                    calcul.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul.chiffre1.Text = CStr(chiffre1g)
                    calcul.chiffre2.Text = CStr(chiffre2d)
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction, so chiffre2d = 6 with
                ' chiffre1g = 2 gives 6 : 2, and chiffre2d = 1 gives 2 : 1.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = CStr(chiffre2d)
                    calcul.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul.chiffre1.Text = CStr(chiffre1g)
                    calcul.chiffre2.Text = CStr(chiffre2d)
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second row pairs the right-hand neighbour's chiffre3g with chiffre1d = 6, using
            ' the same ordering per operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = CStr(chiffre3g)
                    calcul.chiffre4.Text = CStr(chiffre1d)
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre3g = 4 against 6 takes the Else branch and shows 6 - 4.
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = CStr(chiffre3g)
                        calcul.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul.chiffre3.Text = CStr(chiffre1d)
                        calcul.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    VB.Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = CStr(chiffre3g)
                        calcul.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul.chiffre3.Text = CStr(chiffre1d)
                        calcul.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = CStr(chiffre3g)
                        calcul.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul.chiffre3.Text = CStr(chiffre1d)
                        calcul.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the upper neighbour's chiffre4b with chiffre1h = 3.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = CStr(chiffre4b)
                    calcul.chiffre6.Text = CStr(chiffre1h)
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = CStr(chiffre4b)
                        calcul.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calcul.chiffre5.Text = CStr(chiffre1h)
                        calcul.chiffre6.Text = CStr(chiffre4b)
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    VB.Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = CStr(chiffre4b)
                        calcul.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calcul.chiffre5.Text = CStr(chiffre1h)
                        calcul.chiffre6.Text = CStr(chiffre4b)
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = CStr(chiffre4b)
                        calcul.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calcul.chiffre5.Text = CStr(chiffre1h)
                        calcul.chiffre6.Text = CStr(chiffre4b)
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows "/" in every box, and its result box is disabled so
            ' no answer can be typed there.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, which leaves a
            ' single calculation in the window.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the operand labels of each filled row read nombrechiffre
            ' followed by " x". Row 1 is always labelled; rows 2 and 3 are labelled only when
            ' their neighbours exist.
            If chiffremultiple = 1 Then
                calcul.m1.Text = CStr(nombrechiffre) & " x"
                calcul.m2.Text = CStr(nombrechiffre) & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = CStr(nombrechiffre) & " x"
                    calcul.m4.Text = CStr(nombrechiffre) & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = CStr(nombrechiffre) & " x"
                    calcul.m6.Text = CStr(nombrechiffre) & " x"
                End If
            End If
        End If
        ' Second placement, tried only if the first did not snap: the piece must be near the spot
        ' 30 pixels left of a placed odd triangle, and that anchor's g key must give colour 1 or
        ' 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle44_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Example: an anchor at Left 100, Top 200 and a release at Left
                                ' 75, Top 208 give differences 5 and 8, both within ±10, so the
                                ' piece snaps to Left 70, Top 200.
                                If triangle44_6.Top - ctrl.Top <= 10 And triangle44_6.Top - ctrl.Top >= -10 And triangle44_6.Left - (ctrl.Left - 30) <= 10 And triangle44_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle44_6.Top = ctrl.Top
                                        triangle44_6.Left = ctrl.Left - 30
                                        triangle44_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this left-of-anchor snap, and
                                        ' this handler never sets it back to 0.
                                        gauche = 1
                                    Else
                                        triangle44_6.Top = triangle44_1.Top
                                        triangle44_6.Left = triangle44_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' With the anchor now on the right, this looks for a placed odd triangle exactly 30
            ' pixels to the left on the same row. Its d key accepts any colour from 1 to 4 and
            ' yields chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle44_6.Left - 30 = ctrl2.Left And triangle44_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle44_6.Top = triangle44_1.Top
                                            triangle44_6.Left = triangle44_1.Left
                                            triangle44_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The upper neighbour rule matches the first placement and writes chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle44_6.Top - 53 = ctrl3.Top And triangle44_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle44_6.Top = triangle44_1.Top
                                            triangle44_6.Left = triangle44_1.Left
                                            triangle44_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' The same overlap rule as above is applied to the left-of-anchor position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_6.Top = ctrl4.Top And triangle44_6.Left = ctrl4.Left And ctrl4.Name <> "triangle44_6" Then
                                    triangle44_6.Enabled = True
                                    triangle44_6.Top = triangle44_1.Top
                                    triangle44_6.Left = triangle44_1.Left
                                    triangle44_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' The rows here pair the anchor's chiffre2g with chiffre1d = 6, the left neighbour's
            ' chiffre3d with chiffre1g = 2, and the upper neighbour's chiffre4b with chiffre1h =
            ' 3.
            If trg2 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = CStr(chiffre2g)
                    calcul.chiffre2.Text = CStr(chiffre1d)
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 9 against 6 gives 9 - 6, while chiffre2g = 6 ties and
                    ' gives 6 - 6 through the Else branch.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = CStr(chiffre2g)
                        calcul.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul.chiffre1.Text = CStr(chiffre1d)
                        calcul.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so the three rows of one window can
                    ' differ.
                    VB.Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = CStr(chiffre2g)
                        calcul.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul.chiffre1.Text = CStr(chiffre1d)
                        calcul.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = CStr(chiffre2g)
                        calcul.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul.chiffre1.Text = CStr(chiffre1d)
                        calcul.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = CStr(chiffre3d)
                        calcul.chiffre4.Text = CStr(chiffre1g)
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = CStr(chiffre3d)
                            calcul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul.chiffre3.Text = CStr(chiffre1g)
                            calcul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        VB.Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = CStr(chiffre3d)
                            calcul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul.chiffre3.Text = CStr(chiffre1g)
                            calcul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = CStr(chiffre3d)
                            calcul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul.chiffre3.Text = CStr(chiffre1g)
                            calcul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = CStr(chiffre4b)
                        calcul.chiffre6.Text = CStr(chiffre1h)
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = CStr(chiffre4b)
                            calcul.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calcul.chiffre5.Text = CStr(chiffre1h)
                            calcul.chiffre6.Text = CStr(chiffre4b)
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        VB.Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = CStr(chiffre4b)
                            calcul.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calcul.chiffre5.Text = CStr(chiffre1h)
                            calcul.chiffre6.Text = CStr(chiffre4b)
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = CStr(chiffre4b)
                            calcul.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calcul.chiffre5.Text = CStr(chiffre1h)
                            calcul.chiffre6.Text = CStr(chiffre4b)
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' The placeholder rule is the same as in the first window, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul.m1.Text = CStr(nombrechiffre) & " x"
                    calcul.m2.Text = CStr(nombrechiffre) & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = CStr(nombrechiffre) & " x"
                        calcul.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = CStr(nombrechiffre) & " x"
                        calcul.m6.Text = CStr(nombrechiffre) & " x"
                    End If
                End If
            End If
        End If
        ' Third placement, tried only when neither side placement snapped: the piece must be near
        ' the spot 53 pixels below a placed odd triangle at the same Left, and the anchor's b key
        ' must give colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle44_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Example: an anchor at Left 100, Top 200 and a release at Left
                                ' 96, Top 260 give a Top difference minus 53 of 7 and a Left
                                ' difference of -4, so the piece snaps to Left 100, Top 253.
                                If triangle44_6.Top - ctrl.Top - 53 <= 10 And triangle44_6.Top - ctrl.Top - 53 >= -10 And (triangle44_6.Left - ctrl.Left <= 10 And triangle44_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle44_6.Top = ctrl.Top + 53
                                        triangle44_6.Left = ctrl.Left
                                        triangle44_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle44_6.Top = triangle44_1.Top
                                        triangle44_6.Left = triangle44_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' Below an anchor, the left neighbour (exactly 30 pixels left on the same row, d key,
            ' colour 1 to 4) supplies chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle44_6.Left - 30 = ctrl2.Left And triangle44_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle44_6.Top = triangle44_1.Top
                                            triangle44_6.Left = triangle44_1.Left
                                            triangle44_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The right neighbour (exactly 30 pixels right, g key, colour 1 or 4) supplies
            ' chiffre4g and sets trh3, and it fills the third row.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle44_6.Left + 30 = ctrl3.Left And triangle44_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle44_6.Top = triangle44_1.Top
                                            triangle44_6.Left = triangle44_1.Left
                                            triangle44_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' The same overlap rule is applied to the position below the anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_6.Top = ctrl4.Top And triangle44_6.Left = ctrl4.Left And ctrl4.Name <> "triangle44_6" Then
                                    triangle44_6.Enabled = True
                                    triangle44_6.Top = triangle44_1.Top
                                    triangle44_6.Left = triangle44_1.Left
                                    triangle44_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' The rows here pair the anchor's chiffre2b with chiffre1h = 3, the left neighbour's
            ' chiffre3d with chiffre1g = 2, and the right neighbour's chiffre4g with chiffre1d =
            ' 6.
            If trg3 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = CStr(chiffre2b)
                    calcul.chiffre2.Text = CStr(chiffre1h)
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2b = 1 against 3 takes the Else branch and shows 3 - 1.
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = CStr(chiffre2b)
                        calcul.chiffre2.Text = CStr(chiffre1h)
                    Else
                        calcul.chiffre1.Text = CStr(chiffre1h)
                        calcul.chiffre2.Text = CStr(chiffre2b)
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    VB.Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = CStr(chiffre2b)
                        calcul.chiffre2.Text = CStr(chiffre1h)
                    Else
                        calcul.chiffre1.Text = CStr(chiffre1h)
                        calcul.chiffre2.Text = CStr(chiffre2b)
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = CStr(chiffre2b)
                        calcul.chiffre2.Text = CStr(chiffre1h)
                    Else
                        calcul.chiffre1.Text = CStr(chiffre1h)
                        calcul.chiffre2.Text = CStr(chiffre2b)
                    End If
                    calcul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = CStr(chiffre3d)
                        calcul.chiffre4.Text = CStr(chiffre1g)
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = CStr(chiffre3d)
                            calcul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul.chiffre3.Text = CStr(chiffre1g)
                            calcul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        VB.Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = CStr(chiffre3d)
                            calcul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul.chiffre3.Text = CStr(chiffre1g)
                            calcul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = CStr(chiffre3d)
                            calcul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul.chiffre3.Text = CStr(chiffre1g)
                            calcul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = CStr(chiffre4g)
                        calcul.chiffre6.Text = CStr(chiffre1d)
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' For example, chiffre4g = 8 against 6 shows 8 - 6, and chiffre4g = 6 ties
                        ' and shows 6 - 6.
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = CStr(chiffre4g)
                            calcul.chiffre6.Text = CStr(chiffre1d)
                        Else
                            calcul.chiffre5.Text = CStr(chiffre1d)
                            calcul.chiffre6.Text = CStr(chiffre4g)
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        VB.Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = CStr(chiffre4g)
                            calcul.chiffre6.Text = CStr(chiffre1d)
                        Else
                            calcul.chiffre5.Text = CStr(chiffre1d)
                            calcul.chiffre6.Text = CStr(chiffre4g)
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = CStr(chiffre4g)
                            calcul.chiffre6.Text = CStr(chiffre1d)
                        Else
                            calcul.chiffre5.Text = CStr(chiffre1d)
                            calcul.chiffre6.Text = CStr(chiffre4g)
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' The placeholder rule is the same as in the earlier windows, keyed on trd3 and
                ' trh3.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul.m1.Text = CStr(nombrechiffre) & " x"
                    calcul.m2.Text = CStr(nombrechiffre) & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = CStr(nombrechiffre) & " x"
                        calcul.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = CStr(nombrechiffre) & " x"
                        calcul.m6.Text = CStr(nombrechiffre) & " x"
                    End If
                End If
            End If
        End If
        ' No placement snapped, either because no anchor was close enough or because the piece was
        ' too low, so the piece returns to triangle44_1's position. It was not disabled on this
        ' path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle44_6.Top = triangle44_1.Top
            triangle44_6.Left = triangle44_1.Left
        End If
        ' Every rejection exits early, so a set flag here means a completed placement. The count
        ' of placed triangles goes up by one and compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CStr(compteurtriangle)
        End If
	End Sub

End Class
