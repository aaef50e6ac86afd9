' Handles the release of the dragged piece triangle39_6 on Panel1. A right click swaps it for
' triangle39_1. Otherwise it tries to snap the piece next to an already placed (disabled)
' odd-numbered piece, trying three spots in order: just right of it, just left of it, then 53
' pixels below it. A spot is kept only if the touching side's colour code fits, the other two
' sides pass the same colour test against exact neighbours, and no disabled even-numbered piece
' already sits there; otherwise the piece returns to triangle39_1's position. On success a
' calculseul form shows one arithmetic pair per touching side and compteurtriangle goes up by one.
' The shared fields couleur1/couleur and chiffre/chiffreg/chiffred/chiffreb are set before and
' read after couleur_triangle and chiffrage, and the tr* flags record which sides matched.
Imports System.Security.Permissions
Imports System.Security.AccessControl
Imports System.Media
Imports System.Math
Imports System.Resources
Imports Microsoft.Win32
Imports AxTransPicture

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per button release. Every rejection path ends with Exit Sub, so the counter update
    ''' at the end is reached only when the piece stays where it snapped or when no spot matched at
    ''' all.
    ''' </summary>
    Private Sub triangle39_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle39_6.MouseUpEvent
        ' The right button swaps in triangle39_1 and shows it on top. The placement checks below do
        ' not run after this.
        If e.button = 2 Then
            triangle39_6.Visible = False
            triangle39_1.Visible = True
            triangle39_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown, but the placement logic below runs for any
        ' button other than the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags are reset on every release so a match from an earlier drop cannot leak
        ' into this one. The suffix 1, 2 or 3 names the attempt (right of, left of, below a placed
        ' piece). trg marks the first contact, and trd/trh mark the two extra neighbours found
        ' after snapping.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own numbers on its g, d and h sides. Each one is paired with the
        ' number of the neighbour side it touches when the calculseul form is filled.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1h = 9
        ' First attempt: look for a placed piece that this one sits just to the right of. Only
        ' names ending in _1, _3 or _5 are generated (Step 2), so only odd-numbered pieces can be
        ' contact partners; a = 1 to 61 bounds the family numbers searched.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Each generated name is matched by scanning the whole Panel1.Controls collection,
                ' so a name that no control carries is simply never matched.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is how a placed piece is recognised. The Top test
                        ' rejects drops that are not at least one triangle height
                        ' (triangle1_1.Height) above socle1.
                        If ctrl.Enabled = False And triangle39_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starting at character 9 skips the eight letters of "triangle"
                            ' and returns the rest of the name, since the length 12 runs past the
                            ' end. For "triangle12_3" this gives "12_3", so couleur1 becomes
                            ' "coul12_3d", the d-side key of that piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The code reads couleur right after this call, so couleur1 must be
                            ' set first, as every call in this method does.
                            couleur_triangle()
                            ' Tolerance of 10 pixels each way around the spot 30 pixels right of
                            ' the placed piece. Example: placed at Left 100, Top 200 and dropped
                            ' at Left 135, Top 195 gives 135 − 130 = 5 and 195 − 200 = −5, both
                            ' within range, so the piece snaps to Left 130, Top 200.
                            If triangle39_6.Top - ctrl.Top <= 10 And triangle39_6.Top - ctrl.Top >= -10 And (triangle39_6.Left - (ctrl.Left + 30)) <= 10 And (triangle39_6.Left - (ctrl.Left + 30)) >= -10 Then
                                ' A d-side contact is accepted only for colour code 1 or 4. Code 4
                                ' also passes the g test (2 or 4) and the b test (3 or 4) below,
                                ' so it fits any side.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' Same pattern as couleur_triangle: chiffre is set to the side
                                    ' key first, and chiffred is read afterwards as that side's
                                    ' number.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the neighbour
                                    ' checks below compare positions with = instead of a
                                    ' tolerance.
                                    triangle39_6.Top = ctrl.Top
                                    triangle39_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. That is why the
                                    ' occupancy scan further down must skip this piece's own name,
                                    ' and why later rejections set Enabled back to True.
                                    triangle39_6.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Colour mismatch on first contact sends the piece back to
                                    ' triangle39_1's position and skips all counting. The piece
                                    ' was not disabled on this path, so Enabled is not restored
                                    ' here.
                                    triangle39_6.Top = triangle39_1.Top
                                    triangle39_6.Left = triangle39_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After snapping, look for a placed piece exactly 30 pixels to the right whose g side
        ' would touch this piece's d side. No tolerance is needed because this piece now sits on
        ' exact coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle39_6.Left + 30 = ctrl2.Left And triangle39_6.Top = ctrl2.Top Then
                                    ' A right neighbour with a wrong colour cancels the whole
                                    ' placement, even though the first contact matched.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Unlike the first-contact rejection, the piece was
                                        ' already disabled at the snap, so it is re-enabled to
                                        ' make it draggable again.
                                        triangle39_6.Top = triangle39_1.Top
                                        triangle39_6.Left = triangle39_1.Left
                                        triangle39_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third side: a placed piece exactly 53 pixels higher at the same Left, touching via its b
        ' side. The 53-pixel row step also appears in the third attempt below.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Exact match only. For example, with this piece snapped to Top
                                ' 200, Left 130, only a piece at Top 147, Left 130 qualifies.
                                If triangle39_6.Top - 53 = ctrl3.Top And triangle39_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle39_6.Top = triangle39_1.Top
                                        triangle39_6.Left = triangle39_1.Left
                                        triangle39_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' Occupancy check: a disabled even-numbered piece (_2, _4, _6) at exactly the same Top and
        ' Left means the spot is already taken. This check runs whether or not the first attempt
        ' matched, but it can only hit after a snap, since only then are the coordinates exact.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes this piece itself, which is disabled and sits
                            ' at these coordinates whenever it has just snapped.
                            If triangle39_6.Top = ctrl4.Top And triangle39_6.Left = ctrl4.Left And ctrl4.Name <> "triangle39_6" Then
                                ' The piece may have been disabled by the snap, so Enabled is
                                ' restored before returning it to triangle39_1's position.
                                triangle39_6.Enabled = True
                                triangle39_6.Top = triangle39_1.Top
                                triangle39_6.Left = triangle39_1.Left
                                triangle39_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A fresh calculseul form is created and shown for each successful first-attempt
        ' placement. Row 1 always holds the first contact; rows 2 and 3 are filled only when trd1
        ' or trh1 are set.
        If trg1 = 1 Then
            Dim calculseul As New calculseul
            calculseul.Show()
            ' operation selects the sign: 1 +, 2 −, 3 ×, 4 ÷. The value is set elsewhere; any
            ' other value leaves the row's operands and sign unset.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the result is not negative. Example:
                ' chiffre2d = 4 and chiffre1g = 6 gives 4 > 6 false, so the row reads 6 − 4. With
                ' equal values the else branch runs, which gives the same display.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) yields only 1 or 2, because Rnd returns a value in [0, 1).
                ' Multiplication is commutative, so the operand order is simply randomised.
                ' Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, the same way subtraction does.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's g number with this piece's own d number (3).
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's b number with this piece's own h number (9).
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' Rows without a matching neighbour show "/" and have their result box disabled, so
            ' only answered rows can be filled in.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' With only the first contact present there is nothing to total, so the total box is
            ' disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every active operand gets the prefix "nombrechiffre x",
            ' row 1 always and rows 2 and 3 only if they matched.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then

                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Second attempt, tried only if the first found no contact: this piece sits just left of a
        ' placed piece, touching that piece's g side with its own d side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle39_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 tolerance, but around the spot 30 pixels to the left.
                                ' Example: placed at Left 100 and dropped at Left 65 gives 65 − 70
                                ' = −5, which is accepted, and the piece snaps to Left 70.
                                If triangle39_6.Top - ctrl.Top <= 10 And triangle39_6.Top - ctrl.Top >= -10 And (triangle39_6.Left - (ctrl.Left - 30)) <= 10 And (triangle39_6.Left - (ctrl.Left - 30)) >= -10 Then
                                    ' A g-side contact is accepted only for colour code 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle39_6.Top = ctrl.Top
                                        triangle39_6.Left = ctrl.Left - 30
                                        triangle39_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch, to record that the
                                        ' piece was attached on the left.
                                        gauche = 1

                                    Else
                                        triangle39_6.Top = triangle39_1.Top
                                        triangle39_6.Left = triangle39_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece snapped, look for a placed piece exactly 30 pixels further left whose
            ' d side touches this piece's g side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle39_6.Left - 30 = ctrl2.Left And triangle39_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle39_6.Top = triangle39_1.Top
                                            triangle39_6.Left = triangle39_1.Left
                                            triangle39_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Upper neighbour check, identical to the first attempt's: 53 pixels up, same Left, b
            ' side, colour 3 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle39_6.Top - 53 = ctrl3.Top And triangle39_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            ' chiffre4b is the same field the first attempt uses.
                                            ' Only one attempt can set it per release, because
                                            ' this block runs only when trg1 is 0.
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle39_6.Top = triangle39_1.Top
                                            triangle39_6.Left = triangle39_1.Left
                                            triangle39_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same occupancy check as in the first attempt. It runs inside the trg1 = 0 branch
            ' whether or not this attempt snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_6.Top = ctrl4.Top And triangle39_6.Left = ctrl4.Left And ctrl4.Name <> "triangle39_6" Then
                                    triangle39_6.Enabled = True
                                    triangle39_6.Top = triangle39_1.Top
                                    triangle39_6.Left = triangle39_1.Left
                                    triangle39_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form filling mirrors the first attempt, with the partners swapped: the first contact
            ' is the neighbour's g number against this piece's d number, and row 2 is the left
            ' neighbour's d number against this piece's g number.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    ' Row 1 pairs chiffre2g, from the piece to the right, with chiffre1d, this
                    ' piece's right-side number (3).
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's d number (chiffre3d) with this piece's g number
                ' (6).
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is the same upper-neighbour pair as in the first attempt: chiffre4b
                ' against chiffre1h (9).
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Placeholders for missing neighbours, as in the first attempt, checked against
                ' this attempt's own trd2/trh2 flags.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, only when neither side contact was found: this piece sits directly below
        ' a placed piece, touching that piece's b side with its own h side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle39_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target spot is 53 pixels below the placed piece. Example:
                                ' placed at Top 100, Left 40 and dropped at Top 158, Left 45 gives
                                ' 158 − 100 − 53 = 5 and 45 − 40 = 5, so the drop is accepted and
                                ' the piece snaps to Top 153, Left 40.
                                If triangle39_6.Top - ctrl.Top - 53 <= 10 And triangle39_6.Top - ctrl.Top - 53 >= -10 And (triangle39_6.Left - ctrl.Left) <= 10 And (triangle39_6.Left - ctrl.Left) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snaps exactly one row (53 pixels) below, at the same
                                        ' Left, so the side checks that follow can use exact
                                        ' equality.
                                        triangle39_6.Top = ctrl.Top + 53
                                        triangle39_6.Left = ctrl.Left
                                        triangle39_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle39_6.Top = triangle39_1.Top
                                        triangle39_6.Left = triangle39_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece below, the side neighbours are on the same row: a placed piece 30
            ' pixels left must offer a d side with colour 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle39_6.Left - 30 = ctrl2.Left And triangle39_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is shared with the second attempt. It can
                                            ' only be set by one of them per release, because this
                                            ' block needs trg2 = 0.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle39_6.Top = triangle39_1.Top
                                            triangle39_6.Left = triangle39_1.Left
                                            triangle39_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbour is checked on its g side (colour 2 or 4), and its number lands
            ' in chiffre4g, which only this attempt uses.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle39_6.Left + 30 = ctrl3.Left And triangle39_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle39_6.Top = triangle39_1.Top
                                            triangle39_6.Left = triangle39_1.Left
                                            triangle39_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupancy check repeats here inside the trg1 = 0 And trg2 = 0 branch, for the
            ' same reason as in the other two attempts.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_6.Top = ctrl4.Top And triangle39_6.Left = ctrl4.Left And ctrl4.Name <> "triangle39_6" Then
                                    triangle39_6.Enabled = True
                                    triangle39_6.Top = triangle39_1.Top
                                    triangle39_6.Left = triangle39_1.Left
                                    triangle39_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 is the vertical contact (chiffre2b against this piece's h number, 9). Row 2 is
            ' the left neighbour against this piece's g number, and row 3 is the right neighbour
            ' against this piece's d number.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 in this attempt pairs the right neighbour's g number (chiffre4g) with this
                ' piece's d number (3), unlike the other attempts, where row 3 is the upper
                ' neighbour.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Missing side neighbours become "/" placeholders with their result boxes
                ' disabled, the same as in the first two attempts.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' Same multiple-prefix rule, applied to row 1 always and to rows 2 and 3 only when
                ' they matched.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No first contact in any of the three attempts: the piece returns to triangle39_1's
        ' position. A drop that passes the socle test but lands near nothing ends up here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle39_6.Top = triangle39_1.Top
            triangle39_6.Left = triangle39_1.Left
        End If
        ' Exactly one trg flag can be 1 here, because every rejection after a snap exits early.
        ' The counter therefore goes up once per accepted placement, and compteur shows the new
        ' total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
