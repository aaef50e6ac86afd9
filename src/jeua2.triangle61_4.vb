' When triangle61_4 is released, a right-click swaps it for triangle61_5; otherwise the tile tries
' to dock beside or below a disabled odd-numbered tile in Panel1, trying three positions in turn.
' Each attempt passes a "coul…" key through shared form fields: it sets couleur1 and calls
' couleur_triangle, then tests couleur, and it sets chiffre and calls chiffrage, then reads
' chiffred, chiffreg or chiffreb. A wrong colour, or an even tile already disabled at the same
' spot, sends the tile back to triangle61_1's position and ends the handler. A successful dock
' opens a new calculseul form with up to three number pairs, using the sign chosen by operation,
' and adds one to the placement counter.
Option Strict Off
Option Explicit On

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every outcome travels through fields not declared in this method, so the flags must be
    ''' cleared on each call. A mode is tried only when every earlier mode left its trg flag at 0.
    ''' Every rejection leaves through Exit Sub before the counter update at the end, so a rejected
    ''' drop is never counted.
    ''' </summary>
    Private Sub triangle61_4_MouseUpEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_4.MouseUpEvent

        ' Right-click hides this tile and shows triangle61_5. The placement code below does not run
        ' for triangle61_4.
        If eventArgs.button = 2 Then
            triangle61_4.Visible = False
            triangle61_5.Visible = True
            ' BringToFront puts the newly shown tile on top of the panel's z-order, so tiles
            ' overlapping it do not hide it.
            triangle61_5.BringToFront()
            Exit Sub
        End If
        If eventArgs.button = 1 Then
            ' Only the left button clears _mouseDown. A release with any other button except 2
            ' still runs the placement code without clearing it.
            _mouseDown = False
        End If
        ' trgN is set when mode N docks the tile; trdN and trhN are set when that mode also finds
        ' its two extra neighbours. The later branches test these values to choose what to do, so
        ' stale values from an earlier drop would open the wrong rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this tile's own numbers. Each exercise row pairs one of them with a
        ' neighbour's number whose key letter is the counterpart: chiffre1g with a d key,
        ' chiffre1d with a g key, and chiffre1h with a b key.
        chiffre1g = 6
        chiffre1d = 1
        chiffre1h = 5

        'grg-grd-grh
        For a = 1 To 61
            ' Only the odd tiles (_1, _3, _5) of each of the 61 groups are searched as anchors;
            ' the even ones are checked later, and only for overlap. Every name is compared with
            ' every control in Panel1, so each search makes 183 name scans of the whole panel.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as already placed. The height test allows docking
                        ' only while the tile is higher than one triangle1_1 height above socle1.
                        ' Example: with socle1.Top = 500 and a height of 50, the tile's Top must
                        ' be below 450.
                        If ctrl.Enabled = False And triangle61_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" gives "coul12_3d". The length of 12 reaches past the
                            ' end of every name built here. couleur is tested right after
                            ' couleur_triangle runs with this couleur1.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Docks when the tile lies within 10 pixels either way of the spot 30
                            ' pixels right of the anchor. Example: anchor at Top 200, Left 100 and
                            ' tile at Top 206, Left 124 give 6 and 124 - 130 = -6, both in range,
                            ' so the tile moves to Top 200, Left 130.
                            If (triangle61_4.Top - ctrl.Top <= 10 And triangle61_4.Top - ctrl.Top >= -10 And triangle61_4.Left - (ctrl.Left + 30) <= 10 And triangle61_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only colours 3 and 4 accept a tile on this side. Any other
                                ' colour rejects the drop at once, and the other two modes are not
                                ' tried.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre carries the same key as couleur1. chiffred is read
                                    ' right after chiffrage and kept in chiffre2d for the first
                                    ' row of the exercise.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle61_4.Top = ctrl.Top
                                    triangle61_4.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, so it passes the
                                    ' Enabled = False test that anchors and neighbours must meet
                                    ' in this code.
                                    triangle61_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected drop: the tile goes back to triangle61_1's
                                    ' position, and the handler ends before any exercise opens or
                                    ' the counter changes.
                                    triangle61_4.Top = triangle61_1.Top
                                    triangle61_4.Left = triangle61_1.Left
                                    Exit Sub
                                End If

                            End If

                        End If
                    End If
                Next

            Next
        Next

        ' With the tile now 30 pixels right of its anchor, look for a placed odd tile exactly 30
        ' pixels further right on the same row. Exact equality is enough because the tile has just
        ' been snapped to coordinates taken from the anchor.
        If trg1 = 1 Then
            'trd1
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour is read through its g key, the counterpart of the
                                ' d key read from the anchor.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle61_4.Left + 30 = ctrl2.Left And triangle61_4.Top = ctrl2.Top Then
                                    ' Colours 1 to 4 all accept. On any other value the tile is
                                    ' re-enabled as well as moved back, because the snap above had
                                    ' already disabled it.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle61_4.Top = triangle61_1.Top
                                        triangle61_4.Left = triangle61_1.Left
                                        triangle61_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

        End If
        ' Second neighbour: a placed odd tile exactly 53 pixels higher at the same Left, with no
        ' 10-pixel margin, read through its b key. Colours 2 and 4 accept. Example: a tile docked
        ' at Top 200 only matches a neighbour at Top 147.
        If trg1 = 1 Then
            'trh1
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If (triangle61_4.Top - 53 = ctrl3.Top And triangle61_4.Left = ctrl3.Left) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle61_4.Top = triangle61_1.Top
                                        triangle61_4.Left = triangle61_1.Left
                                        triangle61_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

        End If
        ' Overlap check on the even tiles (_2, _4, _6): if one is already disabled at exactly the
        ' tile's position, the drop is undone. The name test stops triangle61_4 from matching
        ' itself once the snap has disabled it. This check runs even when nothing docked.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If (triangle61_4.Top = ctrl4.Top And triangle61_4.Left = ctrl4.Left And ctrl4.Name <> "triangle61_4") Then
                                triangle61_4.Enabled = True
                                triangle61_4.Top = triangle61_1.Top
                                triangle61_4.Left = triangle61_1.Left
                                triangle61_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul form is created for each successful dock. chiffre1/chiffre2 always hold
        ' the anchor pair; chiffre3/chiffre4 and chiffre5/chiffre6 hold the optional neighbour
        ' pairs.
        If trg1 = 1 Then
            'Calculettes
            Dim seul1 As New calculseul()
            seul1.Show()
            ' operation picks the sign: 1 is +, 2 is -, 3 is x and 4 is :. With any other value,
            ' none of the number or sign fields of that row are written here.
            If operation = 1 Then
                ' Numbers go straight into Text; Option Strict Off allows the implicit conversion
                ' to String.
                seul1.chiffre1.Text = (chiffre2d)
                seul1.chiffre2.Text = (chiffre1g)
                seul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first, so the shown difference is never
                ' negative. Example: chiffre2d = 3 and chiffre1g = 6 show 6 - 3. Equal numbers
                ' take the Else branch, which gives the same display.
                If chiffre2d > chiffre1g Then
                    seul1.chiffre1.Text = (chiffre2d)
                    seul1.chiffre2.Text = (chiffre1g)
                Else
                    seul1.chiffre1.Text = (chiffre1g)
                    seul1.chiffre2.Text = (chiffre2d)
                End If

                seul1.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. The two factors of a multiplication are therefore shown in a random order.
                ' Randomize without an argument reseeds from the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    seul1.chiffre1.Text = (chiffre2d)
                    seul1.chiffre2.Text = (chiffre1g)
                Else
                    seul1.chiffre1.Text = (chiffre1g)
                    seul1.chiffre2.Text = (chiffre2d)
                End If
                seul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first. Example: 2 and 8 show 8 : 2.
                If chiffre2d > chiffre1g Then
                    seul1.chiffre1.Text = (chiffre2d)
                    seul1.chiffre2.Text = (chiffre1g)
                Else
                    seul1.chiffre1.Text = (chiffre1g)
                    seul1.chiffre2.Text = chiffre2d
                End If

                seul1.signe1.Text = ":"
            End If

            ' The second row pairs the right-hand neighbour's chiffre3g with this tile's
            ' chiffre1d, using the same four layouts as the first row.
            If trd1 = 1 Then
                'si le chiffre et trouver
                If operation = 1 Then
                    seul1.chiffre3.Text = (chiffre3g)
                    seul1.chiffre4.Text = (chiffre1d)
                    seul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Example with chiffre1d = 1: a neighbour value of 2 shows 2 - 1. A neighbour
                    ' value of 1 takes the Else branch and shows 1 - 1.
                    If chiffre3g > chiffre1d Then
                        seul1.chiffre3.Text = (chiffre3g)
                        seul1.chiffre4.Text = (chiffre1d)
                    Else
                        seul1.chiffre3.Text = (chiffre1d)
                        seul1.chiffre4.Text = (chiffre3g)
                    End If
                    seul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        seul1.chiffre3.Text = (chiffre3g)
                        seul1.chiffre4.Text = (chiffre1d)
                    Else
                        seul1.chiffre3.Text = (chiffre1d)
                        seul1.chiffre4.Text = (chiffre3g)
                    End If
                    seul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        seul1.chiffre3.Text = (chiffre3g)
                        seul1.chiffre4.Text = (chiffre1d)
                    Else
                        seul1.chiffre3.Text = (chiffre1d)
                        seul1.chiffre4.Text = (chiffre3g)
                    End If

                    seul1.signe2.Text = ":"
                End If

            End If

            ' The third row pairs the upper neighbour's chiffre4b with this tile's chiffre1h.
            If trh1 = 1 Then
                'si le chiffre et trouver
                If operation = 1 Then
                    seul1.chiffre5.Text = (chiffre4b)
                    seul1.chiffre6.Text = (chiffre1h)
                    seul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' Example with chiffre1h = 5: a neighbour value of 7 shows 7 - 5, and a value
                    ' of 4 shows 5 - 4.
                    If chiffre4b > chiffre1h Then
                        seul1.chiffre5.Text = (chiffre4b)
                        seul1.chiffre6.Text = (chiffre1h)
                    Else
                        seul1.chiffre5.Text = (chiffre1h)
                        seul1.chiffre6.Text = (chiffre4b)
                    End If
                    seul1.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        seul1.chiffre5.Text = (chiffre4b)
                        seul1.chiffre6.Text = (chiffre1h)
                    Else
                        seul1.chiffre5.Text = (chiffre1h)
                        seul1.chiffre6.Text = (chiffre4b)
                    End If
                    seul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        seul1.chiffre5.Text = (chiffre4b)
                        seul1.chiffre6.Text = (chiffre1h)
                    Else
                        seul1.chiffre5.Text = (chiffre1h)
                        seul1.chiffre6.Text = (chiffre4b)
                    End If
                    seul1.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour is filled with "/" and its answer box is disabled so it
            ' cannot be typed into. When both optional rows are missing, the total box is disabled
            ' too, leaving only the first row to answer.
            If trd1 = 0 Then
                seul1.chiffre3.Text = "/"
                seul1.chiffre4.Text = "/"
                seul1.resultat2.Text = "/"
                seul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                seul1.chiffre5.Text = "/"
                seul1.chiffre6.Text = "/"
                seul1.resultat3.Text = "/"
                seul1.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                seul1.total.Text = "/"
                seul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets nombrechiffre & " x" in both of its
            ' labels. m3-m6 are left unchanged for rows marked "/".
            If chiffremultiple = 1 Then

                seul1.m1.Text = nombrechiffre & " x"
                seul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    seul1.m3.Text = nombrechiffre & " x"
                    seul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    seul1.m5.Text = nombrechiffre & " x"
                    seul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second mode, tried only when the first did not dock: the tile sits 30 pixels left of an
        ' odd anchor, read through its g key, which accepts colours 1 to 4. Example: anchor at
        ' Left 300 and tile at Left 265 give 265 - 270 = -5, in range, so the tile moves to Left
        ' 270 (the Top must also be within 10).
        If trg1 = 0 Then

            '***********************************************GOUCHE*****************************************
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle61_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle61_4.Top - ctrl.Top <= 10 And triangle61_4.Top - ctrl.Top >= -10 And triangle61_4.Left - (ctrl.Left - 30) <= 10 And triangle61_4.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle61_4.Top = ctrl.Top
                                        triangle61_4.Left = ctrl.Left - 30
                                        triangle61_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode, and this method never
                                        ' resets it.
                                        gauche = 1
                                    Else
                                        triangle61_4.Top = triangle61_1.Top
                                        triangle61_4.Left = triangle61_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the anchor on the right, the extra side neighbour is looked for exactly 30
            ' pixels to the left. It is read through its d key, and colours 3 and 4 accept.
            If trg2 = 1 Then
                'trd2
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_4.Left - 30 = ctrl2.Left And triangle61_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle61_4.Top = triangle61_1.Top
                                            triangle61_4.Left = triangle61_1.Left
                                            triangle61_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If
            ' Same upper-neighbour test as in the first mode, writing the same chiffre4b field.
            ' Only one mode docks per call, so the value shown is the one read here.
            If trg2 = 1 Then
                'trh2
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle61_4.Top - 53 = ctrl3.Top And triangle61_4.Left = ctrl3.Left) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle61_4.Top = triangle61_1.Top
                                            triangle61_4.Left = triangle61_1.Left
                                            triangle61_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' The even-tile overlap check again, now for the position chosen by this mode.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle61_4.Top = ctrl4.Top And triangle61_4.Left = ctrl4.Left And ctrl4.Name <> "triangle61_4") Then
                                    triangle61_4.Enabled = True
                                    triangle61_4.Top = triangle61_1.Top
                                    triangle61_4.Left = triangle61_1.Left
                                    triangle61_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second exercise form: the anchor's chiffre2g is paired with chiffre1d, the left
            ' neighbour's chiffre3d with chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then
                'Calculettes
                Dim seul2 As New calculseul()
                seul2.Show()
                If operation = 1 Then
                    seul2.chiffre1.Text = (chiffre2g)
                    seul2.chiffre2.Text = (chiffre1d)
                    seul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        seul2.chiffre1.Text = (chiffre2g)
                        seul2.chiffre2.Text = (chiffre1d)
                    Else
                        seul2.chiffre1.Text = (chiffre1d)
                        seul2.chiffre2.Text = (chiffre2g)
                    End If
                    seul2.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        seul2.chiffre1.Text = (chiffre2g)
                        seul2.chiffre2.Text = (chiffre1d)
                    Else
                        seul2.chiffre1.Text = (chiffre1d)
                        seul2.chiffre2.Text = (chiffre2g)
                    End If
                    seul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        seul2.chiffre1.Text = (chiffre2g)
                        seul2.chiffre2.Text = (chiffre1d)
                    Else
                        seul2.chiffre1.Text = (chiffre1d)
                        seul2.chiffre2.Text = (chiffre2g)
                    End If
                    seul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    'si le chiffre et trouver
                    If operation = 1 Then
                        seul2.chiffre3.Text = (chiffre3d)
                        seul2.chiffre4.Text = (chiffre1g)
                        seul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Example with chiffre1g = 6: a left-neighbour chiffre3d of 9 shows 9 - 6,
                        ' and a value of 6 takes the Else branch and shows 6 - 6.
                        If chiffre3d > chiffre1g Then
                            seul2.chiffre3.Text = (chiffre3d)
                            seul2.chiffre4.Text = (chiffre1g)
                        Else
                            seul2.chiffre3.Text = (chiffre1g)
                            seul2.chiffre4.Text = (chiffre3d)
                        End If
                        seul2.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            seul2.chiffre3.Text = (chiffre3d)
                            seul2.chiffre4.Text = (chiffre1g)
                        Else
                            seul2.chiffre3.Text = (chiffre1g)
                            seul2.chiffre4.Text = (chiffre3d)
                        End If
                        seul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            seul2.chiffre3.Text = (chiffre3d)
                            seul2.chiffre4.Text = (chiffre1g)
                        Else
                            seul2.chiffre3.Text = (chiffre1g)
                            seul2.chiffre4.Text = (chiffre3d)
                        End If
                        seul2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    'si le chiffre et trouver
                    If operation = 1 Then
                        seul2.chiffre5.Text = (chiffre4b)
                        seul2.chiffre6.Text = (chiffre1h)
                        seul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            seul2.chiffre5.Text = (chiffre4b)
                            seul2.chiffre6.Text = (chiffre1h)
                        Else
                            seul2.chiffre5.Text = (chiffre1h)
                            seul2.chiffre6.Text = (chiffre4b)
                        End If
                        seul2.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            seul2.chiffre5.Text = (chiffre4b)
                            seul2.chiffre6.Text = (chiffre1h)
                        Else
                            seul2.chiffre5.Text = (chiffre1h)
                            seul2.chiffre6.Text = (chiffre4b)
                        End If
                        seul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            seul2.chiffre5.Text = (chiffre4b)
                            seul2.chiffre6.Text = (chiffre1h)
                        Else
                            seul2.chiffre5.Text = (chiffre1h)
                            seul2.chiffre6.Text = (chiffre4b)
                        End If
                        seul2.signe3.Text = ":"
                    End If
                End If

                ' trd2 and trh2 drive the same "/" placeholders and disabled boxes as in the first
                ' form.
                If trd2 = 0 Then
                    seul2.chiffre3.Text = "/"
                    seul2.chiffre4.Text = "/"
                    seul2.resultat2.Text = "/"
                    seul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    seul2.chiffre5.Text = "/"
                    seul2.chiffre6.Text = "/"
                    seul2.resultat3.Text = "/"
                    seul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    seul2.total.Text = "/"
                    seul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then

                    seul2.m1.Text = nombrechiffre & " x"
                    seul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        seul2.m3.Text = nombrechiffre & " x"
                        seul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        seul2.m5.Text = nombrechiffre & " x"
                        seul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Third mode, tried only when neither side mode docked: the tile sits 53 pixels below an
        ' odd anchor, read through its b key, and colours 2 and 4 accept. Example: anchor at Top
        ' 100, Left 40 and tile at Top 160, Left 45 give 160 - 100 - 53 = 7 and 5, both within 10,
        ' so the tile moves to Top 153, Left 40.
        If trg1 = 0 And trg2 = 0 Then
            'centravd
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle61_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If (triangle61_4.Top - ctrl.Top - 53 <= 10 And triangle61_4.Top - ctrl.Top - 53 >= -10 And triangle61_4.Left - ctrl.Left <= 10 And triangle61_4.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle61_4.Top = ctrl.Top + 53
                                        triangle61_4.Left = ctrl.Left
                                        triangle61_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle61_4.Top = triangle61_1.Top
                                        triangle61_4.Left = triangle61_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left neighbour on the tile's new row, exactly 30 pixels away, read through its d key
            ' with colours 3 or 4. Its number becomes chiffre3d for the second row.
            If trg3 = 1 Then
                'trd3
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_4.Left - 30 = ctrl2.Left And triangle61_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle61_4.Top = triangle61_1.Top
                                            triangle61_4.Left = triangle61_1.Left
                                            triangle61_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If
            ' Right neighbour exactly 30 pixels away, read through its g key with colours 1 to 4.
            ' In this mode the third row therefore holds a side pair (chiffre4g) instead of an
            ' upper pair.
            If trg3 = 1 Then
                'trh3
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle61_4.Left + 30 = ctrl3.Left And triangle61_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle61_4.Top = triangle61_1.Top
                                            triangle61_4.Left = triangle61_1.Left
                                            triangle61_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If
            ' The overlap check runs once more for the position below the anchor; an even tile
            ' already disabled there undoes the drop.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle61_4.Top = ctrl4.Top And triangle61_4.Left = ctrl4.Left And ctrl4.Name <> "triangle61_4") Then
                                    triangle61_4.Enabled = True
                                    triangle61_4.Top = triangle61_1.Top
                                    triangle61_4.Left = triangle61_1.Left
                                    triangle61_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Third exercise form: the upper anchor's chiffre2b is paired with chiffre1h,
            ' chiffre3d with chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then

                'calculettes
                Dim seul3 As New calculseul()
                seul3.Show()
                If operation = 1 Then
                    seul3.chiffre1.Text = (chiffre2b)
                    seul3.chiffre2.Text = (chiffre1h)
                    seul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example with chiffre1h = 5: a chiffre2b of 5 is not greater, so the Else
                    ' branch shows 5 - 5.
                    If chiffre2b > chiffre1h Then
                        seul3.chiffre1.Text = (chiffre2b)
                        seul3.chiffre2.Text = (chiffre1h)
                    Else
                        seul3.chiffre1.Text = (chiffre1h)
                        seul3.chiffre2.Text = (chiffre2b)
                    End If
                    seul3.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        seul3.chiffre1.Text = (chiffre2b)
                        seul3.chiffre2.Text = (chiffre1h)
                    Else
                        seul3.chiffre1.Text = (chiffre1h)
                        seul3.chiffre2.Text = (chiffre2b)
                    End If
                    seul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        seul3.chiffre1.Text = (chiffre2b)
                        seul3.chiffre2.Text = (chiffre1h)
                    Else
                        seul3.chiffre1.Text = (chiffre1h)
                        seul3.chiffre2.Text = (chiffre2b)
                    End If
                    seul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    'si le chiffre et trouver
                    If operation = 1 Then
                        seul3.chiffre3.Text = (chiffre3d)
                        seul3.chiffre4.Text = (chiffre1g)
                        seul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            seul3.chiffre3.Text = (chiffre3d)
                            seul3.chiffre4.Text = (chiffre1g)
                        Else
                            seul3.chiffre3.Text = (chiffre1g)
                            seul3.chiffre4.Text = (chiffre3d)
                        End If
                        seul3.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            seul3.chiffre3.Text = (chiffre3d)
                            seul3.chiffre4.Text = (chiffre1g)
                        Else
                            seul3.chiffre3.Text = (chiffre1g)
                            seul3.chiffre4.Text = (chiffre3d)
                        End If
                        seul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            seul3.chiffre3.Text = (chiffre3d)
                            seul3.chiffre4.Text = (chiffre1g)
                        Else
                            seul3.chiffre3.Text = (chiffre1g)
                            seul3.chiffre4.Text = (chiffre3d)
                        End If
                        seul3.signe2.Text = ":"
                    End If
                End If

                ' Example with chiffre1d = 1: a right-neighbour chiffre4g of 3 shows 3 - 1 under
                ' subtraction, and 3 x 1 or 1 x 3 under multiplication.
                If trh3 = 1 Then
                    'si le chiffre et trouver
                    If operation = 1 Then
                        seul3.chiffre5.Text = (chiffre4g)
                        seul3.chiffre6.Text = (chiffre1d)
                        seul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            seul3.chiffre5.Text = (chiffre4g)
                            seul3.chiffre6.Text = (chiffre1d)
                        Else
                            seul3.chiffre5.Text = (chiffre1d)
                            seul3.chiffre6.Text = (chiffre4g)
                        End If
                        seul3.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            seul3.chiffre5.Text = (chiffre4g)
                            seul3.chiffre6.Text = (chiffre1d)
                        Else
                            seul3.chiffre5.Text = (chiffre1d)
                            seul3.chiffre6.Text = (chiffre4g)
                        End If
                        seul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            seul3.chiffre5.Text = (chiffre4g)
                            seul3.chiffre6.Text = (chiffre1d)
                        Else
                            seul3.chiffre5.Text = (chiffre1d)
                            seul3.chiffre6.Text = (chiffre4g)
                        End If
                        seul3.signe3.Text = ":"
                    End If
                End If

                ' Missing rows get the same "/" placeholders and disabled answer boxes as in the
                ' other two forms.
                If trd3 = 0 Then
                    seul3.chiffre3.Text = "/"
                    seul3.chiffre4.Text = "/"
                    seul3.resultat2.Text = "/"
                    seul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    seul3.chiffre5.Text = "/"
                    seul3.chiffre6.Text = "/"
                    seul3.resultat3.Text = "/"
                    seul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    seul3.total.Text = "/"
                    seul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then

                    seul3.m1.Text = nombrechiffre & " x"
                    seul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        seul3.m3.Text = nombrechiffre & " x"
                        seul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        seul3.m5.Text = nombrechiffre & " x"
                        seul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Reached without a dock when no anchor was in range or the tile was too low. The tile
        ' returns to triangle61_1's position. Rejected drops never get here because they exit
        ' earlier.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle61_4.Top = triangle61_1.Top
            triangle61_4.Left = triangle61_1.Left
        End If

        ' compteurtriangle counts successful placements and is shown as text in compteur. A drop
        ' that docks but is later rejected never reaches this line, so it is not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = (compteurtriangle)
        End If

    End Sub
End Class
