' Handles the release of the draggable piece triangle29_5 on Panel1: a right-button release swaps
' it for triangle29_6, and any other release tests the piece against triangles already placed on
' the panel, then either snaps it beside one or sends it back to triangle29_2's Top and Left.
' Three placements are tried in turn: to the right of a placed even-indexed triangle, to its left,
' then above it. Each needs the touching side's colour code, obtained through couleur_triangle, to
' be accepted, after which the piece's other sides are checked against exact neighbours and each
' matching side's number is read through chiffrage. A colour mismatch, or an exact overlap with a
' disabled odd-indexed triangle, returns the piece and ends the handler. On a snap the piece is
' disabled, a new calculseul form is filled with up to three number pairs under the sign chosen by
' operation, and compteurtriangle is incremented; all data moves through shared variables, so each
' key must be set before its call.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' On every exit except the right-button swap, the piece ends either snapped next to a placed
    ''' triangle or back at triangle29_2's position. The three snap attempts are mutually exclusive:
    ''' the second runs only if the first found nothing in range, and the third only if neither did.
    ''' </summary>
    Private Sub triangle29_5_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_5.MouseUpEvent
        ' Button 2 hides this piece and brings triangle29_6 to the front, while button 1 only ends
        ' the drag. The placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle29_5.Visible = False
            triangle29_6.Visible = True
            ' BringToFront makes the newly shown piece draw above any sibling controls it overlaps
            ' in the panel.
            triangle29_6.BringToFront()
            Exit Sub
        End If
        ' A release with any button other than 1 or 2 leaves _mouseDown unchanged but still runs
        ' the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' trg1, trg2 and trg3 record which snap attempt succeeded, and the trd and trh flags
        ' record whether a side neighbour or a lower neighbour matched. They are shared variables
        ' and drive the calculation form, so they must be zeroed on every release or values left
        ' over from an earlier drop would leak into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own side numbers. chiffre1g is paired with whatever ends up on the
        ' piece's left, chiffre1d with whatever is on its right, and chiffre1b with the triangle
        ' 53 pixels below at the same Left.
        chiffre1g = 3
        chiffre1d = 3
        chiffre1b = 7
        ' First attempt: the piece sits to the right of a placed triangle. Only names with an even
        ' second index are built, triangle1_2 through triangle61_6, which is 183 names. Each name
        ' is matched by scanning every control in Panel1, so the cost grows with the panel's size.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = ("triangle" & a & "_" & b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is what every scan here treats as a placed piece. The
                        ' socle1 test skips controls lying within one triangle1_1 height of
                        ' socle1's top. For example, with socle1.Top 500 and a height of 50, a
                        ' control at Top 449 is considered and one at Top 450 is ignored.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle". For
                            ' triangle12_4 this gives "12_4", so the key becomes "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle takes no arguments: couleur1 is set just before the
                            ' call and couleur is tested right after it, so the two calls must
                            ' stay in this order.
                            couleur_triangle()
                            ' The piece counts as near when it is within 10 pixels of the spot 30
                            ' pixels right of ctrl, on the same Top. For example, with ctrl at
                            ' Left 200 and Top 100, a release at Left 236 and Top 95 gives
                            ' differences of 6 and -5 and is accepted, while a release at Left 245
                            ' gives 15 and is not.
                            If (triangle29_5.Top - ctrl.Top <= 10) And (triangle29_5.Top - ctrl.Top >= -10) And (triangle29_5.Left - (ctrl.Left + 30) <= 10) And (triangle29_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Colour 4 is accepted by every side check in this handler.
                                ' Otherwise each side accepts one specific code: 3 here for a "d"
                                ' side, 1 for "g" and 2 for "h".
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is driven the same way as couleur_triangle:
                                    ' chiffre is set first, and the side's number is read back
                                    ' from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping copies ctrl's coordinates exactly, which the later
                                    ' neighbour checks rely on because they compare with equality
                                    ' and no tolerance.
                                    triangle29_5.Top = ctrl.Top
                                    triangle29_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. This is why the
                                    ' overlap scan further down must exclude triangle29_5 by name.
                                    triangle29_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A nearby triangle with the wrong colour sends the piece home
                                    ' and ends the handler at once, so the left and above
                                    ' attempts, the form and the counter are all skipped.
                                    triangle29_5.Top = triangle29_2.Top
                                    triangle29_5.Left = triangle29_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Now that the piece is snapped, look for a placed even-indexed triangle exactly 30 pixels
        ' to its right on the same Top, and test that triangle's "g" side. Unlike the first scan,
        ' this one has no socle1 filter. For example, a piece snapped at Left 230 and Top 100
        ' matches a neighbour at Left 260 and Top 100.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = ("triangle" & c & "_" & d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle29_5.Left + 30 = ctrl2.Left) And (triangle29_5.Top = ctrl2.Top) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle29_5.Top = triangle29_2.Top
                                        triangle29_5.Left = triangle29_2.Left
                                        triangle29_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Look for a neighbour exactly 53 pixels below at the same Left and test its "h" side. For
        ' example, a piece at Top 100 and Left 230 matches a triangle at Top 153 and Left 230. A
        ' match supplies chiffre4h, which is later paired with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = ("triangle" & f & "_" & g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle29_5.Top + 53 = ctrl3.Top) And (triangle29_5.Left = ctrl3.Left) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle29_5.Top = triangle29_2.Top
                                        triangle29_5.Left = triangle29_2.Left
                                        triangle29_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over odd-indexed names, triangle1_1 through triangle61_5. It runs even
        ' when nothing was snapped, so an unsnapped piece lying exactly on a placed odd-indexed
        ' triangle is sent back before the left-side attempt is tried. The name test is needed
        ' because the piece itself is odd-indexed and, once snapped and disabled, would otherwise
        ' match its own position.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = ("triangle" & h & "_" & i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If (triangle29_5.Top = ctrl4.Top) And (triangle29_5.Left = ctrl4.Left) And (Not (ctrl4.Name = "triangle29_5")) Then
                                triangle29_5.Enabled = True
                                triangle29_5.Top = triangle29_2.Top
                                triangle29_5.Left = triangle29_2.Left
                                triangle29_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A fresh calculseul instance is created and shown on each successful release. No
        ' reference to it is kept once this handler ends. Timer2 is started and valide is set to
        ' "1" at the same moment.
        If trg1 = 1 Then
            Dim calcseul As New calculseul
            calcseul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign for every row: 1 "+", 2 "-", 3 "x", 4 ":". Any other
            ' value leaves that row's number and sign boxes as the form created them.
            If operation = 1 Then
                calcseul.chiffre1.Text = chiffre2d
                calcseul.chiffre2.Text = chiffre1g
                calcseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the larger value goes first. With chiffre2d 5 and chiffre1g 3
                ' the row reads 5 - 3; with chiffre2d 2 it reads 3 - 2. On a tie the else branch
                ' puts chiffre1g first, which shows the same two numbers either way.
                If chiffre2d > chiffre1g Then
                    calcseul.chiffre1.Text = chiffre2d
                    calcseul.chiffre2.Text = chiffre1g
                Else
                    calcseul.chiffre1.Text = chiffre1g
                    calcseul.chiffre2.Text = chiffre2d
                End If
                calcseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. The two factors of a product are therefore shown in a random order.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcseul.chiffre1.Text = chiffre2d
                    calcseul.chiffre2.Text = chiffre1g
                Else
                    calcseul.chiffre1.Text = chiffre1g
                    calcseul.chiffre2.Text = chiffre2d
                End If
                calcseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcseul.chiffre1.Text = chiffre2d
                    calcseul.chiffre2.Text = chiffre1g
                Else
                    calcseul.chiffre1.Text = chiffre1g
                    calcseul.chiffre2.Text = chiffre2d
                End If
                calcseul.signe1.Text = ":"
            End If
            ' The second row pairs the right neighbour's "g" number with the piece's own
            ' chiffre1d, using the same ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcseul.chiffre3.Text = chiffre3g
                    calcseul.chiffre4.Text = chiffre1d
                    calcseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcseul.chiffre3.Text = chiffre3g
                        calcseul.chiffre4.Text = chiffre1d
                    Else
                        calcseul.chiffre3.Text = chiffre1d
                        calcseul.chiffre4.Text = chiffre3g
                    End If
                    calcseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcseul.chiffre3.Text = chiffre3g
                        calcseul.chiffre4.Text = chiffre1d
                    Else
                        calcseul.chiffre3.Text = chiffre1d
                        calcseul.chiffre4.Text = chiffre3g
                    End If
                    calcseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcseul.chiffre3.Text = chiffre3g
                        calcseul.chiffre4.Text = chiffre1d
                    Else
                        calcseul.chiffre3.Text = chiffre1d
                        calcseul.chiffre4.Text = chiffre3g
                    End If
                    calcseul.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the lower neighbour's "h" number with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcseul.chiffre5.Text = chiffre4h
                    calcseul.chiffre6.Text = chiffre1b
                    calcseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcseul.chiffre5.Text = chiffre4h
                        calcseul.chiffre6.Text = chiffre1b
                    Else
                        calcseul.chiffre5.Text = chiffre1b
                        calcseul.chiffre6.Text = chiffre4h
                    End If
                    calcseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcseul.chiffre5.Text = chiffre4h
                        calcseul.chiffre6.Text = chiffre1b
                    Else
                        calcseul.chiffre5.Text = chiffre1b
                        calcseul.chiffre6.Text = chiffre4h
                    End If
                    calcseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcseul.chiffre5.Text = chiffre4h
                        calcseul.chiffre6.Text = chiffre1b
                    Else
                        calcseul.chiffre5.Text = chiffre1b
                        calcseul.chiffre6.Text = chiffre4h
                    End If
                    calcseul.signe3.Text = ":"
                End If
            End If
            ' A row with no matching neighbour is filled with "/" and its result box is disabled,
            ' so only real pairs can be answered.
            If trd1 = 0 Then
                calcseul.chiffre3.Text = "/"
                calcseul.chiffre4.Text = "/"
                calcseul.resultat2.Text = "/"
                calcseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcseul.chiffre5.Text = "/"
                calcseul.chiffre6.Text = "/"
                calcseul.resultat3.Text = "/"
                calcseul.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing. With one extra row present
            ' it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcseul.total.Text = "/"
                calcseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each number box of a shown row gets a label such as "2 x"
            ' for a nombrechiffre of 2. The labels for the second and third rows are set only when
            ' those rows exist.
            If chiffremultiple = 1 Then
                calcseul.m1.Text = nombrechiffre & " x"
                calcseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcseul.m3.Text = nombrechiffre & " x"
                    calcseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcseul.m5.Text = nombrechiffre & " x"
                    calcseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt: the piece sits to the left of a placed triangle. The target is 30 pixels
        ' left of ctrl, the key uses ctrl's "g" side, and colours 1 or 4 are accepted. It uses the
        ' same ±10 tolerance and the same socle1 filter as the first attempt.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = ("triangle" & a & "_" & b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle29_5.Top - ctrl.Top <= 10) And (triangle29_5.Top - ctrl.Top >= -10) And (triangle29_5.Left - (ctrl.Left - 30) <= 10) And (triangle29_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle29_5.Top = ctrl.Top
                                        triangle29_5.Left = ctrl.Left - 30
                                        triangle29_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this left-side snap and is not
                                        ' reset at the start of the handler, so its value persists
                                        ' across releases.
                                        gauche = 1
                                    Else
                                        triangle29_5.Top = triangle29_2.Top
                                        triangle29_5.Left = triangle29_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Look for a neighbour exactly 30 pixels to the piece's left and test its "d" side. A
            ' match supplies chiffre3d, which is later paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle" & c & "_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle29_5.Left - 30 = ctrl2.Left) And (triangle29_5.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in the first attempt, a mismatch re-enables the
                                            ' piece and returns it home before any form appears.
                                            triangle29_5.Top = triangle29_2.Top
                                            triangle29_5.Left = triangle29_2.Left
                                            triangle29_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour check here is the same as in the first attempt, setting trh2
            ' instead of trh1.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" & f & "_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle29_5.Top + 53 = ctrl3.Top) And (triangle29_5.Left = ctrl3.Left) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle29_5.Top = triangle29_2.Top
                                            triangle29_5.Left = triangle29_2.Left
                                            triangle29_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap check runs only inside the left-side attempt and excludes the piece
            ' itself by name, for the same reason as before.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle" & h & "_" & i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle29_5.Top = ctrl4.Top) And (triangle29_5.Left = ctrl4.Left) And (Not (ctrl4.Name = "triangle29_5")) Then
                                    triangle29_5.Enabled = True
                                    triangle29_5.Top = triangle29_2.Top
                                    triangle29_5.Left = triangle29_2.Left
                                    triangle29_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row now pairs ctrl's "g" number with the piece's chiffre1d, because the
            ' placed triangle lies to the piece's right.
            If trg2 = 1 Then
                Dim calcseul As New calculseul
                calcseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcseul.chiffre1.Text = chiffre2g
                    calcseul.chiffre2.Text = chiffre1d
                    calcseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcseul.chiffre1.Text = chiffre2g
                        calcseul.chiffre2.Text = chiffre1d
                    Else
                        calcseul.chiffre1.Text = chiffre1d
                        calcseul.chiffre2.Text = chiffre2g
                    End If
                    calcseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcseul.chiffre1.Text = chiffre2g
                        calcseul.chiffre2.Text = chiffre1d
                    Else
                        calcseul.chiffre1.Text = chiffre1d
                        calcseul.chiffre2.Text = chiffre2g
                    End If
                    calcseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcseul.chiffre1.Text = chiffre2g
                        calcseul.chiffre2.Text = chiffre1d
                    Else
                        calcseul.chiffre1.Text = chiffre1d
                        calcseul.chiffre2.Text = chiffre2g
                    End If
                    calcseul.signe1.Text = ":"
                End If
                ' The second row pairs the left neighbour's "d" number with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcseul.chiffre3.Text = chiffre3d
                        calcseul.chiffre4.Text = chiffre1g
                        calcseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcseul.chiffre3.Text = chiffre3d
                            calcseul.chiffre4.Text = chiffre1g
                        Else
                            calcseul.chiffre3.Text = chiffre1g
                            calcseul.chiffre4.Text = chiffre3d
                        End If
                        calcseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcseul.chiffre3.Text = chiffre3d
                            calcseul.chiffre4.Text = chiffre1g
                        Else
                            calcseul.chiffre3.Text = chiffre1g
                            calcseul.chiffre4.Text = chiffre3d
                        End If
                        calcseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcseul.chiffre3.Text = chiffre3d
                            calcseul.chiffre4.Text = chiffre1g
                        Else
                            calcseul.chiffre3.Text = chiffre1g
                            calcseul.chiffre4.Text = chiffre3d
                        End If
                        calcseul.signe2.Text = ":"
                    End If
                End If
                ' The third row is built exactly as in the first attempt, from chiffre4h and
                ' chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcseul.chiffre5.Text = chiffre4h
                        calcseul.chiffre6.Text = chiffre1b
                        calcseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcseul.chiffre5.Text = chiffre4h
                            calcseul.chiffre6.Text = chiffre1b
                        Else
                            calcseul.chiffre5.Text = chiffre1b
                            calcseul.chiffre6.Text = chiffre4h
                        End If
                        calcseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcseul.chiffre5.Text = chiffre4h
                            calcseul.chiffre6.Text = chiffre1b
                        Else
                            calcseul.chiffre5.Text = chiffre1b
                            calcseul.chiffre6.Text = chiffre4h
                        End If
                        calcseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcseul.chiffre5.Text = chiffre4h
                            calcseul.chiffre6.Text = chiffre1b
                        Else
                            calcseul.chiffre5.Text = chiffre1b
                            calcseul.chiffre6.Text = chiffre4h
                        End If
                        calcseul.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and disabled with the same rules as in the first
                ' attempt, using the trd2 and trh2 flags.
                If trd2 = 0 Then
                    calcseul.chiffre3.Text = "/"
                    calcseul.chiffre4.Text = "/"
                    calcseul.resultat2.Text = "/"
                    calcseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcseul.chiffre5.Text = "/"
                    calcseul.chiffre6.Text = "/"
                    calcseul.resultat3.Text = "/"
                    calcseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcseul.total.Text = "/"
                    calcseul.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calcseul.m1.Text = nombrechiffre & " x"
                    calcseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcseul.m3.Text = nombrechiffre & " x"
                        calcseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcseul.m5.Text = nombrechiffre & " x"
                        calcseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt: the piece sits above a placed triangle. The test accepts a piece.Top
        ' within 10 pixels of ctrl.Top - 53 and a Left within 10 of ctrl.Left. For example, with
        ' ctrl at Top 300, a release at Top 250 gives 250 - 300 + 53 = 3 and is accepted.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = ("triangle" & a & "_" & b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle29_5.Top - ctrl.Top + 53 <= 10) And (triangle29_5.Top - ctrl.Top + 53 >= -10) And (triangle29_5.Left - ctrl.Left <= 10) And (triangle29_5.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snapping puts the piece exactly 53 pixels above ctrl, so
                                        ' ctrl's "h" side faces the piece's chiffre1b.
                                        triangle29_5.Top = ctrl.Top - 53
                                        triangle29_5.Left = ctrl.Left
                                        triangle29_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle29_5.Top = triangle29_2.Top
                                        triangle29_5.Left = triangle29_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Look for a left neighbour exactly 30 pixels away and test its "d" side. A match
            ' supplies chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle" & c & "_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle29_5.Left - 30 = ctrl2.Left) And (triangle29_5.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle29_5.Top = triangle29_2.Top
                                            triangle29_5.Left = triangle29_2.Left
                                            triangle29_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Look for a right neighbour exactly 30 pixels away and test its "g" side against
            ' colours 1 or 4. A mismatch returns the piece home and re-enables it, like the other
            ' neighbour checks.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" & f & "_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle29_5.Left + 30 = ctrl3.Left) And (triangle29_5.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle29_5.Top = triangle29_2.Top
                                            triangle29_5.Left = triangle29_2.Left
                                            triangle29_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap check, reached only when neither the right nor the left
            ' attempt snapped.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle" & h & "_" & i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle29_5.Top = ctrl4.Top) And (triangle29_5.Left = ctrl4.Left) And (Not (ctrl4.Name = "triangle29_5")) Then
                                    triangle29_5.Enabled = True
                                    triangle29_5.Top = triangle29_2.Top
                                    triangle29_5.Left = triangle29_2.Left
                                    triangle29_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row pairs ctrl's "h" number with chiffre1b, because the placed triangle
            ' lies directly below the piece.
            If trg3 = 1 Then
                Dim calcseul As New calculseul
                calcseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcseul.chiffre1.Text = chiffre2h
                    calcseul.chiffre2.Text = chiffre1b
                    calcseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcseul.chiffre1.Text = chiffre2h
                        calcseul.chiffre2.Text = chiffre1b
                    Else
                        calcseul.chiffre1.Text = chiffre1b
                        calcseul.chiffre2.Text = chiffre2h
                    End If
                    calcseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcseul.chiffre1.Text = chiffre2h
                        calcseul.chiffre2.Text = chiffre1b
                    Else
                        calcseul.chiffre1.Text = chiffre1b
                        calcseul.chiffre2.Text = chiffre2h
                    End If
                    calcseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcseul.chiffre1.Text = chiffre2h
                        calcseul.chiffre2.Text = chiffre1b
                    Else
                        calcseul.chiffre1.Text = chiffre1b
                        calcseul.chiffre2.Text = chiffre2h
                    End If
                    calcseul.signe1.Text = ":"
                End If
                ' The second row uses chiffre3d, taken from the left neighbour, against chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcseul.chiffre3.Text = chiffre3d
                        calcseul.chiffre4.Text = chiffre1g
                        calcseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcseul.chiffre3.Text = chiffre3d
                            calcseul.chiffre4.Text = chiffre1g
                        Else
                            calcseul.chiffre3.Text = chiffre1g
                            calcseul.chiffre4.Text = chiffre3d
                        End If
                        calcseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcseul.chiffre3.Text = chiffre3d
                            calcseul.chiffre4.Text = chiffre1g
                        Else
                            calcseul.chiffre3.Text = chiffre1g
                            calcseul.chiffre4.Text = chiffre3d
                        End If
                        calcseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcseul.chiffre3.Text = chiffre3d
                            calcseul.chiffre4.Text = chiffre1g
                        Else
                            calcseul.chiffre3.Text = chiffre1g
                            calcseul.chiffre4.Text = chiffre3d
                        End If
                        calcseul.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcseul.chiffre5.Text = chiffre4h
                        calcseul.chiffre6.Text = chiffre1b
                        calcseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcseul.chiffre5.Text = chiffre4h
                            calcseul.chiffre6.Text = chiffre1b
                        Else
                            calcseul.chiffre5.Text = chiffre1b
                            calcseul.chiffre6.Text = chiffre4h
                        End If
                        calcseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcseul.chiffre5.Text = chiffre4h
                            calcseul.chiffre6.Text = chiffre1b
                        Else
                            calcseul.chiffre5.Text = chiffre1b
                            calcseul.chiffre6.Text = chiffre4h
                        End If
                        calcseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcseul.chiffre5.Text = chiffre4h
                            calcseul.chiffre6.Text = chiffre1b
                        Else
                            calcseul.chiffre5.Text = chiffre1b
                            calcseul.chiffre6.Text = chiffre4h
                        End If
                        calcseul.signe3.Text = ":"
                    End If
                End If
                ' Rows without a match are shown as "/" and disabled, following the same rules as
                ' the earlier attempts.
                If trd3 = 0 Then
                    calcseul.chiffre3.Text = "/"
                    calcseul.chiffre4.Text = "/"
                    calcseul.resultat2.Text = "/"
                    calcseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcseul.chiffre5.Text = "/"
                    calcseul.chiffre6.Text = "/"
                    calcseul.resultat3.Text = "/"
                    calcseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcseul.total.Text = "/"
                    calcseul.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    calcseul.m1.Text = nombrechiffre & " x"
                    calcseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcseul.m3.Text = nombrechiffre & " x"
                        calcseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcseul.m5.Text = nombrechiffre & " x"
                        calcseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' At most one of trg1, trg2 and trg3 can be 1, because each attempt runs only if the
        ' earlier ones failed. The counter therefore rises by exactly one per successful placement
        ' and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No attempt found a placed triangle within range, so the piece goes back to
        ' triangle29_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle29_5.Top = triangle29_2.Top
            triangle29_5.Left = triangle29_2.Left
        End If
    End Sub

End Class
