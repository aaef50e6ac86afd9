' Handles the mouse release on the movable tile triangle6_5. A right click swaps it for
' triangle6_6. Any other release tries to snap the tile against a tile already placed on Panel1,
' and if it fits, fills a new calculseul form with the number pairs to work out. Three placements
' are tried in turn, each only when the earlier ones found no anchor: to the right of an anchor
' (trg1), to its left (trg2), then directly above it (trg3). Each placement then looks for more
' neighbours on the other sides, reading colours and numbers through couleur_triangle and
' chiffrage, which share state with this handler through couleur1, couleur, chiffre and
' chiffred/chiffreg/chiffreh. A colour mismatch or an occupied spot sends the tile back to
' triangle6_2's position, and every accepted placement raises compteurtriangle. Option Strict Off
' lets these number fields be written straight into Text properties through implicit conversion.
Option Strict Off
Option Explicit On
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The scans below treat every disabled control on Panel1 as a placed tile, and an accepted
    ''' drop disables triangle6_5 in the same way, so the same rule marks this tile as placed.
    ''' </summary>
    Private Sub triangle6_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_5.MouseUpEvent

        ' A right click hides this tile and shows triangle6_6 in front. The placement code below
        ' does not run for triangle6_5.
        If e.button = VB6.MouseButtonConstants.RightButton Then

            triangle6_5.Visible = False
            triangle6_6.Visible = True
            ' BringToFront moves triangle6_6 to the top of the z-order, so it is drawn over any
            ' control it overlaps; Exit Sub keeps the right-click release from being handled as a
            ' drop.
            triangle6_6.BringToFront()
            Exit Sub
        End If

        If e.button = VB6.MouseButtonConstants.LeftButton Then
            ' The drag flag _mouseDown is cleared only for the left button; a release of any other
            ' button except the right one still runs all of the placement code below.
            _mouseDown = False
        End If

        'triangle deplaçables
        trg1 = 0
        ' All nine flags are reset on every release. trg1, trg2 and trg3 record which of the three
        ' anchor placements succeeded. The trd and trh flags record whether a side or lower
        ' neighbour was also found. The calculseul rows and the counter at the end are driven only
        ' by these flags.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This tile's own numbers: 8 on its g side, 5 on its d side and 8 on its b side. Each is
        ' later paired with the facing side of a neighbour: g with a left neighbour's d, d with a
        ' right neighbour's g, and b with the h side of the tile below.
        chiffre1g = 8
        chiffre1d = 5
        chiffre1b = 8

        'voir s'il y a une voisine à gauche

        For a = 1 To 61

            ' Only even-suffixed tiles (2, 4, 6) with a first index from 1 to 61 can act as
            ' anchors; the odd-suffixed ones are checked separately for overlap. a, b, ctrl and
            ' the other loop variables are not declared in this method, so with Option Explicit On
            ' they live at a wider scope and keep their last values between calls.
            For b = 2 To 6 Step 2

                ' For a = 12 and b = 4 this builds "triangle12_4"; a name that matches no control
                ' just finds nothing in the inner loop.
                triangle = "triangle" & a & "_" & b

                ' Each built name is compared with every control in Panel1, so one scan walks the
                ' whole collection 183 times (61 indexes times 3 suffixes).
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control counts as a placed tile. The Top test keeps only
                        ' tiles lying at least one tile height above socle1: with socle1.Top = 400
                        ' and triangle1_1.Height = 50, only Tops below 350 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d". couleur_triangle receives this key
                            ' through the shared field couleur1, and couleur is tested after it
                            ' returns.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()

                            'si le triangle deplacable est devant, chercher sa couleur et tester sa valeur

                            If (triangle6_5.Top - ctrl.Top <= 10 And triangle6_5.Top - ctrl.Top >= -10 And triangle6_5.Left - (ctrl.Left + 30) <= 10 And triangle6_5.Left - (ctrl.Left + 30) >= -10) Then

                                ' Reached when the tile lies within 10 units on each axis of the
                                ' spot 30 to the right of the anchor at the anchor's height. For
                                ' example, an anchor at Left 100, Top 200 and a tile at Left 138,
                                ' Top 195 give offsets 8 and -5, so the tile snaps to Left 130,
                                ' Top 200. Colour 3 or the value 4 on the anchor's d side is
                                ' accepted; any other value rejects the drop.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is given the same key through chiffre, and the
                                    ' anchor's number is read from chiffred right after it
                                    ' returns. It is copied to chiffre2d because the neighbour
                                    ' checks below call chiffrage again.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle6_5.Top = ctrl.Top
                                    triangle6_5.Left = (ctrl.Left + 30)
                                    ' Disabling the tile marks it as placed. The neighbour and
                                    ' overlap checks that follow compare exact Top and Left
                                    ' values, so they depend on this snap having already set the
                                    ' position. The loops keep running after a match, so a later
                                    ' anchor within range can move the tile again.
                                    triangle6_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A drop near an anchor whose side does not match returns the
                                    ' tile to triangle6_2's position and ends the handler. No
                                    ' other placement is tried and the counter is not raised.
                                    triangle6_5.Top = triangle6_2.Top
                                    triangle6_5.Left = triangle6_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Runs only when an anchor was placed. It looks for a placed even-suffixed tile exactly 30
        ' units to the right at the same Top, without the socle1 filter, and reads that tile's g
        ' side.
        If trg1 = 1 Then

            'triangle d
            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                If (triangle6_5.Left + 30 = ctrl2.Left And triangle6_5.Top = ctrl2.Top) Then

                                    ' Colour 1 or 4 on the neighbour's g side is accepted.
                                    ' Anything else undoes the snap, and Enabled goes back to True
                                    ' because the snap above had disabled the tile.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later set against this tile's d number
                                        ' (chiffre1d, 5) in the second calculseul row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle6_5.Top = triangle6_2.Top
                                        triangle6_5.Left = triangle6_2.Left
                                        triangle6_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a placed tile directly below: same Left and a Top exactly 53 units larger. Its
        ' h side must be colour 2 or 4.
        If trg1 = 1 Then
            'triangle h
            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                If (triangle6_5.Top + 53 = ctrl3.Top And triangle6_5.Left = ctrl3.Left) Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is later set against this tile's b number
                                        ' (chiffre1b, 8) in the third calculseul row.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle6_5.Top = triangle6_2.Top
                                        triangle6_5.Left = triangle6_2.Left
                                        triangle6_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'on cherche les points verts
        For h = 1 To 61

            ' Odd-suffixed tiles (1, 3, 5) are compared at exactly the same Top and Left. Any
            ' placed one other than triangle6_5 itself, which has an odd suffix too and is
            ' excluded by name, means the spot is already taken. This check runs whether or not an
            ' anchor was found.
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle6_5.Top = ctrl4.Top And triangle6_5.Left = ctrl4.Left And ctrl4.Name <> "triangle6_5" Then
                                ' An occupied spot sends the tile back to triangle6_2's position
                                ' and re-enables it, so the drop is neither counted nor turned
                                ' into a calculseul form.
                                triangle6_5.Enabled = True
                                triangle6_5.Top = triangle6_2.Top
                                triangle6_5.Left = triangle6_2.Left
                                triangle6_5.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        'test réponse

        If trg1 = 1 Then

            Dim calc1 As calculseul
            ' A new calculseul window is created and shown on every accepted first placement. Show
            ' does not block, so the handler fills the fields right after and returns without
            ' waiting for the answers.
            calc1 = New calculseul
            calc1.Show()

            ' operation picks the sign of each row. With 1 (addition), the anchor's number goes
            ' first. With 2 (subtraction) and 4 (division), the number that compares greater goes
            ' first, so chiffre2d = 5 against chiffre1g = 8 gives 8 - 5. With 3 (multiplication),
            ' the order is chosen at random.
            If operation = 1 Then
                calc1.chiffre1.Text = chiffre2d
                calc1.chiffre2.Text = chiffre1g
                calc1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d

                End If
                calc1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd + 1) is 1
                ' or 2 with equal odds. For example, Rnd = 0.73 gives Int(2.46) = 2, which puts
                ' the tile's own number first. Randomize reseeds the generator before each draw.
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d

                End If
                calc1.signe1.Text = "x"
            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d

                End If
                calc1.signe1.Text = ":"
            End If

            ' The second row appears only with a right neighbour. It pairs that neighbour's g
            ' number with this tile's d number, using the same ordering rule for each operation as
            ' the first row.
            If trd1 = 1 Then

                If operation = 1 Then
                    calc1.chiffre3.Text = chiffre3g
                    calc1.chiffre4.Text = chiffre1d
                    calc1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g

                    End If
                    calc1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g

                    End If
                    calc1.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g

                    End If
                    calc1.signe2.Text = ":"
                End If

            End If

            ' The third row appears only with a lower neighbour. It pairs that neighbour's h
            ' number with this tile's b number.
            If trh1 = 1 Then

                If operation = 1 Then
                    calc1.chiffre5.Text = chiffre4h
                    calc1.chiffre6.Text = chiffre1b
                    calc1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calc1.chiffre5.Text = chiffre4h
                        calc1.chiffre6.Text = chiffre1b
                    Else
                        calc1.chiffre5.Text = chiffre1b
                        calc1.chiffre6.Text = chiffre4h

                    End If
                    calc1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calc1.chiffre5.Text = chiffre4h
                        calc1.chiffre6.Text = chiffre1b
                    Else
                        calc1.chiffre5.Text = chiffre1b
                        calc1.chiffre6.Text = chiffre4h

                    End If
                    calc1.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calc1.chiffre5.Text = chiffre4h
                        calc1.chiffre6.Text = chiffre1b
                    Else
                        calc1.chiffre5.Text = chiffre1b
                        calc1.chiffre6.Text = chiffre4h

                    End If
                    calc1.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows "/" in its numbers and answer box, and the box is
            ' disabled, so only the pairs that were actually formed can be answered.
            If trd1 = 0 Then
                calc1.chiffre3.Text = "/"
                calc1.chiffre4.Text = "/"
                calc1.resultat2.Text = "/"
                calc1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc1.chiffre5.Text = "/"
                calc1.chiffre6.Text = "/"
                calc1.resultat3.Text = "/"
                calc1.resultat3.Enabled = False
            End If
            ' When only the anchor pair exists, the total box is also marked "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calc1.total.Text = "/"
                calc1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each present row get nombrechiffre
            ' followed by " x". For example, nombrechiffre = 3 shows "3 x". The first row is
            ' always present here, so m1 and m2 are always set.
            If chiffremultiple = 1 Then

                calc1.m1.Text = nombrechiffre & " x"
                calc1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc1.m3.Text = nombrechiffre & " x"
                    calc1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc1.m5.Text = nombrechiffre & " x"
                    calc1.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Second placement, tried only when no anchor was accepted to the tile's left. The tile
        ' may sit 30 units to the left of an anchor, and the anchor's g side is read.
        If trg1 = 0 Then

            'chiffre gauche
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' Same anchor filter as the first scan: disabled, and at least one
                            ' tile height above socle1.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                'si le triangle deplacable est devant, chercher sa couleur et tester sa valeur

                                If (triangle6_5.Top - ctrl.Top <= 10 And triangle6_5.Top - ctrl.Top >= -10 And triangle6_5.Left - (ctrl.Left - 30) <= 10 And triangle6_5.Left - (ctrl.Left - 30) >= -10) Then

                                    ' Reached when the tile lies within 10 units of the spot 30
                                    ' left of the anchor. For example, an anchor at Left 200 and a
                                    ' tile at Left 165 give an offset of -5 and a snap to Left
                                    ' 170. Colour 1 or 4 is accepted, the number goes to
                                    ' chiffre2g, and gauche is set to 1 only in this placement.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle6_5.Top = ctrl.Top
                                        triangle6_5.Left = (ctrl.Left - 30)
                                        triangle6_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle6_5.Top = triangle6_2.Top
                                        triangle6_5.Left = triangle6_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'triangle d
            If trg2 = 1 Then
                ' Looks for a placed tile exactly 30 units to the left at the same Top. Its d side
                ' must be colour 3 or 4, and its number becomes chiffre3d for the second row,
                ' against chiffre1g.
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If (triangle6_5.Left - 30 = ctrl2.Left And triangle6_5.Top = ctrl2.Top) Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle6_5.Top = triangle6_2.Top
                                            triangle6_5.Left = triangle6_2.Left
                                            triangle6_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same lower-neighbour test as the first placement (Top exactly 53 larger, h side
            ' colour 2 or 4), recorded in trh2.
            If trg2 = 1 Then
                'triangle h
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If (triangle6_5.Top + 53 = ctrl3.Top And triangle6_5.Left = ctrl3.Left) Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle6_5.Top = triangle6_2.Top
                                            triangle6_5.Left = triangle6_2.Left
                                            triangle6_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'on cherche les points verts
            For h = 1 To 61

                ' The occupied-spot check is repeated here because this branch may have moved the
                ' tile to a new position.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle6_5.Top = ctrl4.Top And triangle6_5.Left = ctrl4.Left And ctrl4.Name <> "triangle6_5" Then
                                    triangle6_5.Enabled = True
                                    triangle6_5.Top = triangle6_2.Top
                                    triangle6_5.Left = triangle6_2.Left
                                    triangle6_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'test réponse

            If trg2 = 1 Then

                ' Rows are filled as in the first placement. The first row pairs the anchor's g
                ' number chiffre2g with chiffre1d (5), the second pairs chiffre3d with chiffre1g
                ' (8), and the third pairs chiffre4h with chiffre1b (8).
                Dim calc1 As calculseul
                calc1 = New calculseul
                calc1.Show()

                If operation = 1 Then
                    calc1.chiffre1.Text = chiffre2g
                    calc1.chiffre2.Text = chiffre1d
                    calc1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction, chiffre2g = 12 against chiffre1d = 5 gives 12 - 5; if
                    ' chiffre2g is 3, the row becomes 5 - 3.
                    If chiffre2g > chiffre1d Then
                        calc1.chiffre1.Text = chiffre2g
                        calc1.chiffre2.Text = chiffre1d
                    Else
                        calc1.chiffre1.Text = chiffre1d
                        calc1.chiffre2.Text = chiffre2g

                    End If
                    calc1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calc1.chiffre1.Text = chiffre2g
                        calc1.chiffre2.Text = chiffre1d
                    Else
                        calc1.chiffre1.Text = chiffre1d
                        calc1.chiffre2.Text = chiffre2g

                    End If
                    calc1.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calc1.chiffre1.Text = chiffre2g
                        calc1.chiffre2.Text = chiffre1d
                    Else
                        calc1.chiffre1.Text = chiffre1d
                        calc1.chiffre2.Text = chiffre2g

                    End If
                    calc1.signe1.Text = ":"
                End If

                If trd2 = 1 Then

                    If operation = 1 Then
                        calc1.chiffre3.Text = chiffre3d
                        calc1.chiffre4.Text = chiffre1g
                        calc1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc1.chiffre3.Text = chiffre3d
                            calc1.chiffre4.Text = chiffre1g
                        Else
                            calc1.chiffre3.Text = chiffre1g
                            calc1.chiffre4.Text = chiffre3d

                        End If
                        calc1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calc1.chiffre3.Text = chiffre3d
                            calc1.chiffre4.Text = chiffre1g
                        Else
                            calc1.chiffre3.Text = chiffre1g
                            calc1.chiffre4.Text = chiffre3d

                        End If
                        calc1.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calc1.chiffre3.Text = chiffre3d
                            calc1.chiffre4.Text = chiffre1g
                        Else
                            calc1.chiffre3.Text = chiffre1g
                            calc1.chiffre4.Text = chiffre3d

                        End If
                        calc1.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then

                    If operation = 1 Then
                        calc1.chiffre5.Text = chiffre4h
                        calc1.chiffre6.Text = chiffre1b
                        calc1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc1.chiffre5.Text = chiffre4h
                            calc1.chiffre6.Text = chiffre1b
                        Else
                            calc1.chiffre5.Text = chiffre1b
                            calc1.chiffre6.Text = chiffre4h

                        End If
                        calc1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calc1.chiffre5.Text = chiffre4h
                            calc1.chiffre6.Text = chiffre1b
                        Else
                            calc1.chiffre5.Text = chiffre1b
                            calc1.chiffre6.Text = chiffre4h

                        End If
                        calc1.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calc1.chiffre5.Text = chiffre4h
                            calc1.chiffre6.Text = chiffre1b
                        Else
                            calc1.chiffre5.Text = chiffre1b
                            calc1.chiffre6.Text = chiffre4h

                        End If
                        calc1.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked with "/" exactly as in the first placement, driven here
                ' by trd2 and trh2.
                If trd2 = 0 Then
                    calc1.chiffre3.Text = "/"
                    calc1.chiffre4.Text = "/"
                    calc1.resultat2.Text = "/"
                    calc1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc1.chiffre5.Text = "/"
                    calc1.chiffre6.Text = "/"
                    calc1.resultat3.Text = "/"
                    calc1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc1.total.Text = "/"
                    calc1.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    calc1.m1.Text = nombrechiffre & " x"
                    calc1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc1.m3.Text = nombrechiffre & " x"
                        calc1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc1.m5.Text = nombrechiffre & " x"
                        calc1.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' Third placement, tried only when neither side placement found an anchor. The tile may
        ' sit directly above an anchor, 53 units higher at the same Left, matching the anchor's h
        ' side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                'si le triangle deplacable est devant, chercher sa couleur et tester sa valeur

                                If (triangle6_5.Top - ctrl.Top + 53 <= 10 And triangle6_5.Top - ctrl.Top + 53 >= -10 And triangle6_5.Left - ctrl.Left <= 10 And triangle6_5.Left - ctrl.Left >= -10) Then

                                    ' The test keeps Top within 10 units of ctrl.Top - 53. For
                                    ' example, an anchor at Top 300 and the tile at Top 250 give
                                    ' 250 - 300 + 53 = 3, so the tile snaps to Top 247. The
                                    ' anchor's h side must be colour 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle6_5.Top = ctrl.Top - 53
                                        triangle6_5.Left = ctrl.Left
                                        triangle6_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle6_5.Top = triangle6_2.Top
                                        triangle6_5.Left = triangle6_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'triangle d
            If trg3 = 1 Then
                ' Looks for a placed tile exactly 30 units to the left at the new Top. Its d side
                ' must be colour 3 or 4 and is stored in chiffre3d with trd3.
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If (triangle6_5.Left - 30 = ctrl2.Left And triangle6_5.Top = ctrl2.Top) Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle6_5.Top = triangle6_2.Top
                                            triangle6_5.Left = triangle6_2.Left
                                            triangle6_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Looks for a placed tile exactly 30 units to the right at the new Top, checking its g
            ' side for colour 1 or 4. A match stores chiffre3g and sets trd3.
            If trg3 = 1 Then
                'triangle g
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If (triangle6_5.Left + 30 = ctrl3.Left And triangle6_5.Top = ctrl3.Top) Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle6_5.Top = triangle6_2.Top
                                            triangle6_5.Left = triangle6_2.Left
                                            triangle6_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'on cherche les points verts
            For h = 1 To 61

                ' The occupied-spot check runs once more at the position this placement chose.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle6_5.Top = ctrl4.Top And triangle6_5.Left = ctrl4.Left And ctrl4.Name <> "triangle6_5" Then
                                    triangle6_5.Enabled = True
                                    triangle6_5.Top = triangle6_2.Top
                                    triangle6_5.Left = triangle6_2.Left
                                    triangle6_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'test réponse

            If trg3 = 1 Then

                ' The first row pairs the anchor's h number chiffre2h with chiffre1b. The second
                ' row uses chiffre3d against chiffre1g, and the third uses chiffre4h against
                ' chiffre1b, with the same ordering rules as before.
                Dim calc1 As calculseul
                calc1 = New calculseul
                calc1.Show()

                If operation = 1 Then
                    calc1.chiffre1.Text = chiffre2h
                    calc1.chiffre2.Text = chiffre1b
                    calc1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calc1.chiffre1.Text = chiffre2h
                        calc1.chiffre2.Text = chiffre1b
                    Else
                        calc1.chiffre1.Text = chiffre1b
                        calc1.chiffre2.Text = chiffre2h

                    End If
                    calc1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calc1.chiffre1.Text = chiffre2h
                        calc1.chiffre2.Text = chiffre1b
                    Else
                        calc1.chiffre1.Text = chiffre1b
                        calc1.chiffre2.Text = chiffre2h

                    End If
                    calc1.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calc1.chiffre1.Text = chiffre2h
                        calc1.chiffre2.Text = chiffre1b
                    Else
                        calc1.chiffre1.Text = chiffre1b
                        calc1.chiffre2.Text = chiffre2h

                    End If
                    calc1.signe1.Text = ":"
                End If

                If trd3 = 1 Then

                    If operation = 1 Then
                        calc1.chiffre3.Text = chiffre3d
                        calc1.chiffre4.Text = chiffre1g
                        calc1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc1.chiffre3.Text = chiffre3d
                            calc1.chiffre4.Text = chiffre1g
                        Else
                            calc1.chiffre3.Text = chiffre1g
                            calc1.chiffre4.Text = chiffre3d

                        End If
                        calc1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calc1.chiffre3.Text = chiffre3d
                            calc1.chiffre4.Text = chiffre1g
                        Else
                            calc1.chiffre3.Text = chiffre1g
                            calc1.chiffre4.Text = chiffre3d

                        End If
                        calc1.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calc1.chiffre3.Text = chiffre3d
                            calc1.chiffre4.Text = chiffre1g
                        Else
                            calc1.chiffre3.Text = chiffre1g
                            calc1.chiffre4.Text = chiffre3d

                        End If
                        calc1.signe2.Text = ":"
                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        calc1.chiffre5.Text = chiffre4h
                        calc1.chiffre6.Text = chiffre1b
                        calc1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc1.chiffre5.Text = chiffre4h
                            calc1.chiffre6.Text = chiffre1b
                        Else
                            calc1.chiffre5.Text = chiffre1b
                            calc1.chiffre6.Text = chiffre4h

                        End If
                        calc1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calc1.chiffre5.Text = chiffre4h
                            calc1.chiffre6.Text = chiffre1b
                        Else
                            calc1.chiffre5.Text = chiffre1b
                            calc1.chiffre6.Text = chiffre4h

                        End If
                        calc1.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calc1.chiffre5.Text = chiffre4h
                            calc1.chiffre6.Text = chiffre1b
                        Else
                            calc1.chiffre5.Text = chiffre1b
                            calc1.chiffre6.Text = chiffre4h

                        End If
                        calc1.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked from trd3 and trh3 exactly as in the other two
                ' placements.
                If trd3 = 0 Then
                    calc1.chiffre3.Text = "/"
                    calc1.chiffre4.Text = "/"
                    calc1.resultat2.Text = "/"
                    calc1.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc1.chiffre5.Text = "/"
                    calc1.chiffre6.Text = "/"
                    calc1.resultat3.Text = "/"
                    calc1.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc1.total.Text = "/"
                    calc1.total.Enabled = False
                End If
                If chiffremultiple = 1 Then

                    calc1.m1.Text = nombrechiffre & " x"
                    calc1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc1.m3.Text = nombrechiffre & " x"
                        calc1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc1.m5.Text = nombrechiffre & " x"
                        calc1.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' No placement succeeded because no anchor was in range, so the tile returns to
        ' triangle6_2's position. Its Enabled state was not changed in this call.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle6_5.Top = triangle6_2.Top
            triangle6_5.Left = triangle6_2.Left
        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' Any successful placement raises the placed-tile counter by one and shows it in
            ' compteur. Rejected drops have already left through Exit Sub and are not counted.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub

End Class
