' Handles releasing the mouse on the puzzle piece triangle19_4. A right click swaps it for
' triangle19_5; any other release tries to fit it against pieces already on Panel1. The fit is
' tried in a fixed order: right of a placed piece, then left of one, then below one. Each try
' snaps within 10 pixels, checks side colours through couleur_triangle and reads side numbers
' through chiffrage, both via shared fields (couleur1/couleur,
' chiffre/chiffreg/chiffred/chiffreb). A colour mismatch or an occupied spot sends the piece back
' to triangle19_1's position. A successful fit opens a calculseul form with one to three number
' pairs, signed according to the shared operation field, and bumps the placed-piece counter.
Imports System.Math
Imports AxTransPicture
Imports System.Runtime.CompilerServices

Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Apart from the right-button path, every way out of this handler leaves the piece either
    ''' snapped next to a neighbour or moved back to triangle19_1's Top and Left.
    ''' </summary>
    Private Sub triangle19_4_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle19_4.MouseUpEvent


        ' In the VB mouse-button convention, 2 is the right button. It hides this piece and brings
        ' triangle19_5 to the front. The placement checks below do not run after it.
        If e.button = 2 Then
            triangle19_4.Visible = False
            triangle19_5.Visible = True
            triangle19_5.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. The placement logic below runs for every button
        ' value except 2, which has already exited.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' The nine tr flags record which contacts this drop made. The suffix 1, 2 or 3 is the
        ' attempt (right-of, left-of, below); g is the snapping contact, d the second contact and
        ' h the third. They are zeroed on every release, so an earlier drop cannot leave a contact
        ' marked.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own side numbers: 2 on the g side, 9 on the d side and 2 on the h
        ' side. Each is paired with the number read from a touching neighbour when the calculseul
        ' form is filled.
        chiffre1g = 2
        chiffre1d = 9
        chiffre1h = 2

        ' Attempt 1 fits the piece to the right of a placed piece. It builds the names triangle1_1
        ' to triangle61_5 with an odd second index and looks for a control of that name. A control
        ' with Enabled = False counts as already on the board, because snapping disables the piece
        ' itself.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                ' Each built name is compared with every control in Panel1, so one full scan makes
                ' 183 names times the panel's control count comparisons. The scan keeps going
                ' after a snap.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Drops are considered only when Top is above socle1.Top minus one
                        ' triangle height. Example: socle1.Top 600 and a height of 50 give a limit
                        ' of 550, so a drop at Top 560 snaps to nothing here.
                        If ctrl.Enabled = False And triangle19_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", and the
                            ' count 12 reaches past the end of the name. So triangle12_3 gives
                            ' couleur1 = "coul12_3d", naming that neighbour's d side. The couleur
                            ' tested afterwards is whatever couleur_triangle leaves.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The target spot is the neighbour's Left + 30 at the same Top, and
                            ' both offsets must lie in -10..10. Example: a neighbour at Left 100,
                            ' Top 200 and a drop at Left 137, Top 195 give offsets 7 and -5, so
                            ' the piece snaps to 130, 200. A drop at Left 141 gives 11 and is not
                            ' snapped.
                            If triangle19_4.Top - ctrl.Top <= 10 And triangle19_4.Top - ctrl.Top >= -10 And triangle19_4.Left - (ctrl.Left + 30) <= 10 And triangle19_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' A d side is accepted with colour 3 or 4. The g-side checks
                                ' accept 2 or 4 and the b-side checks 1 or 4, so 4 passes on every
                                ' side.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is given the same coul…d name through chiffre, and
                                    ' the number is taken from chiffred. Pair 1 of the form uses
                                    ' that number.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' After the snap the piece sits at whole offsets from its
                                    ' neighbour. The exact-equality tests for the other two
                                    ' contacts rely on that.
                                    triangle19_4.Top = ctrl.Top
                                    triangle19_4.Left = ctrl.Left + 30
                                    ' Disabling the snapped piece makes it count as placed. That
                                    ' is why the overlap check below skips the name triangle19_4.
                                    triangle19_4.Enabled = False
                                    ' trg1 = 1 enables the two further contact checks and the form
                                    ' for attempt 1, and keeps attempts 2 and 3 from running.
                                    trg1 = 1
                                Else
                                    ' A colour mismatch at the snap spot returns the piece to
                                    ' triangle19_1 and ends the handler. No form opens and
                                    ' compteurtriangle stays unchanged.
                                    triangle19_4.Top = triangle19_1.Top
                                    triangle19_4.Left = triangle19_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second contact for attempt 1: a placed odd piece exactly 30 pixels right of the snapped
        ' piece at the same Top touches its d side. No tolerance is applied here.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g side is read and must be colour 2 or 4. Its
                                ' number goes to chiffre3g and is later paired with chiffre1d (9).
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Both coordinates must match to the pixel; a piece at Left + 29
                                ' is not treated as a neighbour.
                                If triangle19_4.Left + 30 = ctrl2.Left And triangle19_4.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On a mismatch the piece, already disabled by the snap,
                                        ' is re-enabled and returned to triangle19_1. This undoes
                                        ' the placement made above.
                                        triangle19_4.Top = triangle19_1.Top
                                        triangle19_4.Left = triangle19_1.Left
                                        triangle19_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third contact for attempt 1: a placed odd piece directly above. Its b side must be
        ' colour 1 or 4, and its number chiffre4b is paired with chiffre1h (2).
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' A neighbour whose Top is 53 less at the same Left sits one row
                                ' up. 53 is the same row step that attempt 3 adds when hanging a
                                ' piece below another.
                                If triangle19_4.Top - 53 = ctrl3.Top And triangle19_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle19_4.Top = triangle19_1.Top
                                        triangle19_4.Left = triangle19_1.Left
                                        triangle19_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check: a placed piece with an even second index (2, 4 or 6) at exactly the same
        ' Top and Left means the spot is taken. The piece then goes back to triangle19_1 and the
        ' handler ends. This check runs even when attempt 1 did not snap, and then tests the raw
        ' drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' The name test stops the piece from matching itself, since its own
                            ' index 4 is even and it is disabled once snapped.
                            If triangle19_4.Top = ctrl4.Top And triangle19_4.Left = ctrl4.Left And ctrl4.Name <> "triangle19_4" Then
                                triangle19_4.Enabled = True
                                triangle19_4.Top = triangle19_1.Top
                                triangle19_4.Left = triangle19_1.Left
                                triangle19_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next


            Next
        Next

        ' Each successful right-of drop builds a new calculseul form. Pair 1 sets the neighbour's
        ' chiffre2d against the piece's chiffre1g (2).
        If trg1 = 1 Then
            Dim U As New calculseul
            U.Show()
            ' Timer2 is started and valide.Text set to "1" as soon as the form opens, before its
            ' number boxes are filled.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign and order. 1 keeps neighbour-then-piece with "+". 2 and 4
            ' put whichever value compares greater first, with "-" or ":". 3 uses "x" and a random
            ' order. Example: with operation 2, chiffre2d = 5 shows 5 - 2, while chiffre2d = 1
            ' shows 2 - 1.
            If operation = 1 Then
                U.chiffre1.Text = chiffre2d
                U.chiffre2.Text = chiffre1g
                U.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' When the two values are equal the Else branch runs and shows chiffre1g
                    ' first, which prints the same numbers either way.
                    If chiffre2d > chiffre1g Then
                        U.chiffre1.Text = chiffre2d
                        U.chiffre2.Text = chiffre1g
                    Else
                        U.chiffre1.Text = chiffre1g
                        U.chiffre2.Text = chiffre2d
                    End If
                    U.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Int(2 * Rnd() + 1) is 1 when Rnd is below 0.5 and 2 from 0.5 up, so both
                        ' factor orders are equally likely. Randomize with no argument reseeds
                        ' from the system timer.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            U.chiffre1.Text = chiffre2d
                            U.chiffre2.Text = chiffre1g
                        Else
                            U.chiffre1.Text = chiffre1g
                            U.chiffre2.Text = chiffre2d
                        End If

                        U.signe1.Text = "x"
                    Else
                        ' An operation value outside 1 to 4 leaves signe1 and the first two number
                        ' boxes untouched by this code.
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                U.chiffre1.Text = chiffre2d
                                U.chiffre2.Text = chiffre1g
                            Else
                                U.chiffre1.Text = chiffre1g
                                U.chiffre2.Text = chiffre2d
                            End If
                            U.signe1.Text = ":"
                        End If
                    End If
                End If
            End If

            ' Pair 2 is built only when the right-hand contact was made. It sets chiffre3g against
            ' the piece's d number chiffre1d (9), using the same operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    U.chiffre3.Text = chiffre3g
                    U.chiffre4.Text = chiffre1d
                    U.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            U.chiffre3.Text = chiffre3g
                            U.chiffre4.Text = chiffre1d
                        Else
                            U.chiffre3.Text = chiffre1d
                            U.chiffre4.Text = chiffre3g
                        End If
                        U.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                U.chiffre3.Text = chiffre3g
                                U.chiffre4.Text = chiffre1d
                            Else
                                U.chiffre3.Text = chiffre1d
                                U.chiffre4.Text = chiffre3g
                            End If

                            U.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    U.chiffre3.Text = chiffre3g
                                    U.chiffre4.Text = chiffre1d
                                Else
                                    U.chiffre3.Text = chiffre1d
                                    U.chiffre4.Text = chiffre3g
                                End If
                                U.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If


            ' Pair 3 likewise needs the contact above. It sets chiffre4b from the upper neighbour
            ' against chiffre1h (2).
            If trh1 = 1 Then
                If operation = 1 Then
                    U.chiffre5.Text = chiffre4b
                    U.chiffre6.Text = chiffre1h
                    U.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            U.chiffre5.Text = chiffre4b
                            U.chiffre6.Text = chiffre1h
                        Else
                            U.chiffre5.Text = chiffre1h
                            U.chiffre6.Text = chiffre4b
                        End If
                        U.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                U.chiffre5.Text = chiffre4b
                                U.chiffre6.Text = chiffre1h
                            Else
                                U.chiffre5.Text = chiffre1h
                                U.chiffre6.Text = chiffre4b
                            End If

                            U.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    U.chiffre5.Text = chiffre4b
                                    U.chiffre6.Text = chiffre1h
                                Else
                                    U.chiffre5.Text = chiffre1h
                                    U.chiffre6.Text = chiffre4b
                                End If
                                U.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' A missing contact puts "/" in its two number boxes and disables its result box, so
            ' nothing can be entered there.
            If trd1 = 0 Then
                U.chiffre3.Text = "/"
                U.chiffre4.Text = "/"
                U.resultat2.Text = "/"
                U.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                U.chiffre5.Text = "/"
                U.chiffre6.Text = "/"
                U.resultat3.Text = "/"
                U.resultat3.Enabled = False
            End If

            ' With both extra contacts missing, total is also set to "/" and disabled, leaving
            ' pair 1 as the only exercise.
            If trd1 = 0 And trh1 = 0 Then
                U.total.Text = "/"
                U.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown number gets a label of nombrechiffre followed
            ' by " x". m3 to m6 are set only for pairs that exist, and the colon in each
            ' single-line If puts both labels under the one condition.
            If chiffremultiple = 1 Then
                U.m1.Text = nombrechiffre & " x"
                U.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then U.m3.Text = nombrechiffre & " x" : U.m4.Text = nombrechiffre & " x"
                If trh1 = 1 Then U.m5.Text = nombrechiffre & " x" : U.m6.Text = nombrechiffre & " x"
            End If
        End If

        ' Attempt 2 runs only when attempt 1 did not snap, and fits the piece to the left of a
        ' placed piece. The target is the neighbour's Left - 30 at the same Top, again within ±10,
        ' and the neighbour's g side must be colour 2 or 4.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle19_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a neighbour at Left 100, Top 200 sets the target at
                                ' Left 70. A drop at Left 63, Top 208 gives offsets -7 and 8, so
                                ' the piece snaps to 70, 200.
                                If triangle19_4.Top - ctrl.Top <= 10 And triangle19_4.Top - ctrl.Top >= -10 And triangle19_4.Left - (ctrl.Left - 30) <= 10 And triangle19_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle19_4.Top = ctrl.Top
                                        triangle19_4.Left = ctrl.Left - 30
                                        triangle19_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this left-of snap; nothing in
                                        ' this handler resets it.
                                        gauche = 1
                                    Else
                                        triangle19_4.Top = triangle19_1.Top
                                        triangle19_4.Left = triangle19_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Second contact for attempt 2: a placed piece exactly 30 pixels left of the snapped
            ' piece touches its g side. That neighbour's d side is read (colour 3 or 4) into
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle19_4.Left - 30 = ctrl2.Left And triangle19_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle19_4.Top = triangle19_1.Top
                                            triangle19_4.Left = triangle19_1.Left
                                            triangle19_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The third contact for attempt 2 is the same above-check as attempt 1: Top 53 less at
            ' the same Left, b side colour 1 or 4, number into chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle19_4.Top - 53 = ctrl3.Top And triangle19_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle19_4.Top = triangle19_1.Top
                                            triangle19_4.Left = triangle19_1.Left
                                            triangle19_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This is the same overlap check as after attempt 1, reached only when attempt 1 did
            ' not snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                ' The name test skips the piece itself, which the left-of snap has
                                ' just disabled.
                                If triangle19_4.Top = ctrl4.Top And triangle19_4.Left = ctrl4.Left And ctrl4.Name <> "triangle19_4" Then
                                    triangle19_4.Enabled = True
                                    triangle19_4.Top = triangle19_1.Top
                                    triangle19_4.Left = triangle19_1.Left
                                    triangle19_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next


                Next
            Next

            ' For a left-of snap the sides swap. Pair 1 sets the neighbour's g number chiffre2g
            ' against the piece's d number chiffre1d (9).
            If trg2 = 1 Then
                Dim U As New calculseul

                U.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    U.chiffre1.Text = chiffre2g
                    U.chiffre2.Text = chiffre1d
                    U.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' The order for subtraction and division is decided separately for each
                        ' pair. So pair 1 may show the neighbour first while pair 2 shows the
                        ' piece first.
                        If chiffre2g > chiffre1d Then
                            U.chiffre1.Text = chiffre2g
                            U.chiffre2.Text = chiffre1d
                        Else
                            U.chiffre1.Text = chiffre1d
                            U.chiffre2.Text = chiffre2g
                        End If
                        U.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                U.chiffre1.Text = chiffre2g
                                U.chiffre2.Text = chiffre1d
                            Else
                                U.chiffre1.Text = chiffre1d
                                U.chiffre2.Text = chiffre2g
                            End If
                            U.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    U.chiffre1.Text = chiffre2g
                                    U.chiffre2.Text = chiffre1d
                                Else
                                    U.chiffre1.Text = chiffre1d
                                    U.chiffre2.Text = chiffre2g
                                End If
                                U.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' Pair 2 needs the left contact. It sets the left neighbour's d number chiffre3d
                ' against the piece's g number chiffre1g (2).
                If trd2 = 1 Then
                    If operation = 1 Then
                        U.chiffre3.Text = chiffre3d
                        U.chiffre4.Text = chiffre1g
                        U.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                U.chiffre3.Text = chiffre3d
                                U.chiffre4.Text = chiffre1g
                            Else
                                U.chiffre3.Text = chiffre1g
                                U.chiffre4.Text = chiffre3d
                            End If
                            U.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    U.chiffre3.Text = chiffre3d
                                    U.chiffre4.Text = chiffre1g
                                Else
                                    U.chiffre3.Text = chiffre1g
                                    U.chiffre4.Text = chiffre3d
                                End If
                                U.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        U.chiffre3.Text = chiffre3d
                                        U.chiffre4.Text = chiffre1g
                                    Else
                                        U.chiffre3.Text = chiffre1g
                                        U.chiffre4.Text = chiffre3d
                                    End If
                                    U.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Pair 3 is the same as in attempt 1: chiffre4b from the piece above against
                ' chiffre1h (2).
                If trh2 = 1 Then
                    If operation = 1 Then
                        U.chiffre5.Text = chiffre4b
                        U.chiffre6.Text = chiffre1h
                        U.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                U.chiffre5.Text = chiffre4b
                                U.chiffre6.Text = chiffre1h
                            Else
                                U.chiffre5.Text = chiffre1h
                                U.chiffre6.Text = chiffre4b
                            End If
                            U.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    U.chiffre5.Text = chiffre4b
                                    U.chiffre6.Text = chiffre1h
                                Else
                                    U.chiffre5.Text = chiffre1h
                                    U.chiffre6.Text = chiffre4b
                                End If

                                U.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        U.chiffre5.Text = chiffre4b
                                        U.chiffre6.Text = chiffre1h
                                    Else
                                        U.chiffre5.Text = chiffre1h
                                        U.chiffre6.Text = chiffre4b
                                    End If
                                    U.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Missing pairs are filled with "/" as after attempt 1, keyed here on trd2 and
                ' trh2.
                If trd2 = 0 Then
                    U.chiffre3.Text = "/"
                    U.chiffre4.Text = "/"
                    U.resultat2.Text = "/"
                    U.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    U.chiffre5.Text = "/"
                    U.chiffre6.Text = "/"
                    U.resultat3.Text = "/"
                    U.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    U.total.Text = "/"
                    U.total.Enabled = False
                End If
                ' The labels follow the same rule: m1 and m2 always, m3 to m6 only for pairs that
                ' were built.
                If chiffremultiple = 1 Then

                    U.m1.Text = nombrechiffre & " x"
                    U.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then U.m3.Text = nombrechiffre & " x" : U.m4.Text = nombrechiffre & " x"
                    If trh2 = 1 Then U.m5.Text = nombrechiffre & " x" : U.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Attempt 3 runs only when neither side snap happened, and hangs the piece below a placed
        ' piece. The target is the neighbour's Top + 53 at the same Left, and the neighbour's b
        ' side must be colour 1 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' The height limit is tested on the drop position, before the piece is
                            ' moved down to the snap spot.
                            If ctrl.Enabled = False And triangle19_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a neighbour at Top 200, Left 100 and a drop at Top 260,
                                ' Left 96 give offsets 260 - 200 - 53 = 7 and -4, so the piece
                                ' snaps to 253, 100.
                                If triangle19_4.Top - ctrl.Top - 53 <= 10 And triangle19_4.Top - ctrl.Top - 53 >= -10 And triangle19_4.Left - ctrl.Left <= 10 And triangle19_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The new Top is one row step of 53 below the neighbour,
                                        ' at the same Left.
                                        triangle19_4.Top = ctrl.Top + 53
                                        triangle19_4.Left = ctrl.Left
                                        triangle19_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle19_4.Top = triangle19_1.Top
                                        triangle19_4.Left = triangle19_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Second contact for attempt 3: a placed piece exactly 30 pixels to the left, on the
            ' new row. Its d side (colour 3 or 4) fills chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle19_4.Left - 30 = ctrl2.Left And triangle19_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle19_4.Top = triangle19_1.Top
                                            triangle19_4.Left = triangle19_1.Left
                                            triangle19_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The third contact for attempt 3 is on the right, not above: a placed piece exactly
            ' 30 pixels to the right. Its g side (colour 2 or 4) fills chiffre4g. No above-check
            ' is made for a piece hung below another.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle19_4.Left + 30 = ctrl3.Left And triangle19_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle19_4.Top = triangle19_1.Top
                                            triangle19_4.Left = triangle19_1.Left
                                            triangle19_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This is the same overlap check again, reached only after both side attempts failed.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle19_4.Top = ctrl4.Top And triangle19_4.Left = ctrl4.Left And ctrl4.Name <> "triangle19_4" Then
                                    triangle19_4.Enabled = True
                                    triangle19_4.Top = triangle19_1.Top
                                    triangle19_4.Left = triangle19_1.Left
                                    triangle19_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next


                Next
            Next
            ' Pairs for a below snap: the upper neighbour's chiffre2b against chiffre1h (2), the
            ' left neighbour's chiffre3d against chiffre1g (2), and the right neighbour's
            ' chiffre4g against chiffre1d (9).
            If trg3 = 1 Then
                Dim U As New calculseul
                U.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    U.chiffre1.Text = chiffre2b
                    U.chiffre2.Text = chiffre1h
                    U.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            U.chiffre1.Text = chiffre2b
                            U.chiffre2.Text = chiffre1h
                        Else
                            U.chiffre1.Text = chiffre1h
                            U.chiffre2.Text = chiffre2b
                        End If
                        U.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            ' Each multiplication pair draws its own random order, so the orders
                            ' of the three pairs are independent of each other.
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                U.chiffre1.Text = chiffre2b
                                U.chiffre2.Text = chiffre1h
                            Else
                                U.chiffre1.Text = chiffre1h
                                U.chiffre2.Text = chiffre2b
                            End If
                            U.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    U.chiffre1.Text = chiffre2b
                                    U.chiffre2.Text = chiffre1h
                                Else
                                    U.chiffre1.Text = chiffre1h
                                    U.chiffre2.Text = chiffre2b
                                End If
                                U.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' Pair 2 needs the left contact of the hung piece: chiffre3d against chiffre1g
                ' (2).
                If trd3 = 1 Then
                    If operation = 1 Then
                        U.chiffre3.Text = chiffre3d
                        U.chiffre4.Text = chiffre1g
                        U.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                U.chiffre3.Text = chiffre3d
                                U.chiffre4.Text = chiffre1g
                            Else
                                U.chiffre3.Text = chiffre1g
                                U.chiffre4.Text = chiffre3d
                            End If
                            U.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    U.chiffre3.Text = chiffre3d
                                    U.chiffre4.Text = chiffre1g
                                Else
                                    U.chiffre3.Text = chiffre1g
                                    U.chiffre4.Text = chiffre3d
                                End If
                                U.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        U.chiffre3.Text = chiffre3d
                                        U.chiffre4.Text = chiffre1g
                                    Else
                                        U.chiffre3.Text = chiffre1g
                                        U.chiffre4.Text = chiffre3d
                                    End If
                                    U.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Pair 3 here comes from the right-hand contact: chiffre4g against chiffre1d (9).
                If trh3 = 1 Then
                    If operation = 1 Then
                        U.chiffre5.Text = chiffre4g
                        U.chiffre6.Text = chiffre1d
                        U.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                U.chiffre5.Text = chiffre4g
                                U.chiffre6.Text = chiffre1d
                            Else
                                U.chiffre5.Text = chiffre1d
                                U.chiffre6.Text = chiffre4g
                            End If
                            U.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    U.chiffre5.Text = chiffre4g
                                    U.chiffre6.Text = chiffre1d
                                Else
                                    U.chiffre5.Text = chiffre1d
                                    U.chiffre6.Text = chiffre4g
                                End If
                                U.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        U.chiffre5.Text = chiffre4g
                                        U.chiffre6.Text = chiffre1d
                                    Else
                                        U.chiffre5.Text = chiffre1d
                                        U.chiffre6.Text = chiffre4g
                                    End If
                                    U.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Missing pairs are filled with "/" and their result boxes disabled, keyed here on
                ' trd3 and trh3.
                If trd3 = 0 Then
                    U.chiffre3.Text = "/"
                    U.chiffre4.Text = "/"
                    U.resultat2.Text = "/"
                    U.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    U.chiffre5.Text = "/"
                    U.chiffre6.Text = "/"
                    U.resultat3.Text = "/"
                    U.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    U.total.Text = "/"
                    U.total.Enabled = False
                End If
                ' m1 and m2 are always labelled; m3 to m6 are labelled only for the pairs this
                ' below snap built.
                If chiffremultiple = 1 Then
                    U.m1.Text = nombrechiffre & " x"
                    U.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then U.m3.Text = nombrechiffre & " x" : U.m4.Text = nombrechiffre & " x"
                    If trh3 = 1 Then U.m5.Text = nombrechiffre & " x" : U.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' No attempt snapped, whether because the drop was too low or no placed piece lay within
        ' reach. The piece goes back to triangle19_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle19_4.Top = triangle19_1.Top
            triangle19_4.Left = triangle19_1.Left
        End If

        ' compteurtriangle is incremented only here and shown in compteur. Every early Exit Sub
        ' above leaves it unchanged.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
