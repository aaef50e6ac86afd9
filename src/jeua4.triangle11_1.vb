' On mouse release, this tries to snap the dragged triangle11_1 piece next to a piece already
' fixed on Panel1, then opens a calculseul window that lists arithmetic pairs built from the
' touching edge numbers. Three placements are tried in a fixed order: right of an anchor, then
' left of an anchor, then above an anchor, each only if the earlier ones found nothing. After a
' snap, any placed neighbours at exactly 30 pixels across or 53 pixels down must have matching
' edge colours. Colours and numbers pass through shared fields: couleur1 or chiffre is set to a
' "coul" key, couleur_triangle or chiffrage is called, and the result is read from couleur or from
' chiffred, chiffreg or chiffreh. A colour mismatch, or landing exactly on another placed piece,
' sends the piece back to triangle11_2's spot and ends the handler, while a successful snap adds
' one to compteurtriangle.
Partial Public Class jeua4
    Inherits Form

    Private Sub triangle11_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_1.MouseUpEvent
        ' The right button swaps this piece for triangle11_2 and brings that one forward. The rest
        ' of the handler does not run for the now hidden triangle11_1.
        If e.button = 2 Then
            triangle11_1.Visible = False
            triangle11_2.Visible = True
            triangle11_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown, but the placement logic below runs for any
        ' button other than 2.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags record, for each placement mode (1 right of an anchor, 2 left, 3
        ' above), whether the main snap happened (trg), whether a side neighbour matched (trd) and
        ' whether a vertical neighbour matched (trh). They are reset on every release so that an
        ' earlier drop cannot leak into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed edge numbers of this piece. chiffre1g, chiffre1d and chiffre1b are
        ' each paired with a neighbour number read through chiffrage to build the operations shown
        ' in calculseul.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1b = 5


        ' The loop tries the names triangle1_2 up to triangle61_6, using even suffixes only, and
        ' walks Panel1.Controls to find the control with each name. A name with no matching
        ' control simply matches nothing, at the cost of a full pass over the controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then ' triangle trouvé
                        ' A disabled control is one already fixed on the board. Only those whose
                        ' top lies above socle1's top by more than triangle1_1's height can act as
                        ' an anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter "triangle" prefix, so
                            ' "triangle5_4" yields "5_4" and couleur1 becomes "coul5_4d".
                            ' couleur_triangle reads that key and leaves its answer in couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap tolerance: the piece must be within 10 pixels, vertically and
                            ' horizontally, of the point 30 pixels right of the anchor. For
                            ' example, an anchor at Left 110, Top 200 and the piece at Left 143,
                            ' Top 205 give offsets 3 and 5, so the piece snaps to Left 140, Top
                            ' 200.
                            If triangle11_1.Top - ctrl.Top <= 10 And triangle11_1.Top - ctrl.Top >= -10 And triangle11_1.Left - (ctrl.Left + 30) <= 10 And triangle11_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour 4 is accepted on every edge in this handler; on this edge
                                ' the only other accepted value is 1.
                                If couleur = 1 Or couleur = 4 Then

                                    ' The same key is passed to chiffrage, whose result is read
                                    ' from chiffred into chiffre2d as the first number of the
                                    ' first operation row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' Aligning exactly to the anchor's grid point is what lets the
                                    ' neighbour tests below use exact equality rather than a
                                    ' tolerance.
                                    triangle11_1.Top = ctrl.Top
                                    triangle11_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, in the same way as
                                    ' the anchor it was snapped to.
                                    triangle11_1.Enabled = False
                                    ' The scan keeps going after a snap, so a later anchor that is
                                    ' also in range would move the piece again and overwrite
                                    ' chiffre2d.
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece goes back to triangle11_2's
                                    ' spot, and nothing is counted or shown.
                                    triangle11_1.Top = triangle11_2.Top
                                    triangle11_1.Left = triangle11_2.Left
                                   
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' Once the piece has snapped right of an anchor, a placed piece exactly 30 pixels further
        ' right is its second neighbour. The match must be exact because the piece now sits on
        ' grid coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then ' triangle trouvé
                            If ctrl2.Enabled = False Then
                                ' For this neighbour the key uses the "g" suffix, and the accepted
                                ' colours are 3 or 4.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle11_1.Left + 30 = ctrl2.Left And triangle11_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's number is read from chiffreg and kept in
                                        ' chiffre3g for the second operation row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch on a second neighbour undoes the snap: the
                                        ' piece returns to triangle11_2's spot and is enabled
                                        ' again so it can be dragged anew.
                                        triangle11_1.Top = triangle11_2.Top
                                        triangle11_1.Left = triangle11_2.Left
                                        triangle11_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If


        ' A placed piece exactly 53 pixels below this one, at the same Left, is the vertical
        ' neighbour. Its "h" colour must be 2 or 4, and its number goes into chiffre4h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then ' triangle trouvé
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle11_1.Top + 53 = ctrl3.Top And triangle11_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle11_1.Top = triangle11_2.Top
                                        triangle11_1.Left = triangle11_2.Left
                                        triangle11_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Two windows are declared: triangle21 serves the first two placement modes and triangle22
        ' serves the third.
        Dim triangle21 As calculseul
        Dim triangle22 As calculseul

        ' Collision check over odd-suffix names: if another placed control sits at exactly the
        ' same Top and Left, the drop is undone and the handler ends before any window opens or
        ' the counter changes. The name test stops the piece from colliding with itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then ' triangle trouvé
                        If ctrl4.Enabled = False Then
                            ' Enabled is set to True twice around the move back; a single
                            ' assignment would have the same effect.
                            If triangle11_1.Top = ctrl4.Top And triangle11_1.Left = ctrl4.Left And ctrl4.Name <> "triangle11_1" Then
                                triangle11_1.Enabled = True
                                triangle11_1.Top = triangle11_2.Top
                                triangle11_1.Left = triangle11_2.Left
                                triangle11_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next

        Next

        ' Each successful drop opens one window. Each row pairs a neighbour number with this
        ' piece's own edge number, and operation chooses both the sign and the order of the two
        ' numbers.
        If trg1 = 1 Then


            ' Show opens the window without blocking, so the handler keeps running and fills the
            ' labels after the window has appeared.
            triangle21 = New calculseul
            triangle21.Show()

            ' For operation 1 (addition), the neighbour number always comes first.
            If operation = 1 Then
                triangle21.chiffre1.Text = chiffre2d
                triangle21.chiffre2.Text = chiffre1g
                triangle21.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is placed first so the shown difference is
                ' never negative. For example, 3 and 1 show as 3 - 1, and 0 and 1 show as 1 - 0.
                If chiffre2d > chiffre1g Then
                    triangle21.chiffre1.Text = chiffre2d
                    triangle21.chiffre2.Text = chiffre1g
                Else
                    triangle21.chiffre1.Text = chiffre1g
                    triangle21.chiffre2.Text = chiffre2d
                End If
                triangle21.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is drawn at random. Rnd returns a value in [0, 1),
                ' so Int(2 * Rnd() + 1) is 1 or 2; a draw of 0.7 gives Int(2.4) = 2, which puts
                ' the piece's own number first. Randomize reseeds from the system timer before
                ' each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    triangle21.chiffre1.Text = chiffre2d
                    triangle21.chiffre2.Text = chiffre1g
                Else
                    triangle21.chiffre1.Text = chiffre1g
                    triangle21.chiffre2.Text = chiffre2d
                End If
                triangle21.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, following the same rule as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    triangle21.chiffre1.Text = chiffre2d
                    triangle21.chiffre2.Text = chiffre1g
                Else
                    triangle21.chiffre1.Text = chiffre1g
                    triangle21.chiffre2.Text = chiffre2d
                End If
                triangle21.signe1.Text = ":"
            End If


            ' The second row is filled only when the side neighbour matched; its number chiffre3g
            ' is paired with chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    triangle21.chiffre3.Text = chiffre3g
                    triangle21.chiffre4.Text = chiffre1d
                    triangle21.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        triangle21.chiffre3.Text = chiffre3g
                        triangle21.chiffre4.Text = chiffre1d
                    Else
                        triangle21.chiffre3.Text = chiffre1d
                        triangle21.chiffre4.Text = chiffre3g
                    End If
                    triangle21.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        triangle21.chiffre3.Text = chiffre3g
                        triangle21.chiffre4.Text = chiffre1d
                    Else
                        triangle21.chiffre3.Text = chiffre1d
                        triangle21.chiffre4.Text = chiffre3g
                    End If
                    triangle21.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        triangle21.chiffre3.Text = chiffre3g
                        triangle21.chiffre4.Text = chiffre1d
                    Else
                        triangle21.chiffre3.Text = chiffre1d
                        triangle21.chiffre4.Text = chiffre3g
                    End If
                    triangle21.signe2.Text = ":"
                End If
            End If

            ' The third row is filled only when the lower neighbour matched, pairing chiffre4h
            ' with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    triangle21.chiffre5.Text = chiffre4h
                    triangle21.chiffre6.Text = chiffre1b
                    triangle21.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        triangle21.chiffre5.Text = chiffre4h
                        triangle21.chiffre6.Text = chiffre1b
                    Else
                        triangle21.chiffre5.Text = chiffre1b
                        triangle21.chiffre6.Text = chiffre4h
                    End If
                    triangle21.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        triangle21.chiffre5.Text = chiffre4h
                        triangle21.chiffre6.Text = chiffre1b
                    Else
                        triangle21.chiffre5.Text = chiffre1b
                        triangle21.chiffre6.Text = chiffre4h
                    End If
                    triangle21.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        triangle21.chiffre5.Text = chiffre4h
                        triangle21.chiffre6.Text = chiffre1b
                    Else
                        triangle21.chiffre5.Text = chiffre1b
                        triangle21.chiffre6.Text = chiffre4h
                    End If
                    triangle21.signe3.Text = ":"
                End If
            End If

            ' Rows without a neighbour are filled with "/" and their result boxes are disabled, so
            ' only rows that show an operation take an answer.
            If trd1 = 0 Then
                triangle21.chiffre3.Text = "/"
                triangle21.chiffre4.Text = "/"
                triangle21.resultat2.Text = "/"
                triangle21.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                triangle21.chiffre5.Text = "/"
                triangle21.chiffre6.Text = "/"
                triangle21.resultat3.Text = "/"
                triangle21.resultat3.Enabled = False
            End If
            ' When neither extra row is present, the total box is also set to "/" and disabled,
            ' leaving just the first row to answer.
            If trd1 = 0 And trh1 = 0 Then
                triangle21.total.Text = "/"
                triangle21.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand gets a "nombrechiffre x" prefix in its
            ' m label. The m labels of absent rows keep whatever text calculseul gives them.
            If chiffremultiple = 1 Then
                triangle21.m1.Text = nombrechiffre & " x"
                triangle21.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    triangle21.m3.Text = nombrechiffre & " x"
                    triangle21.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    triangle21.m5.Text = nombrechiffre & " x"
                    triangle21.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Second mode, tried only when the piece did not snap right of an anchor. It now looks for
        ' an anchor to the piece's right, so the piece ends up 30 pixels left of that anchor, and
        ' it reads the anchor's "g" colour.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then ' triangle trouvé
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10-pixel tolerance is used, around the point 30 pixels
                                ' left of the anchor. For example, an anchor at Left 200 and the
                                ' piece at Left 165 give 165 - 170 = -5, so the piece snaps to
                                ' Left 170.
                                If triangle11_1.Top - ctrl.Top <= 10 And triangle11_1.Top - ctrl.Top >= -10 And triangle11_1.Left - (ctrl.Left - 30) <= 10 And triangle11_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        ' The anchor's number comes from chiffreg into chiffre2g,
                                        ' which becomes the first operand in this mode's window.
                                        chiffre2g = chiffreg

                                        triangle11_1.Top = ctrl.Top
                                        triangle11_1.Left = ctrl.Left - 30
                                        triangle11_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this mode. It is a shared
                                        ' field and is not reset anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle11_1.Top = triangle11_2.Top
                                        triangle11_1.Left = triangle11_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The side neighbour here is a placed piece exactly 30 pixels left of the snapped
            ' piece. Its "d" colour must be 1 or 4, and its number lands in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then ' triangle trouvé
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle11_1.Left - 30 = ctrl2.Left And triangle11_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle11_1.Top = triangle11_2.Top
                                            triangle11_1.Left = triangle11_2.Left
                                            triangle11_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            ' The vertical neighbour check works as in the first mode, writing chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then ' triangle trouvé
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle11_1.Top + 53 = ctrl3.Top And triangle11_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle11_1.Top = triangle11_2.Top
                                            triangle11_1.Left = triangle11_2.Left
                                            triangle11_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same collision check as in the first mode, run against the piece's new position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then ' triangle trouvé
                            If ctrl4.Enabled = False Then
                                If triangle11_1.Top = ctrl4.Top And triangle11_1.Left = ctrl4.Left And ctrl4.Name <> "triangle11_1" Then
                                    triangle11_1.Enabled = True
                                    triangle11_1.Top = triangle11_2.Top
                                    triangle11_1.Left = triangle11_2.Left
                                    triangle11_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' Rows for the second mode pair chiffre2g with chiffre1d, chiffre3d with chiffre1g,
            ' and chiffre4h with chiffre1b, using the same sign and ordering rules as the first
            ' window.
            If trg2 = 1 Then
                triangle21 = New calculseul
                triangle21.Show()

                If operation = 1 Then
                    triangle21.chiffre1.Text = chiffre2g
                    triangle21.chiffre2.Text = chiffre1d
                    triangle21.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        triangle21.chiffre1.Text = chiffre2g
                        triangle21.chiffre2.Text = chiffre1d
                    Else
                        triangle21.chiffre1.Text = chiffre1d
                        triangle21.chiffre2.Text = chiffre2g
                    End If
                    triangle21.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        triangle21.chiffre1.Text = chiffre2g
                        triangle21.chiffre2.Text = chiffre1d
                    Else
                        triangle21.chiffre1.Text = chiffre1d
                        triangle21.chiffre2.Text = chiffre2g
                    End If
                    triangle21.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        triangle21.chiffre1.Text = chiffre2g
                        triangle21.chiffre2.Text = chiffre1d
                    Else
                        triangle21.chiffre1.Text = chiffre1d
                        triangle21.chiffre2.Text = chiffre2g
                    End If
                    triangle21.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        triangle21.chiffre3.Text = chiffre3d
                        triangle21.chiffre4.Text = chiffre1g
                        triangle21.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            triangle21.chiffre3.Text = chiffre3d
                            triangle21.chiffre4.Text = chiffre1g
                        Else
                            triangle21.chiffre3.Text = chiffre1g
                            triangle21.chiffre4.Text = chiffre3d
                        End If
                        triangle21.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            triangle21.chiffre3.Text = chiffre3d
                            triangle21.chiffre4.Text = chiffre1g
                        Else
                            triangle21.chiffre3.Text = chiffre1g
                            triangle21.chiffre4.Text = chiffre3d
                        End If
                        triangle21.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            triangle21.chiffre3.Text = chiffre3d
                            triangle21.chiffre4.Text = chiffre1g
                        Else
                            triangle21.chiffre3.Text = chiffre1g
                            triangle21.chiffre4.Text = chiffre3d
                        End If
                        triangle21.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        triangle21.chiffre5.Text = chiffre4h
                        triangle21.chiffre6.Text = chiffre1b
                        triangle21.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            triangle21.chiffre5.Text = chiffre4h
                            triangle21.chiffre6.Text = chiffre1b
                        Else
                            triangle21.chiffre5.Text = chiffre1b
                            triangle21.chiffre6.Text = chiffre4h
                        End If
                        triangle21.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            triangle21.chiffre5.Text = chiffre4h
                            triangle21.chiffre6.Text = chiffre1b
                        Else
                            triangle21.chiffre5.Text = chiffre1b
                            triangle21.chiffre6.Text = chiffre4h
                        End If
                        triangle21.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            triangle21.chiffre5.Text = chiffre4h
                            triangle21.chiffre6.Text = chiffre1b
                        Else
                            triangle21.chiffre5.Text = chiffre1b
                            triangle21.chiffre6.Text = chiffre4h
                        End If
                        triangle21.signe3.Text = ":"
                    End If
                End If

                ' Missing rows again get "/" and disabled result boxes, and the total is disabled
                ' when both extra rows are missing.
                If trd2 = 0 Then
                    triangle21.chiffre3.Text = "/"
                    triangle21.chiffre4.Text = "/"
                    triangle21.resultat2.Text = "/"
                    triangle21.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    triangle21.chiffre5.Text = "/"
                    triangle21.chiffre6.Text = "/"
                    triangle21.resultat3.Text = "/"
                    triangle21.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    triangle21.total.Text = "/"
                    triangle21.total.Enabled = False
                End If
                ' The multiplier prefix is applied only to rows that are actually present, as in
                ' the first mode.
                If chiffremultiple = 1 Then
                    triangle21.m1.Text = nombrechiffre & " x"
                    triangle21.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        triangle21.m3.Text = nombrechiffre & " x"
                        triangle21.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        triangle21.m5.Text = nombrechiffre & " x"
                        triangle21.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third mode, tried only when both side modes failed. The piece is placed 53 pixels above
        ' an anchor at the same Left, using the anchor's "h" colour, which must be 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then ' triangle trouvé
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The vertical test adds 53 to the Top difference. For example, an
                                ' anchor at Top 300 and the piece at Top 250 give 250 - 300 + 53 =
                                ' 3, which is within 10, so the piece moves to Top 247.
                                If triangle11_1.Top - ctrl.Top + 53 <= 10 And triangle11_1.Top - ctrl.Top + 53 >= -10 And triangle11_1.Left - ctrl.Left <= 10 And triangle11_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()

                                        ' The anchor's number is read from chiffreh into
                                        ' chiffre2h, the first operand of triangle22.
                                        chiffre2h = chiffreh

                                        triangle11_1.Top = ctrl.Top - 53
                                        triangle11_1.Left = ctrl.Left
                                        triangle11_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle11_1.Top = triangle11_2.Top
                                        triangle11_1.Left = triangle11_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a vertical snap, a placed piece exactly 30 pixels to the left is a side
            ' neighbour. Its "d" colour must be 1 or 4, and its number goes into chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then ' triangle trouvé
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle11_1.Left - 30 = ctrl2.Left And triangle11_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle11_1.Top = triangle11_2.Top
                                            triangle11_1.Left = triangle11_2.Left
                                            triangle11_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A placed piece exactly 30 pixels to the right is also checked. Its "g" colour must
            ' be 3 or 4, and its number is stored in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then ' triangle trouvé
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle11_1.Left + 30 = ctrl3.Left And triangle11_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle11_1.Top = triangle11_2.Top
                                            triangle11_1.Left = triangle11_2.Left
                                            triangle11_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Collision check for the third mode. It must run before the window is created so that
            ' an overlapping drop leaves no window open.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then ' triangle trouvé
                            If ctrl4.Enabled = False Then
                                If triangle11_1.Top = ctrl4.Top And triangle11_1.Left = ctrl4.Left And ctrl4.Name <> "triangle11_1" Then
                                    triangle11_1.Enabled = True
                                    triangle11_1.Top = triangle11_2.Top
                                    triangle11_1.Left = triangle11_2.Left
                                    triangle11_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' triangle22 shows chiffre2h with chiffre1b in the first row. The second row uses
            ' chiffre3d with chiffre1g, following the same sign and ordering rules as the other
            ' windows.
            If trg3 = 1 Then
                triangle22 = New calculseul
                triangle22.Show()

                If operation = 1 Then
                    triangle22.chiffre1.Text = chiffre2h
                    triangle22.chiffre2.Text = chiffre1b
                    triangle22.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        triangle22.chiffre1.Text = chiffre2h
                        triangle22.chiffre2.Text = chiffre1b
                    Else
                        triangle22.chiffre1.Text = chiffre1b
                        triangle22.chiffre2.Text = chiffre2h
                    End If
                    triangle22.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' As in the other rows, the multiplication order is a fresh random draw
                    ' between 1 and 2.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        triangle22.chiffre1.Text = chiffre2h
                        triangle22.chiffre2.Text = chiffre1b
                    Else
                        triangle22.chiffre1.Text = chiffre1b
                        triangle22.chiffre2.Text = chiffre2h
                    End If
                    triangle22.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        triangle22.chiffre1.Text = chiffre2h
                        triangle22.chiffre2.Text = chiffre1b
                    Else
                        triangle22.chiffre1.Text = chiffre1b
                        triangle22.chiffre2.Text = chiffre2h
                    End If
                    triangle22.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        triangle22.chiffre3.Text = chiffre3d
                        triangle22.chiffre4.Text = chiffre1g
                        triangle22.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            triangle22.chiffre3.Text = chiffre3d
                            triangle22.chiffre4.Text = chiffre1g
                        Else
                            triangle22.chiffre3.Text = chiffre1g
                            triangle22.chiffre4.Text = chiffre3d
                        End If
                        triangle22.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            triangle22.chiffre3.Text = chiffre3d
                            triangle22.chiffre4.Text = chiffre1g
                        Else
                            triangle22.chiffre3.Text = chiffre1g
                            triangle22.chiffre4.Text = chiffre3d
                        End If
                        triangle22.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            triangle22.chiffre3.Text = chiffre3d
                            triangle22.chiffre4.Text = chiffre1g
                        Else
                            triangle22.chiffre3.Text = chiffre1g
                            triangle22.chiffre4.Text = chiffre3d
                        End If
                        triangle22.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        triangle22.chiffre5.Text = chiffre4h
                        triangle22.chiffre6.Text = chiffre1b
                        triangle22.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            triangle22.chiffre5.Text = chiffre4h
                            triangle22.chiffre6.Text = chiffre1b
                        Else
                            triangle22.chiffre5.Text = chiffre1b
                            triangle22.chiffre6.Text = chiffre4h
                        End If
                        triangle22.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            triangle22.chiffre5.Text = chiffre4h
                            triangle22.chiffre6.Text = chiffre1b
                        Else
                            triangle22.chiffre5.Text = chiffre1b
                            triangle22.chiffre6.Text = chiffre4h
                        End If
                        triangle22.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            triangle22.chiffre5.Text = chiffre4h
                            triangle22.chiffre6.Text = chiffre1b
                        Else
                            triangle22.chiffre5.Text = chiffre1b
                            triangle22.chiffre6.Text = chiffre4h
                        End If
                        triangle22.signe3.Text = ":"
                    End If
                End If
                ' Empty rows are marked with "/" and their result boxes disabled, as in the other
                ' two modes.
                If trd3 = 0 Then
                    triangle22.chiffre3.Text = "/"
                    triangle22.chiffre4.Text = "/"
                    triangle22.resultat2.Text = "/"
                    triangle22.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    triangle22.chiffre5.Text = "/"
                    triangle22.chiffre6.Text = "/"
                    triangle22.resultat3.Text = "/"
                    triangle22.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    triangle22.total.Text = "/"
                    triangle22.total.Enabled = False
                End If

                ' The multiplier prefix for the third mode follows the same per-row rule.
                If chiffremultiple = 1 Then
                    triangle22.m1.Text = nombrechiffre & " x"
                    triangle22.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        triangle22.m3.Text = nombrechiffre & " x"
                        triangle22.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        triangle22.m5.Text = nombrechiffre & " x"
                        triangle22.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Any successful snap, in whichever mode, adds one to compteurtriangle and shows the new
        ' value in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no mode snapped, the piece returns to triangle11_2's position. Its Enabled state is
        ' left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle11_1.Top = triangle11_2.Top
            triangle11_1.Left = triangle11_2.Left
        End If


    End Sub
End Class
