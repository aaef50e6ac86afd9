' Runs when the mouse is released over the triangle43_3 tile. It tries to snap the tile against
' tiles already placed on Panel1, checks its edges against any tiles that touch it, and opens a
' calculseul window with one calculation row for each edge that matched. There are three snap
' modes, tried in this order: beside a tile on its left, beside a tile on its right, and above a
' tile below it. A later mode runs only when the earlier ones found nothing. Each check sets
' couleur1 before calling couleur_triangle and then tests couleur, and sets chiffre before calling
' chiffrage and then reads chiffred, chiffreg or chiffreh. A rejected match sends the tile back to
' triangle43_2's position and leaves the handler, while a successful drop raises compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle43_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_3.MouseUpEvent
        ' The right button swaps this tile for triangle43_4 and brings that one to the front. The
        ' snap checks below do not run for triangle43_3.
        If e.button = 2 Then
            triangle43_3.Visible = False
            triangle43_4.Visible = True
            triangle43_4.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any other button besides the right one still
        ' runs all of the snap logic below, but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The trg flags record which snap mode succeeded, and the trd and trh flags record which
        ' extra neighbours that mode found. All nine are cleared so that results from a previous
        ' drop cannot open rows or bump the counter on this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers this tile contributes. chiffre1g is paired with a left
        ' neighbour's right-side number, chiffre1d with a right neighbour's left-side number, and
        ' chiffre1b with the number of a tile below.
        chiffre1g = 3
        chiffre1d = 3
        chiffre1b = 4
        ' Mode one tries to place the tile just to the right of a placed tile. Every name from
        ' triangle1_2 up to triangle61_6, with only the even suffixes 2, 4 and 6, is built and
        ' looked up by a linear scan of Panel1.Controls. That makes about 183 full passes over the
        ' panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A tile counts as placed when it is disabled. It can only be a snap
                        ' target if its top is more than one tile height above socle1's top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so "triangle12_4" gives "12_4" and the key becomes
                            ' "coul12_4d". A length of 12 is enough to take the whole remainder of
                            ' these names.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This accepts a drop within 10 pixels, in each direction, of the spot
                            ' 30 pixels right of the placed tile. For example, with ctrl at Left
                            ' 100, Top 200, a drop at Left 135, Top 195 gives 135 - 130 = 5 and
                            ' 195 - 200 = -5, so the tile snaps to Left 130, Top 200.
                            If triangle43_3.Top - ctrl.Top <= 10 And triangle43_3.Top - ctrl.Top >= -10 And triangle43_3.Left - (ctrl.Left + 30) <= 10 And triangle43_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 1 and 4 on the neighbour's right side are
                                ' accepted here. Any other value inside the snap window rejects
                                ' the drop at once.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' The neighbour's number is copied out of the shared chiffred
                                    ' field straight away, because the next chiffrage call will
                                    ' overwrite it.
                                    chiffre2d = chiffred
                                    triangle43_3.Top = ctrl.Top
                                    triangle43_3.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, in the same way this
                                    ' handler recognises other placed tiles. The scan does not
                                    ' stop after a match, so later names are still tested against
                                    ' the new position.
                                    triangle43_3.Enabled = False
                                    trg1 = 1

                                Else
                                    ' On rejection the tile jumps back to triangle43_2's position.
                                    ' Exit Sub skips the counter and the calculation window.
                                    triangle43_3.Top = triangle43_2.Top
                                    triangle43_3.Left = triangle43_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Once the tile has snapped, this looks for a placed tile exactly 30 pixels to its right
        ' on the same row. Exact equality is enough here because the snap has just set whole-pixel
        ' coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle43_3.Left + 30 = ctrl2.Left And triangle43_3.Top = ctrl2.Top Then
                                    ' Any of the colour codes 1 to 4 on the neighbour's left side
                                    ' is accepted. Any other code undoes the snap.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle43_3.Top = triangle43_2.Top
                                        triangle43_3.Left = triangle43_2.Left
                                        ' The tile is re-enabled because the snap above had
                                        ' disabled it. Without this it would still count as placed
                                        ' while sitting at triangle43_2's position.
                                        triangle43_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This looks for a placed tile exactly 53 pixels below, at the same Left. Only colour
        ' codes 2 and 4 on its bottom side are accepted, and its number goes into chiffre4h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle43_3.Top + 53 = ctrl3.Top And triangle43_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle43_3.Top = triangle43_2.Top
                                        triangle43_3.Left = triangle43_2.Left
                                        triangle43_3.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The overlap check runs even when nothing snapped. It scans the odd suffixes 1, 3 and 5
        ' for a placed tile at exactly this tile's position, skipping triangle43_3 itself by name.
        ' It has to run before the window is built, so that an overlapping drop is undone without
        ' opening a calculation.
        For h = 1 To 61

            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle43_3.Top = ctrl4.Top And triangle43_3.Left = ctrl4.Left And ctrl4.Name <> "triangle43_3" Then
                                triangle43_3.Enabled = True
                                triangle43_3.Top = triangle43_2.Top
                                triangle43_3.Left = triangle43_2.Left
                                triangle43_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The window is shown first and its fields are filled afterwards. Row one always gets the
        ' left neighbour's number paired with chiffre1g.
        If trg1 = 1 Then
            Dim l1 As New calculseul
            l1.Show()
            ' The operation values 1 to 4 select "+", "-", "x" and ":". Any other value leaves row
            ' one's text unset.
            If operation = 1 Then
                l1.chiffre1.Text = chiffre2d
                l1.chiffre2.Text = chiffre1g
                l1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, whichever operand compares greater with > goes first. For
                ' example, chiffre2d = 2 and chiffre1g = 3 put 3 before 2.
                If chiffre2d > chiffre1g Then
                    l1.chiffre1.Text = chiffre2d
                    l1.chiffre2.Text = chiffre1g
                Else
                    l1.chiffre1.Text = chiffre1g
                    l1.chiffre2.Text = chiffre2d
                End If
                l1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2, and each order comes out about half the time.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    l1.chiffre1.Text = chiffre2d
                    l1.chiffre2.Text = chiffre1g
                Else
                    l1.chiffre1.Text = chiffre1g
                    l1.chiffre2.Text = chiffre2d
                End If
                l1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first rule as subtraction.
                If chiffre2d > chiffre1g Then
                    l1.chiffre1.Text = chiffre2d
                    l1.chiffre2.Text = chiffre1g
                Else
                    l1.chiffre1.Text = chiffre1g
                    l1.chiffre2.Text = chiffre2d
                End If
                l1.signe1.Text = ":"
            End If
            ' Row two is filled only if the right-neighbour check matched. It pairs that
            ' neighbour's left-side number with chiffre1d, using the same per-operation ordering
            ' rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    l1.chiffre3.Text = chiffre3g
                    l1.chiffre4.Text = chiffre1d
                    l1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        l1.chiffre3.Text = chiffre3g
                        l1.chiffre4.Text = chiffre1d
                    Else
                        l1.chiffre3.Text = chiffre1d
                        l1.chiffre4.Text = chiffre3g
                    End If
                    l1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        l1.chiffre3.Text = chiffre3g
                        l1.chiffre4.Text = chiffre1d
                    Else
                        l1.chiffre3.Text = chiffre1d
                        l1.chiffre4.Text = chiffre3g
                    End If
                    l1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        l1.chiffre3.Text = chiffre3g
                        l1.chiffre4.Text = chiffre1d
                    Else
                        l1.chiffre3.Text = chiffre1d
                        l1.chiffre4.Text = chiffre3g
                    End If
                    l1.signe2.Text = ":"
                End If
            End If
            ' Row three is filled only if a tile was found below. It pairs chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    l1.chiffre5.Text = chiffre4h
                    l1.chiffre6.Text = chiffre1b
                    l1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        l1.chiffre5.Text = chiffre4h
                        l1.chiffre6.Text = chiffre1b
                    Else
                        l1.chiffre5.Text = chiffre1b
                        l1.chiffre6.Text = chiffre4h
                    End If
                    l1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        l1.chiffre5.Text = chiffre4h
                        l1.chiffre6.Text = chiffre1b
                    Else
                        l1.chiffre5.Text = chiffre1b
                        l1.chiffre6.Text = chiffre4h
                    End If
                    l1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        l1.chiffre5.Text = chiffre4h
                        l1.chiffre6.Text = chiffre1b
                    Else
                        l1.chiffre5.Text = chiffre1b
                        l1.chiffre6.Text = chiffre4h
                    End If
                    l1.signe3.Text = ":"
                End If
            End If
            ' For a row with no neighbour, both operands and the result get "/" and the result box
            ' is disabled, so nothing can be typed into it.
            If trd1 = 0 Then
                l1.chiffre3.Text = "/"
                l1.chiffre4.Text = "/"
                l1.resultat2.Text = "/"
                l1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                l1.chiffre5.Text = "/"
                l1.chiffre6.Text = "/"
                l1.resultat3.Text = "/"
                l1.resultat3.Enabled = False
            End If

            ' The total is blocked only when row one is the only row present.
            If trd1 = 0 And trh1 = 0 Then
                l1.total.Text = "/"
                l1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each present row gets nombrechiffre followed by " x" in
            ' its pair of m fields.
            If chiffremultiple = 1 Then
                l1.m1.Text = nombrechiffre & " x"
                l1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    l1.m3.Text = nombrechiffre & " x"
                    l1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    l1.m5.Text = nombrechiffre & " x"
                    l1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' Mode two runs only if mode one did not snap. It tries to place the tile 30 pixels to the
        ' left of a placed tile, using that tile's left-side colour and number.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, with ctrl at Left 200, Top 100, a drop at Left 175,
                                ' Top 104 gives 175 - 170 = 5 and 4, so the tile snaps to Left
                                ' 170, Top 100.
                                If triangle43_3.Top - ctrl.Top <= 10 And triangle43_3.Top - ctrl.Top >= -10 And triangle43_3.Left - (ctrl.Left - 30) <= 10 And triangle43_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle43_3.Top = ctrl.Top
                                        triangle43_3.Left = ctrl.Left - 30
                                        triangle43_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this mode.
                                        gauche = 1

                                    Else
                                        triangle43_3.Top = triangle43_2.Top
                                        triangle43_3.Left = triangle43_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a mode-two snap, this looks for a placed tile exactly 30 pixels to the left.
            ' Only colour codes 1 and 4 on its right side are accepted, and its number goes into
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_3.Left - 30 = ctrl2.Left And triangle43_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle43_3.Top = triangle43_2.Top
                                            triangle43_3.Left = triangle43_2.Left
                                            triangle43_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This check for a tile exactly 53 pixels below works the same way as in mode one and
            ' writes the same chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle43_3.Top + 53 = ctrl3.Top And triangle43_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle43_3.Top = triangle43_2.Top
                                            triangle43_3.Left = triangle43_2.Left
                                            triangle43_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap check as in mode one, repeated here so that a mode-two snap
            ' onto an occupied spot is undone before its window opens.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_3.Top = ctrl4.Top And triangle43_3.Left = ctrl4.Left And ctrl4.Name <> "triangle43_3" Then
                                    triangle43_3.Enabled = True
                                    triangle43_3.Top = triangle43_2.Top
                                    triangle43_3.Left = triangle43_2.Left
                                    triangle43_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the right neighbour's left-side number, chiffre2g, with chiffre1d. Row
            ' two pairs a left neighbour's chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim ltd As New calculseul
                ltd.Show()
                If operation = 1 Then
                    ltd.chiffre1.Text = chiffre2g
                    ltd.chiffre2.Text = chiffre1d
                    ltd.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        ltd.chiffre1.Text = chiffre2g
                        ltd.chiffre2.Text = chiffre1d
                    Else
                        ltd.chiffre1.Text = chiffre1d
                        ltd.chiffre2.Text = chiffre2g
                    End If
                    ltd.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        ltd.chiffre1.Text = chiffre2g
                        ltd.chiffre2.Text = chiffre1d
                    Else
                        ltd.chiffre1.Text = chiffre1d
                        ltd.chiffre2.Text = chiffre2g
                    End If
                    ltd.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        ltd.chiffre1.Text = chiffre2g
                        ltd.chiffre2.Text = chiffre1d
                    Else
                        ltd.chiffre1.Text = chiffre1d
                        ltd.chiffre2.Text = chiffre2g
                    End If
                    ltd.signe1.Text = ":"
                End If
                ' Row two exists only if a left neighbour was found. It uses the same subtraction,
                ' random multiplication and division ordering as row one.
                If trd2 = 1 Then
                    If operation = 1 Then
                        ltd.chiffre3.Text = chiffre3d
                        ltd.chiffre4.Text = chiffre1g
                        ltd.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            ltd.chiffre3.Text = chiffre3d
                            ltd.chiffre4.Text = chiffre1g
                        Else
                            ltd.chiffre3.Text = chiffre1g
                            ltd.chiffre4.Text = chiffre3d
                        End If
                        ltd.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            ltd.chiffre3.Text = chiffre3d
                            ltd.chiffre4.Text = chiffre1g
                        Else
                            ltd.chiffre3.Text = chiffre1g
                            ltd.chiffre4.Text = chiffre3d
                        End If
                        ltd.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            ltd.chiffre3.Text = chiffre3d
                            ltd.chiffre4.Text = chiffre1g
                        Else
                            ltd.chiffre3.Text = chiffre1g
                            ltd.chiffre4.Text = chiffre3d
                        End If
                        ltd.signe2.Text = ":"
                    End If
                End If
                ' Row three uses the number of a tile below, paired with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        ltd.chiffre5.Text = chiffre4h
                        ltd.chiffre6.Text = chiffre1b
                        ltd.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            ltd.chiffre5.Text = chiffre4h
                            ltd.chiffre6.Text = chiffre1b
                        Else
                            ltd.chiffre5.Text = chiffre1b
                            ltd.chiffre6.Text = chiffre4h
                        End If
                        ltd.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            ltd.chiffre5.Text = chiffre4h
                            ltd.chiffre6.Text = chiffre1b
                        Else
                            ltd.chiffre5.Text = chiffre1b
                            ltd.chiffre6.Text = chiffre4h
                        End If
                        ltd.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            ltd.chiffre5.Text = chiffre4h
                            ltd.chiffre6.Text = chiffre1b
                        Else
                            ltd.chiffre5.Text = chiffre1b
                            ltd.chiffre6.Text = chiffre4h
                        End If
                        ltd.signe3.Text = ":"
                    End If
                End If
                ' Rows that found no neighbour are marked "/" and their results are disabled,
                ' exactly as in mode one.
                If trd2 = 0 Then
                    ltd.chiffre3.Text = "/"
                    ltd.chiffre4.Text = "/"
                    ltd.resultat2.Text = "/"
                    ltd.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    ltd.chiffre5.Text = "/"
                    ltd.chiffre6.Text = "/"
                    ltd.resultat3.Text = "/"
                    ltd.resultat3.Enabled = False
                End If

                ' The total is closed only when rows two and three are both absent.
                If trd2 = 0 And trh2 = 0 Then
                    ltd.total.Text = "/"
                    ltd.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    ltd.m1.Text = nombrechiffre & " x"
                    ltd.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        ltd.m3.Text = nombrechiffre & " x"
                        ltd.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        ltd.m5.Text = nombrechiffre & " x"
                        ltd.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Mode three runs only if neither side snap matched. It tries to place the tile directly
        ' above a placed tile, using that tile's bottom-side colour.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 measures the drop against the spot 53 pixels above
                                ' ctrl. For example, with ctrl.Top at 300, a drop at Top 250 gives
                                ' 250 - 300 + 53 = 3, so the tile snaps to Top 247 with the same
                                ' Left.
                                If triangle43_3.Top - ctrl.Top + 53 <= 10 And triangle43_3.Top - ctrl.Top + 53 >= -10 And triangle43_3.Left - ctrl.Left <= 10 And triangle43_3.Left - ctrl.Left >= -10 Then
                                    ' Only colour codes 2 and 4 are accepted. The number goes into
                                    ' chiffre2h, which row one later pairs with chiffre1b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle43_3.Top = ctrl.Top - 53
                                        triangle43_3.Left = ctrl.Left
                                        triangle43_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle43_3.Top = triangle43_2.Top
                                        triangle43_3.Left = triangle43_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a mode-three snap, this looks for a placed tile exactly 30 pixels to the left.
            ' Codes 1 and 4 on its right side are accepted, and its number is stored in chiffre3d
            ' with trd3 set.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_3.Left - 30 = ctrl2.Left And triangle43_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle43_3.Top = triangle43_2.Top
                                            triangle43_3.Left = triangle43_2.Left
                                            triangle43_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This looks for a placed tile exactly 30 pixels to the right. Its match stores
            ' chiffre3g and also sets trd3, the same flag the left-neighbour check uses.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle43_3.Left + 30 = ctrl3.Left And triangle43_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle43_3.Top = triangle43_2.Top
                                            triangle43_3.Left = triangle43_2.Left
                                            triangle43_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap check again, so that a mode-three snap onto an occupied
            ' spot is undone before its window opens.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_3.Top = ctrl4.Top And triangle43_3.Left = ctrl4.Left And ctrl4.Name <> "triangle43_3" Then
                                    triangle43_3.Enabled = True
                                    triangle43_3.Top = triangle43_2.Top
                                    triangle43_3.Left = triangle43_2.Left
                                    triangle43_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one here pairs chiffre2h, the number of the tile below, with chiffre1b, using
            ' the same ordering rules as the other modes.
            If trg3 = 1 Then
                Dim l1 As New calculseul
                l1.Show()
                If operation = 1 Then
                    l1.chiffre1.Text = chiffre2h
                    l1.chiffre2.Text = chiffre1b
                    l1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        l1.chiffre1.Text = chiffre2h
                        l1.chiffre2.Text = chiffre1b
                    Else
                        l1.chiffre1.Text = chiffre1b
                        l1.chiffre2.Text = chiffre2h
                    End If
                    l1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        l1.chiffre1.Text = chiffre2h
                        l1.chiffre2.Text = chiffre1b
                    Else
                        l1.chiffre1.Text = chiffre1b
                        l1.chiffre2.Text = chiffre2h
                    End If
                    l1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        l1.chiffre1.Text = chiffre2h
                        l1.chiffre2.Text = chiffre1b
                    Else
                        l1.chiffre1.Text = chiffre1b
                        l1.chiffre2.Text = chiffre2h
                    End If
                    l1.signe1.Text = ":"
                End If
                ' Row two is driven by trd3 and built from chiffre3d and chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        l1.chiffre3.Text = chiffre3d
                        l1.chiffre4.Text = chiffre1g
                        l1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            l1.chiffre3.Text = chiffre3d
                            l1.chiffre4.Text = chiffre1g
                        Else
                            l1.chiffre3.Text = chiffre1g
                            l1.chiffre4.Text = chiffre3d
                        End If
                        l1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            l1.chiffre3.Text = chiffre3d
                            l1.chiffre4.Text = chiffre1g
                        Else
                            l1.chiffre3.Text = chiffre1g
                            l1.chiffre4.Text = chiffre3d
                        End If
                        l1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            l1.chiffre3.Text = chiffre3d
                            l1.chiffre4.Text = chiffre1g
                        Else
                            l1.chiffre3.Text = chiffre1g
                            l1.chiffre4.Text = chiffre3d
                        End If
                        l1.signe2.Text = ":"
                    End If
                End If
                ' Row three is driven by trh3. This handler clears trh3 at the start and nothing
                ' in this mode sets it, so it stays 0 here.
                If trh3 = 1 Then
                    If operation = 1 Then
                        l1.chiffre5.Text = chiffre4h
                        l1.chiffre6.Text = chiffre1b
                        l1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            l1.chiffre5.Text = chiffre4h
                            l1.chiffre6.Text = chiffre1b
                        Else
                            l1.chiffre5.Text = chiffre1b
                            l1.chiffre6.Text = chiffre4h
                        End If
                        l1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            l1.chiffre5.Text = chiffre4h
                            l1.chiffre6.Text = chiffre1b
                        Else
                            l1.chiffre5.Text = chiffre1b
                            l1.chiffre6.Text = chiffre4h
                        End If
                        l1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            l1.chiffre5.Text = chiffre4h
                            l1.chiffre6.Text = chiffre1b
                        Else
                            l1.chiffre5.Text = chiffre1b
                            l1.chiffre6.Text = chiffre4h
                        End If
                        l1.signe3.Text = ":"
                    End If
                End If
                ' Unfilled rows get "/" and disabled results, and the total is closed when both
                ' optional rows are missing.
                If trd3 = 0 Then
                    l1.chiffre3.Text = "/"
                    l1.chiffre4.Text = "/"
                    l1.resultat2.Text = "/"
                    l1.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    l1.chiffre5.Text = "/"
                    l1.chiffre6.Text = "/"
                    l1.resultat3.Text = "/"
                    l1.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    l1.total.Text = "/"
                    l1.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    l1.m1.Text = nombrechiffre & " x"
                    l1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        l1.m3.Text = nombrechiffre & " x"
                        l1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        l1.m5.Text = nombrechiffre & " x"
                        l1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter goes up once for each drop that snapped, whichever mode matched. The early
        ' exits above return before reaching this point, so rejected drops never count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no mode snapped, the tile goes back to triangle43_2's position. It keeps its Enabled
        ' state, since no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle43_3.Top = triangle43_2.Top
            triangle43_3.Left = triangle43_2.Left
        End If


    End Sub

End Class
