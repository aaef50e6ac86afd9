' Handles the release of the draggable tile triangle6_1 on Panel1: a right-click swaps it for
' triangle6_2, and a left release tries to fit it against tiles already placed. Three placements
' are tried in order: to the right of a placed even-suffixed tile, then to its left, then above
' it, each within a 10-pixel tolerance. After a snap, the tile's other neighbours at exact offsets
' of 30 or 53 pixels are checked too. Any edge mismatch or exact overlap sends the tile back to
' triangle6_2's Top and Left and ends the handler. A successful placement opens a calculseul form
' with one exercise row per matched edge and increments the placed-tile counter, while
' couleur_triangle and chiffrage are driven through shared fields: couleur1 or chiffre is set
' before each call and couleur, chiffred, chiffreg or chiffreh is read after it.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only button values 2 and 1 are tested. A release with any other button skips both branches,
    ''' so it still runs the whole placement logic and leaves _mouseDown unchanged.
    ''' </summary>
    Private Sub triangle6_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_1.MouseUpEvent
        ' A right-click hides this tile and shows triangle6_2 in front of it. The drop checks below
        ' do not run for triangle6_1.
        If e.button = 2 Then
            triangle6_1.Visible = False
            triangle6_2.Visible = True
            triangle6_2.BringToFront()
            Exit Sub
        End If
        ' Clearing _mouseDown ends the drag state for a left release before any placement is
        ' attempted, so this happens even when the tile is later sent back.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' At most one of these forms is created per release, because the second phase runs only
        ' when trg1 is 0 and the third only when trg1 and trg2 are both 0.
        Dim feuille1 As calculseul
        Dim feuille2 As calculseul
        Dim feuille3 As calculseul
        ' All nine flags are reset on every release. trg1, trg2 and trg3 mark which of the three
        ' placements succeeded. The d and h flags of the same set say whether rows 2 and 3 of that
        ' placement's form get filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These fixed values belong to this tile's three edges. The form code pairs chiffre1g with
        ' the tile on its left, chiffre1d with the tile on its right and chiffre1b with the tile
        ' below it.
        chiffre1g = 8
        chiffre1d = 8
        chiffre1b = 5
        ' First phase, snapping to the right of a placed tile. Each of the 183 even-suffixed names
        ' triangle1_2 to triangle61_6 is matched by walking every control in Panel1, so the cost
        ' of a scan grows with the panel's control count.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' This handler disables triangle6_1 when it snaps and re-enables it when
                        ' it is sent back, so disabled tiles are treated as placed. Only anchors
                        ' whose Top is above socle1.Top minus one tile height qualify. The later
                        ' neighbour scans drop this height filter.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" has 8 characters, so Mid from position 9 keeps the
                            ' numeric part, and a length of 12 covers every name up to
                            ' triangle61_6. For example, triangle12_4 gives the key coul12_4d.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every qualifying anchor before the
                            ' distance test. The couleur value tested just below is the one left
                            ' by this call for this ctrl's key.
                            couleur_triangle()
                            ' The tile must lie within 10 pixels of the slot 30 pixels right of
                            ' the anchor. An anchor at Left 200 and Top 100 accepts a drop with
                            ' Left 220 to 240 and Top 90 to 110. A drop at Left 236 and Top 95
                            ' passes.
                            If triangle6_1.Top - ctrl.Top <= 10 And triangle6_1.Top - ctrl.Top >= -10 And triangle6_1.Left - (ctrl.Left + 30) <= 10 And triangle6_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d edge accepts couleur 2 or 4. Any other value
                                ' sends the tile straight back, even if a later anchor in the scan
                                ' would have accepted it.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the key placed in chiffre. Its result for a
                                    ' d key is taken from chiffred immediately, before the next
                                    ' call can overwrite it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap copies exact coordinates, so the neighbour scans
                                    ' below can compare with plain equality at offsets of 30 and
                                    ' 53 instead of using a tolerance.
                                    triangle6_1.Top = ctrl.Top
                                    triangle6_1.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed. The scan keeps going, so
                                    ' a second anchor within tolerance would re-snap the tile and
                                    ' overwrite chiffre2d.
                                    triangle6_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' This return leaves Enabled as it is. The returns further
                                    ' down re-enable the tile because by then a snap has disabled
                                    ' it.
                                    triangle6_1.Top = triangle6_2.Top
                                    triangle6_1.Left = triangle6_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After a right-of snap, this looks for a placed even tile at exactly the same Top and 30
        ' pixels further right. A tile snapped at Left 230 needs a neighbour at Left 260.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g key is used because this is the neighbour's
                                ' edge that faces triangle6_1.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle6_1.Left + 30 = ctrl2.Left And triangle6_1.Top = ctrl2.Top Then
                                    ' The g edge accepts couleur 3 or 4. A neighbour that fits by
                                    ' position but not by couleur undoes the whole placement.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds row 2 of the form, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The tile was disabled by the snap, so sending it back
                                        ' also re-enables it. The counter at the end is not
                                        ' reached on this path.
                                        triangle6_1.Top = triangle6_2.Top
                                        triangle6_1.Left = triangle6_2.Left
                                        triangle6_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This checks the tile directly below: same Left and a Top exactly 53 pixels greater. A
        ' tile snapped at Top 100 needs a neighbour at Top 153.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle6_1.Top + 53 = ctrl3.Top And triangle6_1.Left = ctrl3.Left Then
                                    ' The h edge accepts couleur 1 or 4, and its value goes to
                                    ' chiffre4h for row 3.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' A rejected tile below also undoes the snap already made,
                                        ' including the one for the right-hand neighbour.
                                        triangle6_1.Top = triangle6_2.Top
                                        triangle6_1.Left = triangle6_2.Left
                                        triangle6_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This runs whether or not a snap happened. It looks at placed odd-suffixed tiles
        ' occupying exactly the same Top and Left. triangle6_1 is itself odd-suffixed and may just
        ' have been disabled, which is why its own name is excluded.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Exact equality is enough here because both positions come from snaps
                            ' onto the same 30 and 53 pixel grid.
                            If triangle6_1.Top = ctrl4.Top And triangle6_1.Left = ctrl4.Left And ctrl4.Name <> "triangle6_1" Then
                                triangle6_1.Enabled = True
                                triangle6_1.Top = triangle6_2.Top
                                triangle6_1.Left = triangle6_2.Left
                                triangle6_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The form is shown before its fields are written. Row 1 uses chiffre1, chiffre2 and
        ' signe1, row 2 uses chiffre3, chiffre4 and signe2, and row 3 uses chiffre5, chiffre6 and
        ' signe3.
        If trg1 = 1 Then
            feuille1 = New calculseul()
            feuille1.Show()
            ' operation 1 to 4 select '+', '-', 'x' and ':'. Any other value leaves the row's
            ' numbers and sign as the form had them.
            If operation = 1 Then
                feuille1.chiffre1.Text = chiffre2d
                feuille1.chiffre2.Text = chiffre1g
                feuille1.signe1.text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. With chiffre2d 3 and chiffre1g 8
                ' the row reads 8 - 3. When the values are equal the else branch runs, with the
                ' same result.
                If chiffre2d > chiffre1g Then
                    feuille1.chiffre1.Text = chiffre2d
                    feuille1.chiffre2.Text = chiffre1g
                Else
                    feuille1.chiffre1.Text = chiffre1g
                    feuille1.chiffre2.Text = chiffre2d
                End If
                feuille1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Rnd lies in [0, 1), so Int(2 * Rnd() + 1) is 1
                ' when Rnd is below 0.5 and 2 otherwise, which puts the factors in either order
                ' with equal chance.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    feuille1.chiffre1.Text = chiffre2d
                    feuille1.chiffre2.Text = chiffre1g
                Else
                    feuille1.chiffre1.Text = chiffre1g
                    feuille1.chiffre2.Text = chiffre2d
                End If
                feuille1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule, so 2 and 8 give 8 : 2.
                If chiffre2d > chiffre1g Then
                    feuille1.chiffre1.Text = chiffre2d
                    feuille1.chiffre2.Text = chiffre1g
                Else
                    feuille1.chiffre1.Text = chiffre1g
                    feuille1.chiffre2.Text = chiffre2d
                End If
                feuille1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's g value with this tile's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    feuille1.chiffre3.Text = chiffre3g
                    feuille1.chiffre4.Text = chiffre1d
                    feuille1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        feuille1.chiffre3.Text = chiffre3g
                        feuille1.chiffre4.Text = chiffre1d
                    Else
                        feuille1.chiffre3.Text = chiffre1d
                        feuille1.chiffre4.Text = chiffre3g
                    End If
                    feuille1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        feuille1.chiffre3.Text = chiffre3g
                        feuille1.chiffre4.Text = chiffre1d
                    Else
                        feuille1.chiffre3.Text = chiffre1d
                        feuille1.chiffre4.Text = chiffre3g
                    End If
                    feuille1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        feuille1.chiffre3.Text = chiffre3g
                        feuille1.chiffre4.Text = chiffre1d
                    Else
                        feuille1.chiffre3.Text = chiffre1d
                        feuille1.chiffre4.Text = chiffre3g
                    End If
                    feuille1.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the tile below matched. It pairs its h value with this
            ' tile's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    feuille1.chiffre5.Text = chiffre4h
                    feuille1.chiffre6.Text = chiffre1b
                    feuille1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        feuille1.chiffre5.Text = chiffre4h
                        feuille1.chiffre6.Text = chiffre1b
                    Else
                        feuille1.chiffre5.Text = chiffre1b
                        feuille1.chiffre6.Text = chiffre4h
                    End If
                    feuille1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        feuille1.chiffre5.Text = chiffre4h
                        feuille1.chiffre6.Text = chiffre1b
                    Else
                        feuille1.chiffre5.Text = chiffre1b
                        feuille1.chiffre6.Text = chiffre4h
                    End If
                    feuille1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        feuille1.chiffre5.Text = chiffre4h
                        feuille1.chiffre6.Text = chiffre1b
                    Else
                        feuille1.chiffre5.Text = chiffre1b
                        feuille1.chiffre6.Text = chiffre4h
                    End If
                    feuille1.signe3.Text = ":"
                End If
            End If
            ' An unused row shows '/' in both operands and the result, and its result field is
            ' disabled so it cannot receive an answer.
            If trd1 = 0 Then
                feuille1.chiffre3.Text = "/"
                feuille1.chiffre4.Text = "/"
                feuille1.resultat2.Text = "/"
                feuille1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                feuille1.chiffre5.Text = "/"
                feuille1.chiffre6.Text = "/"
                feuille1.resultat3.Text = "/"
                feuille1.resultat3.Enabled = False
            End If
            ' The total is blanked and disabled only when neither extra row is in use. With one
            ' extra row it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                feuille1.total.Text = "/"
                feuille1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used operand label gets the nombrechiffre prefix.
            ' For example, 3 becomes "3 x". m1 and m2 are always set, while m3 to m6 are set only
            ' for filled rows.
            If chiffremultiple = 1 Then
                feuille1.m1.Text = nombrechiffre & " x"
                feuille1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    feuille1.m3.Text = nombrechiffre & " x"
                    feuille1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    feuille1.m5.Text = nombrechiffre & " x"
                    feuille1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second phase, snapping to the left of a placed tile, tried only if the first phase found
        ' no anchor.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target slot is 30 pixels left of the anchor. An anchor at
                                ' Left 200 accepts a drop with Left 160 to 180, and the tile then
                                ' snaps to 170.
                                If triangle6_1.Top - ctrl.Top <= 10 And triangle6_1.Top - ctrl.Top >= -10 And triangle6_1.Left - (ctrl.Left - 30) <= 10 And triangle6_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here the anchor's g edge faces the tile, so couleur 3 or 4
                                    ' is accepted and its value becomes chiffre2g.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle6_1.Top = ctrl.Top
                                        triangle6_1.Left = ctrl.Left - 30
                                        triangle6_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this placement and is not
                                        ' read or reset in this handler.
                                        gauche = 1
                                    Else
                                        ' As in the first phase, this return leaves Enabled
                                        ' unchanged because no snap has disabled the tile yet.
                                        triangle6_1.Top = triangle6_2.Top
                                        triangle6_1.Left = triangle6_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This looks for a placed tile exactly 30 pixels further left on the same Top, reading
            ' its d edge. A tile snapped at Left 170 needs a neighbour at Left 140.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle6_1.Left - 30 = ctrl2.Left And triangle6_1.Top = ctrl2.Top Then
                                        ' The d edge accepts couleur 2 or 4. chiffre3d then feeds
                                        ' row 2, paired with chiffre1g.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatching left neighbour undoes the left-of
                                            ' snap, re-enables the tile and skips the counter.
                                            triangle6_1.Top = triangle6_2.Top
                                            triangle6_1.Left = triangle6_2.Left
                                            triangle6_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The tile below is checked exactly as in the first phase, with Top plus 53 and the
            ' same Left, and its value goes to chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle6_1.Top + 53 = ctrl3.Top And triangle6_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            ' A mismatch below also cancels the left-of placement
                                            ' already made.
                                            triangle6_1.Top = triangle6_2.Top
                                            triangle6_1.Left = triangle6_2.Left
                                            triangle6_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap test repeats the first phase's check for the tile's position after the
            ' left-of snap, or for its drop position when no snap happened.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle6_1.Top = ctrl4.Top And triangle6_1.Left = ctrl4.Left And ctrl4.Name <> "triangle6_1" Then
                                    triangle6_1.Enabled = True
                                    triangle6_1.Top = triangle6_2.Top
                                    triangle6_1.Left = triangle6_2.Left
                                    triangle6_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the anchor's g value with chiffre1d, because the anchor sits to the
            ' right of this tile.
            If trg2 = 1 Then
                feuille2 = New calculseul()
                feuille2.Show()
                If operation = 1 Then
                    feuille2.chiffre1.Text = chiffre2g
                    feuille2.chiffre2.Text = chiffre1d
                    feuille2.signe1.text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction again puts the larger value first. For example, chiffre2g 9 and
                    ' chiffre1d 8 give 9 - 8.
                    If chiffre2g > chiffre1d Then
                        feuille2.chiffre1.Text = chiffre2g
                        feuille2.chiffre2.Text = chiffre1d
                    Else
                        feuille2.chiffre1.Text = chiffre1d
                        feuille2.chiffre2.Text = chiffre2g
                    End If
                    feuille2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        feuille2.chiffre1.Text = chiffre2g
                        feuille2.chiffre2.Text = chiffre1d
                    Else
                        feuille2.chiffre1.Text = chiffre1d
                        feuille2.chiffre2.Text = chiffre2g
                    End If
                    feuille2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        feuille2.chiffre1.Text = chiffre2g
                        feuille2.chiffre2.Text = chiffre1d
                    Else
                        feuille2.chiffre1.Text = chiffre1d
                        feuille2.chiffre2.Text = chiffre2g
                    End If
                    feuille2.signe1.Text = ":"
                End If
                ' Row 2 is filled only when a left neighbour matched. It uses that neighbour's d
                ' value against chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        feuille2.chiffre3.Text = chiffre3d
                        feuille2.chiffre4.Text = chiffre1g
                        feuille2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            feuille2.chiffre3.Text = chiffre3d
                            feuille2.chiffre4.Text = chiffre1g
                        Else
                            feuille2.chiffre3.Text = chiffre1g
                            feuille2.chiffre4.Text = chiffre3d
                        End If
                        feuille2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            feuille2.chiffre3.Text = chiffre3d
                            feuille2.chiffre4.Text = chiffre1g
                        Else
                            feuille2.chiffre3.Text = chiffre1g
                            feuille2.chiffre4.Text = chiffre3d
                        End If
                        feuille2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            feuille2.chiffre3.Text = chiffre3d
                            feuille2.chiffre4.Text = chiffre1g
                        Else
                            feuille2.chiffre3.Text = chiffre1g
                            feuille2.chiffre4.Text = chiffre3d
                        End If
                        feuille2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled from the same chiffre4h and chiffre1b pairing as in the first
                ' phase.
                If trh2 = 1 Then
                    If operation = 1 Then
                        feuille2.chiffre5.Text = chiffre4h
                        feuille2.chiffre6.Text = chiffre1b
                        feuille2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            feuille2.chiffre5.Text = chiffre4h
                            feuille2.chiffre6.Text = chiffre1b
                        Else
                            feuille2.chiffre5.Text = chiffre1b
                            feuille2.chiffre6.Text = chiffre4h
                        End If
                        feuille2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            feuille2.chiffre5.Text = chiffre4h
                            feuille2.chiffre6.Text = chiffre1b
                        Else
                            feuille2.chiffre5.Text = chiffre1b
                            feuille2.chiffre6.Text = chiffre4h
                        End If
                        feuille2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            feuille2.chiffre5.Text = chiffre4h
                            feuille2.chiffre6.Text = chiffre1b
                        Else
                            feuille2.chiffre5.Text = chiffre1b
                            feuille2.chiffre6.Text = chiffre4h
                        End If
                        feuille2.signe3.Text = ":"
                    End If
                End If
                ' Unused rows and the total are blanked and disabled under the same rules as the
                ' first form.
                If trd2 = 0 Then
                    feuille2.chiffre3.Text = "/"
                    feuille2.chiffre4.Text = "/"
                    feuille2.resultat2.Text = "/"
                    feuille2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    feuille2.chiffre5.Text = "/"
                    feuille2.chiffre6.Text = "/"
                    feuille2.resultat3.Text = "/"
                    feuille2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    feuille2.total.Text = "/"
                    feuille2.total.Enabled = False
                End If

                ' The nombrechiffre prefix is applied only to rows this placement actually filled.
                If chiffremultiple = 1 Then
                    feuille2.m1.Text = nombrechiffre & " x"
                    feuille2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        feuille2.m3.Text = nombrechiffre & " x"
                        feuille2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        feuille2.m5.Text = nombrechiffre & " x"
                        feuille2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third phase, snapping above a placed tile, tried only when neither side placement found
        ' an anchor.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 compares the tile's Top with the slot 53 pixels above
                                ' the anchor. An anchor at Top 300 and Left 200 accepts a drop
                                ' with Top 237 to 257 and Left 190 to 210.
                                If triangle6_1.Top - ctrl.Top + 53 <= 10 And triangle6_1.Top - ctrl.Top + 53 >= -10 And triangle6_1.Left - ctrl.Left <= 10 And triangle6_1.Left - ctrl.Left >= -10 Then
                                    ' The anchor's h edge faces this tile's underside, so couleur
                                    ' 1 or 4 is accepted and its value becomes chiffre2h.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile snaps to exactly 53 pixels above the anchor and
                                        ' the anchor's Left, which keeps the neighbour tests below
                                        ' exact.
                                        triangle6_1.Top = ctrl.Top - 53
                                        triangle6_1.Left = ctrl.Left
                                        triangle6_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle6_1.Top = triangle6_2.Top
                                        triangle6_1.Left = triangle6_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This looks for a placed tile exactly 30 pixels to the left on the same Top, reading
            ' its d edge with couleur 2 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle6_1.Left - 30 = ctrl2.Left And triangle6_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' A mismatch undoes the above placement and re-enables
                                            ' the tile.
                                            triangle6_1.Top = triangle6_2.Top
                                            triangle6_1.Left = triangle6_2.Left
                                            triangle6_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This looks for a placed tile exactly 30 pixels to the right on the same Top, reading
            ' its g edge with couleur 3 or 4.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle6_1.Left + 30 = ctrl3.Left And triangle6_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            ' A mismatch on the right also cancels the above
                                            ' placement.
                                            triangle6_1.Top = triangle6_2.Top
                                            triangle6_1.Left = triangle6_2.Left
                                            triangle6_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap test runs once more at the snapped or dropped position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle6_1.Top = ctrl4.Top And triangle6_1.Left = ctrl4.Left And ctrl4.Name <> "triangle6_1" Then
                                    triangle6_1.Enabled = True
                                    triangle6_1.Top = triangle6_2.Top
                                    triangle6_1.Left = triangle6_2.Left
                                    triangle6_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the anchor's h value with chiffre1b, since the anchor lies below this
            ' tile.
            If trg3 = 1 Then
                feuille3 = New calculseul()
                feuille3.Show()
                If operation = 1 Then
                    feuille3.chiffre1.Text = chiffre2h
                    feuille3.chiffre2.Text = chiffre1b
                    feuille3.signe1.text = "+"
                ElseIf operation = 2 Then
                    ' The larger-first ordering applies here too. For example, chiffre2h 2 and
                    ' chiffre1b 5 give 5 - 2.
                    If chiffre2h > chiffre1b Then
                        feuille3.chiffre1.Text = chiffre2h
                        feuille3.chiffre2.Text = chiffre1b
                    Else
                        feuille3.chiffre1.Text = chiffre1b
                        feuille3.chiffre2.Text = chiffre2h
                    End If
                    feuille3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        feuille3.chiffre1.Text = chiffre2h
                        feuille3.chiffre2.Text = chiffre1b
                    Else
                        feuille3.chiffre1.Text = chiffre1b
                        feuille3.chiffre2.Text = chiffre2h
                    End If
                    feuille3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        feuille3.chiffre1.Text = chiffre2h
                        feuille3.chiffre2.Text = chiffre1b
                    Else
                        feuille3.chiffre1.Text = chiffre1b
                        feuille3.chiffre2.Text = chiffre2h
                    End If
                    feuille3.signe1.Text = ":"
                End If
                ' Row 2 pairs chiffre3d with chiffre1g when trd3 was set by one of the two side
                ' scans.
                If trd3 = 1 Then
                    If operation = 1 Then
                        feuille3.chiffre3.Text = chiffre3d
                        feuille3.chiffre4.Text = chiffre1g
                        feuille3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            feuille3.chiffre3.Text = chiffre3d
                            feuille3.chiffre4.Text = chiffre1g
                        Else
                            feuille3.chiffre3.Text = chiffre1g
                            feuille3.chiffre4.Text = chiffre3d
                        End If
                        feuille3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            feuille3.chiffre3.Text = chiffre3d
                            feuille3.chiffre4.Text = chiffre1g
                        Else
                            feuille3.chiffre3.Text = chiffre1g
                            feuille3.chiffre4.Text = chiffre3d
                        End If
                        feuille3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            feuille3.chiffre3.Text = chiffre3d
                            feuille3.chiffre4.Text = chiffre1g
                        Else
                            feuille3.chiffre3.Text = chiffre1g
                            feuille3.chiffre4.Text = chiffre3d
                        End If
                        feuille3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        feuille3.chiffre5.Text = chiffre4h
                        feuille3.chiffre6.Text = chiffre1b
                        feuille3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            feuille3.chiffre5.Text = chiffre4h
                            feuille3.chiffre6.Text = chiffre1b
                        Else
                            feuille3.chiffre5.Text = chiffre1b
                            feuille3.chiffre6.Text = chiffre4h
                        End If
                        feuille3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            feuille3.chiffre5.Text = chiffre4h
                            feuille3.chiffre6.Text = chiffre1b
                        Else
                            feuille3.chiffre5.Text = chiffre1b
                            feuille3.chiffre6.Text = chiffre4h
                        End If
                        feuille3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            feuille3.chiffre5.Text = chiffre4h
                            feuille3.chiffre6.Text = chiffre1b
                        Else
                            feuille3.chiffre5.Text = chiffre1b
                            feuille3.chiffre6.Text = chiffre4h
                        End If
                        feuille3.signe3.Text = ":"
                    End If
                End If
                ' The same blanking rules as the other forms decide which rows and the total are
                ' disabled.
                If trd3 = 0 Then
                    feuille3.chiffre3.Text = "/"
                    feuille3.chiffre4.Text = "/"
                    feuille3.resultat2.Text = "/"
                    feuille3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    feuille3.chiffre5.Text = "/"
                    feuille3.chiffre6.Text = "/"
                    feuille3.resultat3.Text = "/"
                    feuille3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    feuille3.total.Text = "/"
                    feuille3.total.Enabled = False
                End If

                ' The nombrechiffre prefix is applied to rows 1 and 2, and to row 3 only when trh3
                ' is 1.
                If chiffremultiple = 1 Then
                    feuille3.m1.Text = nombrechiffre & " x"
                    feuille3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        feuille3.m3.Text = nombrechiffre & " x"
                        feuille3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        feuille3.m5.Text = nombrechiffre & " x"
                        feuille3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' When no placement succeeded, the tile returns to triangle6_2's position. This also
        ' covers a drop far from every placed tile, which never reaches an early return.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle6_1.Top = triangle6_2.Top
            triangle6_1.Left = triangle6_2.Left
        End If
        ' The counter is incremented only here, so any early return along the way leaves
        ' compteurtriangle unchanged. The new count is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
