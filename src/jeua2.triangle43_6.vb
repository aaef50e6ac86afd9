' Handles the mouse release of the triangle43_6 picture on the jeua2 form. A right-click swaps it
' for triangle43_1; any other release tries to snap it next to an already placed piece in Panel1.
' Three placements are tried in turn: to the right of a piece, to its left, then beneath it. Each
' is tried only when the earlier ones found nothing, and each checks the couleur value of the
' touching side before accepting. After a snap, further scans look for placed neighbours on the
' other sides and for a piece already in the same spot; any failed check sends the picture back to
' triangle43_1's position and ends the handler. An accepted placement opens a new calculseul form
' with one number pair per touching side and increments the piece counter; the indices, names and
' values used are not declared here, so they keep their values between calls.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when the ActiveX picture triangle43_6 reports a button release. Each placement attempt
    ''' has the same shape: a tolerant scan snaps the picture onto a disabled piece and sets a trg
    ''' flag, exact-coordinate scans find further neighbours and set trd or trh flags, and an
    ''' occupancy scan can still reject the spot. Each scan that rejects returns to the home
    ''' position and exits at once, so no calculseul form opens and the counter is not incremented
    ''' for that drop.
    ''' </summary>
    Private Sub triangle43_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_6.MouseUpEvent

        ' The placement checks below do not run after a right-click swap.
        If e.button = vbRightButton Then
            ' The swap only changes which picture is visible; triangle43_6 keeps its current Top
            ' and Left, and no flag or counter is touched.
            triangle43_6.Visible = False
            triangle43_1.Visible = True
            triangle43_1.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown; a right release has already exited above, and
        ' other buttons fall through to the placement checks without clearing it.
        If e.button = vbLeftButton Then
            _mouseDown = False
        End If

        ' The trg, trd and trh flags are not local, so they must be cleared on every drop;
        ' otherwise a flag left at 1 by an earlier drop would open the calculseul form and raise
        ' the counter for a drop that matched nothing.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers for triangle43_6's own sides. In every pairing below, chiffre1g is matched
        ' with a value read from a "d" key, chiffre1d with a "g" key, and chiffre1h with a "b"
        ' key.
        chiffre1g = 3
        chiffre1d = 3
        chiffre1h = 4
        ' First attempt: a runs 1 to 61 and b takes 1, 3 and 5, so 183 candidate names are built
        ' and each is searched for among the Panel1 controls.
        a = 1
        Do
            b = 1
            Do
                ' For a = 12 and b = 3 the name is "triangle12_3"; a name with no matching control
                ' simply finds nothing in the loop below.
                triangle = "triangle" & CStr(a) & "_" & CStr(b)
                ' Panel1.Controls is searched linearly by name; the work is done inside the single
                ' control whose Name equals the built string.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. The drop must also be
                        ' above socle1 by at least one triangle height: with socle1.Top = 500 and
                        ' a height of 53, triangle43_6.Top must be below 447.
                        If ctrl.Enabled = False And triangle43_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" gives "coul12_3d"; a length of 12 just covers the
                            ' rest of any name built here.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, and it is what decides
                            ' whether the touching side is accepted below.
                            couleur_triangle()
                            ' Target spot is the cell right of ctrl, at ctrl.Left + 30 on the same
                            ' Top, with 10 pixels slack each way. For ctrl at Left 100, Top 200, a
                            ' drop at Left 135, Top 195 gives differences 5 and -5 and is
                            ' accepted; Left 145 gives 15 and is ignored.
                            If triangle43_6.Top - ctrl.Top <= 10 And triangle43_6.Top - ctrl.Top >= -10 And triangle43_6.Left - (ctrl.Left + 30) <= 10 And triangle43_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' Against a "d" key, couleur values 1 to 4 are accepted; any other
                                ' value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre set to the same key, and
                                    ' chiffred is then copied into chiffre2d, the number later
                                    ' paired with chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters: the neighbour and
                                    ' occupancy scans that follow compare positions with equality,
                                    ' not with tolerance.
                                    triangle43_6.Top = ctrl.Top
                                    triangle43_6.Left = ctrl.Left + 30
                                    ' Disabling puts triangle43_6 in the same state the scans
                                    ' treat as a placed piece, which is why the occupancy check
                                    ' must exclude it by name.
                                    triangle43_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected colour sends the picture to triangle43_1's
                                    ' position and ends the handler, so no form opens and the
                                    ' counter stays as it was.
                                    triangle43_6.Top = triangle43_1.Top
                                    triangle43_6.Left = triangle43_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
                ' b steps through 1, 3, 5; the loop ends when b reaches 7.
                b = b + 2
            Loop Until b > 5
            a = a + 1
        Loop Until a > 61
        ' Second step of the first attempt: with the picture snapped, look for a placed piece
        ' whose Left is exactly 30 more, on the same Top, and check its "g" key.
        If trg1 = 1 Then
            c = 1
            Do
                d = 1
                Do
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works only because the snap step set Top and Left
                                ' to whole offsets of the target piece.
                                If triangle43_6.Left + 30 = ctrl2.Left And triangle43_6.Top = ctrl2.Top Then
                                    ' A "g" key is accepted only for couleur 1 or 4. For example,
                                    ' couleur 2 on the right neighbour rejects the whole drop even
                                    ' though the first side matched.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap step had disabled the picture, so a rejection
                                        ' here re-enables it before moving it home; otherwise it
                                        ' would stay marked as placed.
                                        triangle43_6.Top = triangle43_1.Top
                                        triangle43_6.Left = triangle43_1.Left
                                        triangle43_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                    d = d + 2
                Loop Until d > 5
                c = c + 1
            Loop Until c > 61
        End If
        ' Third step of the first attempt: look for a placed piece exactly one row up, 53 pixels
        ' above on the same Left, and check its "b" key.
        If trg1 = 1 Then
            f = 1
            Do
                g = 1
                Do
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' For the picture at Top 253, Left 130, only a disabled piece at
                                ' Top 200, Left 130 qualifies.
                                If triangle43_6.Top - 53 = ctrl3.Top And triangle43_6.Left = ctrl3.Left Then
                                    ' A "b" key is accepted only for couleur 2 or 4; chiffreb is
                                    ' then copied into chiffre4b, paired later with chiffre1h.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle43_6.Top = triangle43_1.Top
                                        triangle43_6.Left = triangle43_1.Left
                                        triangle43_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                    g = g + 2
                Loop Until g > 5
                f = f + 1
            Loop Until f > 61
        End If
        ' Occupancy check over the even-suffixed names (i takes 2, 4, 6). It runs whether or not
        ' the first attempt snapped, so an unsnapped drop is also rejected if it lands exactly on
        ' a placed piece.
        h = 1
        Do
            i = 2
            Do
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' With h = 43 and i = 6 the built name is triangle43_6 itself, which
                            ' is disabled after a snap and always at its own position; the name
                            ' test stops it from rejecting itself.
                            If triangle43_6.Top = ctrl4.Top And triangle43_6.Left = ctrl4.Left And ctrl4.Name <> "triangle43_6" Then
                                triangle43_6.Enabled = True
                                triangle43_6.Top = triangle43_1.Top
                                triangle43_6.Left = triangle43_1.Left
                                triangle43_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
                i = i + 2
            Loop Until i > 6
            h = h + 1
        Loop Until h > 61
        ' The form is filled only after every scan has passed, because any rejection above has
        ' already left the handler.
        If trg1 = 1 Then
            ' A new calculseul instance is created and shown on each accepted drop; nothing here
            ' keeps a reference to it or closes it.
            Dim calcul As New calculseul
            calcul.Show()
            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":"; any other
            ' value leaves the first row's numbers and sign unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so with chiffre2d = 2 and chiffre1g
                ' = 3 the row reads 3 - 2.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so mul is 1 or 2. For Rnd
                ' = 0.7, 2 * 0.7 + 1 = 2.4 and Int gives 2, which puts chiffre1g first.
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
                ' Division orders the pair the same way as subtraction, larger value first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second row is filled only when the right-hand neighbour was found, pairing its
            ' chiffre3g with this piece's chiffre1d.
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
            ' The third row is filled only when the piece above was found, pairing chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If

            ' A missing neighbour turns its row into "/" markers and disables its result field, so
            ' only the touching sides can be answered.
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
            ' The total field is disabled only when both extra rows are missing, leaving just the
            ' first pair to answer.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every filled row gets nombrechiffre followed by " x" in
            ' front of both of its numbers; the first row always has one here.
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
        ' Second attempt, tried only when the first found no piece: snap to the cell left of a
        ' placed piece, checked against that piece's "g" key.
        If trg1 = 0 Then
            a = 1
            Do
                b = 1
                Do
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same rule as the first attempt: only disabled pieces, and only when
                            ' the drop is at least one triangle height above socle1.
                            If ctrl.Enabled = False And triangle43_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Target spot is ctrl.Left - 30 on the same Top, with 10 pixels
                                ' slack. For ctrl at Left 100, Top 200, a drop at Left 62, Top 208
                                ' gives differences -8 and 8 and snaps to Left 70, Top 200.
                                If triangle43_6.Top - ctrl.Top <= 10 And triangle43_6.Top - ctrl.Top >= -10 And _
                                triangle43_6.Left - (ctrl.Left - 30) <= 10 And triangle43_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A "g" key is accepted only for couleur 1 or 4; chiffreg then
                                    ' goes into chiffre2g, paired later with chiffre1d.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle43_6.Top = ctrl.Top
                                        triangle43_6.Left = ctrl.Left - 30
                                        triangle43_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this snap; this handler never
                                        ' clears it or reads it.
                                        gauche = 1
                                    Else
                                        triangle43_6.Top = triangle43_1.Top
                                        triangle43_6.Left = triangle43_1.Left
                                        ' The snap step does not run on this path, so the picture
                                        ' is still enabled and is only moved home.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                    b = b + 2
                Loop Until b > 5
                a = a + 1
            Loop Until a > 61
            ' Next, look for a placed piece exactly 30 pixels further left on the same Top and
            ' check its "d" key.
            If trg2 = 1 Then
                c = 1
                Do
                    d = 1
                    Do
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_6.Left - 30 = ctrl2.Left And triangle43_6.Top = ctrl2.Top Then
                                        ' Against a "d" key, couleur 1 to 4 are accepted; chiffred
                                        ' goes into chiffre3d, paired later with chiffre1g.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle43_6.Top = triangle43_1.Top
                                            triangle43_6.Left = triangle43_1.Left
                                            ' Re-enables the picture that the snap step disabled,
                                            ' then moves it home and exits.
                                            triangle43_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                        d = d + 2
                    Loop Until d > 5
                    c = c + 1
                Loop Until c > 61
            End If
            ' Then look for a placed piece 53 pixels above on the same Left and check its "b" key,
            ' as in the first attempt.
            If trg2 = 1 Then
                f = 1
                Do
                    g = 1
                    Do
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle43_6.Top - 53 = ctrl3.Top And triangle43_6.Left = ctrl3.Left Then


                                        ' Only couleur 2 or 4 passes for the "b" key; chiffre4b is
                                        ' reused from the first attempt's name because only one
                                        ' attempt can reach the form.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle43_6.Top = triangle43_1.Top
                                            triangle43_6.Left = triangle43_1.Left
                                            triangle43_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                        g = g + 2
                    Loop Until g > 5
                    f = f + 1
                Loop Until f > 61
            End If
            ' Same occupancy check as before, now against the position set by the left-side snap,
            ' or against the unmoved drop if no snap happened.
            h = 1
            Do
                i = 2
                Do
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_6.Top = ctrl4.Top And triangle43_6.Left = ctrl4.Left And ctrl4.Name <> "triangle43_6" Then
                                    triangle43_6.Enabled = True
                                    triangle43_6.Top = triangle43_1.Top
                                    triangle43_6.Left = triangle43_1.Left
                                    triangle43_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                    i = i + 2
                Loop Until i > 6
                h = h + 1
            Loop Until h > 61
            ' The form for the left-side placement mirrors the first one but pairs chiffre2g with
            ' chiffre1d in the first row.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction the larger value goes first; with chiffre2g = 5 and
                    ' chiffre1d = 3 the row reads 5 - 3.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Same coin flip as before: mul is 1 or 2, and 2 puts chiffre1d first.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                ' The second row pairs the left neighbour's chiffre3d with chiffre1g, and is
                ' filled only when that neighbour was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                ' The third row pairs chiffre4b from the piece above with chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour show "/" and their result fields are disabled, as for
                ' the first attempt.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The nombrechiffre prefixes are added only to rows that were filled.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, tried only when neither side attempt found a piece: snap directly beneath
        ' a placed piece, checked against that piece's "b" key.
        If trg1 = 0 And trg2 = 0 Then
            a = 1
            Do
                b = 1
                Do
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle43_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The picture must be 53 pixels below ctrl with 10 pixels slack
                                ' each way. For ctrl at Top 200, Left 100, a drop at Top 260, Left
                                ' 95 gives 260 - 200 - 53 = 7 and -5, so it snaps to Top 253, Left
                                ' 100.
                                If triangle43_6.Top - ctrl.Top - 53 <= 10 And triangle43_6.Top - ctrl.Top - 53 >= -10 And triangle43_6.Left - ctrl.Left <= 10 And triangle43_6.Left - ctrl.Left >= -10 Then
                                    ' A "b" key is accepted only for couleur 2 or 4; chiffreb goes
                                    ' into chiffre2b, paired later with chiffre1h.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle43_6.Top = ctrl.Top + 53
                                        triangle43_6.Left = ctrl.Left
                                        triangle43_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle43_6.Top = triangle43_1.Top
                                        triangle43_6.Left = triangle43_1.Left
                                        ' Like the other first scans, a rejection here moves the
                                        ' picture home without changing Enabled, since the snap
                                        ' has not run.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                    b = b + 2
                Loop Until b > 5
                a = a + 1
            Loop Until a > 61
            ' After snapping beneath, look for a placed piece 30 pixels to the left on the same
            ' row and check its "d" key.
            If trg3 = 1 Then
                c = 1
                Do
                    d = 1
                    Do
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_6.Left - 30 = ctrl2.Left And triangle43_6.Top = ctrl2.Top Then


                                        ' All four couleur values pass for the "d" key; chiffred
                                        ' goes into chiffre3d, paired later with chiffre1g.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle43_6.Top = triangle43_1.Top
                                            triangle43_6.Left = triangle43_1.Left
                                            triangle43_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                        d = d + 2
                    Loop Until d > 5
                    c = c + 1
                Loop Until c > 61
            End If


            ' Then look for a placed piece 30 pixels to the right on the same row and check its
            ' "g" key; there is no piece-above check here because the snap itself is onto the
            ' piece above.
            If trg3 = 1 Then
                f = 1
                Do
                    g = 1
                    Do
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle43_6.Left + 30 = ctrl3.Left And triangle43_6.Top = ctrl3.Top Then
                                        ' A "g" key is accepted only for couleur 1 or 4; chiffreg
                                        ' goes into chiffre4g, paired later with chiffre1d.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle43_6.Top = triangle43_1.Top
                                            triangle43_6.Left = triangle43_1.Left
                                            triangle43_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                        g = g + 2
                    Loop Until g > 5
                    f = f + 1
                Loop Until f > 61
            End If
            ' Same occupancy check again, against the position set by the snap beneath.
            h = 1
            Do
                i = 2
                Do
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle43_6.Top = ctrl4.Top And triangle43_6.Left = ctrl4.Left And ctrl4.Name <> "triangle43_6" Then

                                    triangle43_6.Enabled = True
                                    triangle43_6.Top = triangle43_1.Top
                                    triangle43_6.Left = triangle43_1.Left
                                    triangle43_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                    i = i + 2
                Loop Until i > 6
                h = h + 1
            Loop Until h > 61
            ' The form for the snap beneath pairs chiffre2b with chiffre1h in the first row, then
            ' the left neighbour and the right neighbour in the second and third rows.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction and division the larger value goes first; with chiffre2b = 1
                    ' and chiffre1h = 4 the row reads 4 - 1.
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"
                End If
                ' The second row uses the left neighbour's chiffre3d against chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If

                ' The third row uses the right neighbour's chiffre4g against chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Rows whose neighbour was not found show "/" and have their result fields
                ' disabled.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' When chiffremultiple is 1, the nombrechiffre prefixes go on the first row and on
                ' each filled extra row.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped, so the drop is undone by moving the picture to triangle43_1's
        ' position; Enabled was never changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle43_6.Top = triangle43_1.Top
            triangle43_6.Left = triangle43_1.Left
        End If
        ' Exactly one of the three trg flags can be 1 here, so each accepted drop adds one to
        ' compteurtriangle and shows the new count in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle

        End If

    End Sub


End Class
