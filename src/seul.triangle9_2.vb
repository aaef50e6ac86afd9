' Handles the release of the draggable piece triangle9_2 on Panel1. A right-button release swaps
' it for triangle9_3. Any other release tries to snap it beside a piece already placed, meaning a
' disabled control named triangle{row}_{odd}, and builds arithmetic exercises from the numbers on
' the touching sides. Three anchors are tried in a fixed order: right of a neighbour, then left of
' one, then below one; each later anchor runs only if the earlier ones set no flag. Once anchored,
' exact-position scans look for neighbours on the two other sides, and any side whose colour code
' does not fit sends the piece back to triangle9_1's spot and ends the handler. A success opens
' one calculseul window of up to three operations and raises the placement counter;
' couleur1/couleur_triangle/couleur and chiffre/chiffrage/chiffreg-chiffred-chiffreb are used as
' set-field, call, read-field sequences.
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Media
Imports System.Drawing.Point
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Mouse-up handler of the ActiveX picture triangle9_2; e.button carries the released button,
    ''' tested below against 1 (left) and 2 (right) as in the usual ActiveX mouse button values.
    ''' </summary>
    Private Sub triangle9_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_2.MouseUpEvent
        ' One window variable per anchor case: resultat when the piece sits right of a neighbour,
        ' resultat1 when left of one, resultat2 when below one. At most one is created per
        ' release, since case two needs trg1 = 0 and case three needs trg1 = 0 and trg2 = 0.
        Dim resultat As calculseul
        Dim resultat1 As calculseul
        Dim resultat2 As calculseul
        ' With button 2, triangle9_2 is hidden and triangle9_3 is shown on top, and the placement
        ' logic below does not run for triangle9_2.
        If e.button = 2 Then
            triangle9_2.Visible = False
            triangle9_3.Visible = True
            triangle9_3.BringToFront()
            Exit Sub
        End If
        ' A left release ends the drag by clearing _mouseDown; a release of any button other than
        ' 1 or 2 still runs the placement logic with the flag left unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Per-release flags, all reset here because later blocks and the final counter test read
        ' them: trg1, trg2 and trg3 record an anchor snap for each case, trd* and trh* a matching
        ' second and third neighbour in that case.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Numbers printed on this piece's own sides: chiffre1g is paired with a neighbour's right
        ' side, chiffre1d with a neighbour's left side, chiffre1h with the bottom side of a piece
        ' 53 px above. They are constants of this handler.
        chiffre1g = 5
        chiffre1d = 9
        chiffre1h = 4
        ' triangle de gauche pour le premier résultat
        For a = 1 To 61
            ' Candidates are the controls named triangle{1..61}_{1,3,5}; the For Each finds the
            ' Panel1 control with that name, if any. Only disabled controls count as placed, and
            ' the drop must lie more than one piece height (triangle1_1.Height) above socle1's
            ' top, so drops near the base are not anchored here.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And triangle9_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the eight-character prefix "triangle", so
                            ' triangle12_3 gives the key coul12_3d, the d side of that neighbour;
                            ' couleur_triangle is called with that key in couleur1 and couleur is
                            ' tested next.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Tolerance of ±10 px on both axes around the spot 30 px right of the
                            ' neighbour. Example: neighbour at Left 100, Top 200; drop at Left
                            ' 137, Top 205 gives 137 − 130 = 7 and 205 − 200 = 5, so the piece
                            ' snaps to Left 130, Top 200.
                            If triangle9_2.Top - ctrl.Top <= 10 And triangle9_2.Top - ctrl.Top >= -10 And (triangle9_2.Left - (ctrl.Left + 30) <= 10 And triangle9_2.Left - (ctrl.Left + 30) >= -10) Then
                                ' Colour codes 1 and 4 are accepted on the neighbour's d side; any
                                ' other code rejects the whole drop, even if another neighbour
                                ' would fit.
                                If couleur = 1 Or couleur = 4 Then

                                    ' The same key goes through chiffre into chiffrage; the value
                                    ' read back from chiffred is kept as chiffre2d, the
                                    ' neighbour's operand for the first operation.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle9_2.Top = ctrl.Top
                                    triangle9_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed; the exact-position
                                    ' scans below compare against its snapped coordinates, and the
                                    ' overlap check must exclude it by name because it is now
                                    ' disabled.
                                    triangle9_2.Enabled = False
                                    ' The scan is not stopped on a match, so if several neighbours
                                    ' fall inside the tolerance, the last one scanned decides the
                                    ' position and chiffre2d.
                                    trg1 = 1
                                Else
                                    ' Rejection returns the piece to triangle9_1's position and
                                    ' leaves before any window or counter update.
                                    triangle9_2.Top = triangle9_1.Top
                                    triangle9_2.Left = triangle9_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' triangle de droite pour le premier résultat
        If trg1 = 1 Then
            ' Second side of case one: a placed piece exactly 30 px to the right at the same Top.
            ' Exact equality is used here, unlike the ±10 anchor test, so only a piece on that
            ' precise spot qualifies; its g side must show colour 3 or 4.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle9_2.Left + 30 = ctrl2.Left And triangle9_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' With no piece on that spot trd1 stays 0, and the second
                                        ' operation of the window is later filled with "/".
                                        trd1 = 1
                                    Else
                                        triangle9_2.Top = triangle9_1.Top
                                        triangle9_2.Left = triangle9_1.Left
                                        ' The anchor snap already disabled the piece, so this
                                        ' rejection re-enables it as well as moving it back.
                                        triangle9_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' triangle du haut pour le premier résultat
        If trg1 = 1 Then
            ' Third side: a placed piece exactly 53 px higher at the same Left must show colour 2
            ' or 4 on its b side; its number goes to chiffre4b and pairs with chiffre1h.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' 53 px is the vertical step between rows used throughout the
                                ' handler, matching the offset used when snapping below a
                                ' neighbour in case three.
                                If triangle9_2.Top - 53 = ctrl3.Top And triangle9_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle9_2.Top = triangle9_1.Top
                                        triangle9_2.Left = triangle9_1.Left
                                        triangle9_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' triangle de gauche pour le deuxième résultat
        For h = 1 To 61
            ' Overlap check over triangle{1..61}_{2,4,6}. If a placed one sits at exactly the
            ' piece's Top and Left, the piece is sent back and the handler ends with no window and
            ' no count. It runs even when trg1 is 0, so an unsnapped drop onto such a piece is
            ' also returned.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' triangle9_2 itself belongs to this even-numbered set and is disabled
                            ' after a snap; the name test keeps it from matching itself.
                            If triangle9_2.Top = ctrl4.Top And
                                triangle9_2.Left = ctrl4.Left And
                            ctrl4.Name <> "triangle9_2" Then
                                triangle9_2.Enabled = True
                                triangle9_2.Top = triangle9_1.Top
                                triangle9_2.Left = triangle9_1.Left
                                triangle9_2.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' Reached with trg1 = 1 only when every side test and the overlap check passed, because
        ' each failure exits the handler first.
        If trg1 = 1 Then
            ' The window is shown first; the label writes that follow fill the already open
            ' instance.
            resultat = New calculseul
            resultat.Show()
            ' Timer2 is started and valide set to "1" on every successful anchor, in each of the
            ' three cases.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the exercise: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division shown as ":". Any other value leaves the operand and sign labels as the
            ' window created them.
            If operation = 1 Then
                resultat.chiffre1.Text = chiffre2d
                resultat.chiffre2.Text = chiffre1g
                resultat.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division the operand that compares greater goes first; a tie
                ' takes the Else branch, which puts the piece's own number first. Example:
                ' chiffre2d = 3, chiffre1g = 5 gives 5 - 3.
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3) and Int yields 1 or 2 with even odds: 1 keeps the neighbour's
                ' number first, 2 swaps the factors.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = ":"
            End If
            ' Second operation: the right neighbour's chiffre3g with this piece's chiffre1d, using
            ' the same ordering rules per operation as the first.
            If trd1 = 1 Then
                If operation = 1 Then
                    resultat.chiffre3.Text = chiffre3g
                    resultat.chiffre4.Text = chiffre1d
                    resultat.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = ":"
                End If
            End If
            ' Third operation: the upper neighbour's chiffre4b with this piece's chiffre1h, again
            ' with the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    resultat.chiffre5.Text = chiffre4b
                    resultat.chiffre6.Text = chiffre1h
                    resultat.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        resultat.chiffre5.Text = chiffre4b
                        resultat.chiffre6.Text = chiffre1h
                    Else
                        resultat.chiffre5.Text = chiffre1h
                        resultat.chiffre6.Text = chiffre4b
                    End If
                    resultat.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat.chiffre5.Text = chiffre4b
                        resultat.chiffre6.Text = chiffre1h
                    Else
                        resultat.chiffre5.Text = chiffre1h
                        resultat.chiffre6.Text = chiffre4b
                    End If
                    resultat.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        resultat.chiffre5.Text = chiffre4b
                        resultat.chiffre6.Text = chiffre1h
                    Else
                        resultat.chiffre5.Text = chiffre1h
                        resultat.chiffre6.Text = chiffre4b
                    End If
                    resultat.signe3.Text = ":"
                End If
            End If
            ' A missing side shows "/" in both operands and disables that row's answer control;
            ' resultat2 and resultat3 here are controls of the calculseul window, not the local
            ' variables of this handler.
            If trd1 = 0 Then
                resultat.chiffre3.Text = "/"
                resultat.chiffre4.Text = "/"
                resultat.resultat2.Text = "/"
                resultat.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                resultat.chiffre5.Text = "/"
                resultat.chiffre6.Text = "/"
                resultat.resultat3.Text = "/"
                resultat.resultat3.Enabled = False
            End If
            ' The total control is disabled only when both extra sides are missing, so the window
            ' then holds a single operation.
            If trd1 = 0 And trh1 = 0 Then
                resultat.total.Text = "/"
                resultat.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every filled operand label pair gets nombrechiffre
            ' followed by " x"; rows filled with "/" get no prefix.
            If chiffremultiple = 1 Then
                resultat.m1.Text = nombrechiffre & " x"
                resultat.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resultat.m3.Text = nombrechiffre & " x"
                    resultat.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resultat.m5.Text = nombrechiffre & " x"
                    resultat.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' équation de gauche


        If trg1 = 0 Then
            ' Case two, tried only if case one set no anchor: the same placed-piece and height
            ' test, but the piece must land beside the neighbour on its left, and the neighbour's
            ' g side must show colour 3 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle9_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: neighbour at Left 100, Top 200; drop at Left 64, Top
                                ' 195 gives 64 − 70 = −6 and −5, both inside ±10, so the piece
                                ' snaps to Left 70, Top 200.
                                If triangle9_2.Top - ctrl.Top <= 10 And triangle9_2.Top - ctrl.Top >= -10 And triangle9_2.Left - (ctrl.Left - 30) <= 10 And triangle9_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle9_2.Top = ctrl.Top
                                        triangle9_2.Left = ctrl.Left - 30
                                        triangle9_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path; this handler never
                                        ' reads it.
                                        gauche = 1
                                    Else
                                        triangle9_2.Top = triangle9_1.Top
                                        triangle9_2.Left = triangle9_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then

                ' Here the second side is the piece exactly 30 px to the left; its d side must
                ' show colour 1 or 4, and its number becomes chiffre3d, paired with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle9_2.Left - 30 = ctrl2.Left And triangle9_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle9_2.Top = triangle9_1.Top
                                            triangle9_2.Left = triangle9_1.Left
                                            triangle9_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' triangle du haut pour le premier résultat
            If trg2 = 1 Then
                ' Same upper-neighbour test as in case one, writing the shared chiffre4b and
                ' setting trh2.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle9_2.Top - 53 = ctrl3.Top And triangle9_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle9_2.Top = triangle9_1.Top
                                            triangle9_2.Left = triangle9_1.Left
                                            triangle9_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' triangle de gauche pour le deuxième résultat
            For h = 1 To 61
                ' Overlap check again, now against the position set by this case's snap.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_2.Top = ctrl4.Top And
                                    triangle9_2.Left = ctrl4.Left And
                                ctrl4.Name <> "triangle9_2" Then
                                    triangle9_2.Enabled = True
                                    triangle9_2.Top = triangle9_1.Top
                                    triangle9_2.Left = triangle9_1.Left
                                    triangle9_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Case two's window follows the same layout: the anchor's chiffre2g with this piece's
            ' chiffre1d first, then the left neighbour and the upper neighbour if found.
            If trg2 = 1 Then
                resultat1 = New calculseul
                resultat1.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    resultat1.chiffre1.Text = chiffre2g
                    resultat1.chiffre2.Text = chiffre1d
                    resultat1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        resultat1.chiffre1.Text = chiffre2g
                        resultat1.chiffre2.Text = chiffre1d
                    Else
                        resultat1.chiffre1.Text = chiffre1d
                        resultat1.chiffre2.Text = chiffre2g
                    End If
                    resultat1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat1.chiffre1.Text = chiffre2g
                        resultat1.chiffre2.Text = chiffre1d
                    Else
                        resultat1.chiffre1.Text = chiffre1d
                        resultat1.chiffre2.Text = chiffre2g
                    End If
                    resultat1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultat1.chiffre1.Text = chiffre2g
                        resultat1.chiffre2.Text = chiffre1d
                    Else
                        resultat1.chiffre1.Text = chiffre1d
                        resultat1.chiffre2.Text = chiffre2g
                    End If
                    resultat1.signe1.Text = ":"
                End If
                ' Second operation: the left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        resultat1.chiffre3.Text = chiffre3d
                        resultat1.chiffre4.Text = chiffre1g
                        resultat1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat1.chiffre3.Text = chiffre3d
                            resultat1.chiffre4.Text = chiffre1g
                        Else
                            resultat1.chiffre3.Text = chiffre1g
                            resultat1.chiffre4.Text = chiffre3d
                        End If
                        resultat1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat1.chiffre3.Text = chiffre3d
                            resultat1.chiffre4.Text = chiffre1g
                        Else
                            resultat1.chiffre3.Text = chiffre1g
                            resultat1.chiffre4.Text = chiffre3d
                        End If
                        resultat1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat1.chiffre3.Text = chiffre3d
                            resultat1.chiffre4.Text = chiffre1g
                        Else
                            resultat1.chiffre3.Text = chiffre1g
                            resultat1.chiffre4.Text = chiffre3d
                        End If
                        resultat1.signe2.Text = ":"
                    End If
                End If
                ' Third operation: the upper neighbour's chiffre4b with chiffre1h, as in case one.
                If trh2 = 1 Then
                    If operation = 1 Then
                        resultat1.chiffre5.Text = chiffre4b
                        resultat1.chiffre6.Text = chiffre1h
                        resultat1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            resultat1.chiffre5.Text = chiffre4b
                            resultat1.chiffre6.Text = chiffre1h
                        Else
                            resultat1.chiffre5.Text = chiffre1h
                            resultat1.chiffre6.Text = chiffre4b
                        End If
                        resultat1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat1.chiffre5.Text = chiffre4b
                            resultat1.chiffre6.Text = chiffre1h
                        Else
                            resultat1.chiffre5.Text = chiffre1h
                            resultat1.chiffre6.Text = chiffre4b
                        End If
                        resultat1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            resultat1.chiffre5.Text = chiffre4b
                            resultat1.chiffre6.Text = chiffre1h
                        Else
                            resultat1.chiffre5.Text = chiffre1h
                            resultat1.chiffre6.Text = chiffre4b
                        End If
                        resultat1.signe3.Text = ":"
                    End If
                End If
                ' Missing sides get "/" and disabled answer controls exactly as in case one; the
                ' total is disabled when both are missing.
                If trd2 = 0 Then
                    resultat1.chiffre3.Text = "/"
                    resultat1.chiffre4.Text = "/"
                    resultat1.resultat2.Text = "/"
                    resultat1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    resultat1.chiffre5.Text = "/"
                    resultat1.chiffre6.Text = "/"
                    resultat1.resultat3.Text = "/"
                    resultat1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    resultat1.total.Text = "/"
                    resultat1.total.Enabled = False
                End If
                ' Multiplier prefixes follow the same rule as in case one, applied only to rows
                ' this case filled.
                If chiffremultiple = 1 Then
                    resultat1.m1.Text = nombrechiffre & " x"
                    resultat1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resultat1.m3.Text = nombrechiffre & " x"
                        resultat1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resultat1.m5.Text = nombrechiffre & " x"
                        resultat1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        'équation du bas
        If trg1 = 0 And trg2 = 0 Then
        ' Case three, tried only if neither side anchor matched: the drop must fall near the spot
        ' 53 px below a placed piece at the same Left, and that piece's b side must show colour 2
        ' or 4.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And triangle9_2.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                            couleur_triangle()
                            ' Example: neighbour at Left 100, Top 200; drop at Left 104, Top 260
                            ' gives 260 − 200 − 53 = 7 and 104 − 100 = 4, so the piece snaps to
                            ' Left 100, Top 253.
                            If triangle9_2.Top - ctrl.Top - 53 <= 10 And triangle9_2.Top - ctrl.Top - 53 >= -10 And triangle9_2.Left - ctrl.Left <= 10 And triangle9_2.Left - ctrl.Left >= -10 Then
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                    chiffrage()
                                    chiffre2b = chiffreb
                                    ' Snapping sets Top one 53 px row below the neighbour, so the
                                    ' exact-position side scans that follow compare against that
                                    ' row.
                                    triangle9_2.Top = ctrl.Top + 53
                                    triangle9_2.Left = ctrl.Left
                                    triangle9_2.Enabled = False
                                    trg3 = 1
                                Else
                                    ' Rejection returns the piece to triangle9_1's spot; it was
                                    ' not disabled on this path, so Enabled is left unchanged.
                                    triangle9_2.Top = triangle9_1.Top
                                    triangle9_2.Left = triangle9_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next
            ' triangle de droite pour le premier résultat
            If trg3 = 1 Then
                ' The piece exactly 30 px to the left is tested on its d side, colour 1 or 4,
                ' giving chiffre3d and trd3.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle9_2.Left - 30 = ctrl2.Left And triangle9_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle9_2.Top = triangle9_1.Top
                                            triangle9_2.Left = triangle9_1.Left
                                            triangle9_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' triangle de droite pour le premier résultat
            If trg3 = 1 Then
                ' The piece exactly 30 px to the right is tested on its g side, colour 3 or 4,
                ' giving chiffre4g and trh3, so in this case the third operation comes from a side
                ' neighbour rather than an upper one.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle9_2.Left + 30 = ctrl3.Left And triangle9_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle9_2.Top = triangle9_1.Top
                                            triangle9_2.Left = triangle9_1.Left
                                            triangle9_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' triangle du haut pour le deuxième résultat
            For h = 1 To 61
                ' Overlap check once more, against the position from the below-neighbour snap.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle9_2.Top = ctrl4.Top And
                                    triangle9_2.Left = ctrl4.Left And
                                ctrl4.Name <> "triangle9_2" Then
                                    triangle9_2.Enabled = True
                                    triangle9_2.Top = triangle9_1.Top
                                    triangle9_2.Left = triangle9_1.Left
                                    triangle9_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                ' Case three's window: the upper piece's chiffre2b with this piece's chiffre1h for
                ' the first operation.
                resultat2 = New calculseul
                resultat2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    resultat2.chiffre1.Text = chiffre2b
                    resultat2.chiffre2.Text = chiffre1h
                    resultat2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        resultat2.chiffre1.Text = chiffre2b
                        resultat2.chiffre2.Text = chiffre1h
                    Else
                        resultat2.chiffre1.Text = chiffre1h
                        resultat2.chiffre2.Text = chiffre2b
                    End If
                    resultat2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat2.chiffre1.Text = chiffre2b
                        resultat2.chiffre2.Text = chiffre1h
                    Else
                        resultat2.chiffre1.Text = chiffre1h
                        resultat2.chiffre2.Text = chiffre2b
                    End If
                    resultat2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        resultat2.chiffre1.Text = chiffre2b
                        resultat2.chiffre2.Text = chiffre1h
                    Else
                        resultat2.chiffre1.Text = chiffre1h
                        resultat2.chiffre2.Text = chiffre2b
                    End If
                    resultat2.signe1.Text = ":"
                End If
                ' Second operation: the left neighbour's chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        resultat2.chiffre3.Text = chiffre3d
                        resultat2.chiffre4.Text = chiffre1g
                        resultat2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = ":"
                    End If
                End If
                ' Third operation: the right neighbour's chiffre4g with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        resultat2.chiffre5.Text = chiffre4g
                        resultat2.chiffre6.Text = chiffre1d
                        resultat2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            resultat2.chiffre5.Text = chiffre4g
                            resultat2.chiffre6.Text = chiffre1d
                        Else
                            resultat2.chiffre5.Text = chiffre1d
                            resultat2.chiffre6.Text = chiffre4g
                        End If
                        resultat2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat2.chiffre5.Text = chiffre4g
                            resultat2.chiffre6.Text = chiffre1d
                        Else
                            resultat2.chiffre5.Text = chiffre1d
                            resultat2.chiffre6.Text = chiffre4g
                        End If
                        resultat2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            resultat2.chiffre5.Text = chiffre4g
                            resultat2.chiffre6.Text = chiffre1d
                        Else
                            resultat2.chiffre5.Text = chiffre1d
                            resultat2.chiffre6.Text = chiffre4g
                        End If
                        resultat2.signe3.Text = ":"
                    End If
                End If
                ' "/" filling and answer-control disabling as in the other cases, here for
                ' resultat2 the window variable, whose resultat2 and resultat3 members are its
                ' answer controls.
                If trd3 = 0 Then
                    resultat2.chiffre3.Text = "/"
                    resultat2.chiffre4.Text = "/"
                    resultat2.resultat2.Text = "/"
                    resultat2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resultat2.chiffre5.Text = "/"
                    resultat2.chiffre6.Text = "/"
                    resultat2.resultat3.Text = "/"
                    resultat2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    resultat2.total.Text = "/"
                    resultat2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    resultat2.m1.Text = nombrechiffre & " x"
                    resultat2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resultat2.m3.Text = nombrechiffre & " x"
                        resultat2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resultat2.m5.Text = nombrechiffre & " x"
                        resultat2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' No anchor in any case: the piece goes back to triangle9_1's position. No snap ran on
        ' this path, so the piece was never disabled and Enabled is left as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle9_2.Top = triangle9_1.Top
            triangle9_2.Left = triangle9_1.Left
        End If
        ' compteur

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' compteurtriangle counts successful placements and is copied into compteur; it is
            ' reached only when no rejection or overlap exit happened earlier in this release.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
