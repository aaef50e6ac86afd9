' Handles the release of a draggable triangle piece on a panel of triangle controls. A right click
' swaps the piece for triangle33_1. Any other release tries to place it beside an already disabled
' (placed) piece, testing three anchor cases in turn: a piece to its left, a piece to its right,
' then a piece above it. The first case whose position test matches snaps the piece and disables
' it. A colour mismatch, or another disabled even-suffixed piece at the same spot, sends it back
' to triangle33_1's position and ends the handler. After a snap, the other two edges are scanned
' for exactly aligned neighbours, a calculseul window is filled with one arithmetic row per
' matched edge, and the placement counter is incremented.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over the piece; button 2 returns early, while button 1 and any
    ''' other button go through the placement logic.
    ''' </summary>
    Private Sub triangle33_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_6.MouseUpEvent
        ' A right click ends the handler at once, so none of the flags below are reset and no
        ' placement is attempted.
        If e.button = 2 Then
            triangle33_6.Visible = False ' le triange "droit" disparait
            triangle33_1.Visible = True
            triangle33_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; other non-right buttons still run placement but
        ' leave the flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not declared in this method and keep their values between releases, so
        ' they are cleared first. trgN marks that anchor case N snapped the piece; trdN and trhN
        ' mark that its second and third edges found a neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own values for its g, d and h edges. Each calculation row pairs
        ' one of them with the value on the facing edge of a neighbour.
        chiffre1g = 9
        chiffre1d = 9
        chiffre1h = 6

        ' Stockage de la couleur et du chiffre du grand triangle
        For a = 1 To 61 Step 1
            ' Odd suffixes 1, 3 and 5 are the candidate anchors. Names run from triangle1_1 to
            ' triangle61_5, and a name with no matching control is simply skipped.
            For b = 1 To 5 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString

                ' Every control on Panel1 is compared by name, so each candidate name costs a full
                ' pass over the panel.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only disabled controls can serve as anchors. The drop counts only while
                        ' the piece's Top is above socle1.Top minus one piece height.
                        If ctrl.Enabled = False And triangle33_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 strips the eight-letter "triangle" prefix, so
                            ' "triangle12_3" yields "coul12_3d". couleur1 is set before
                            ' couleur_triangle is called, and couleur is read right after it.
                            couleur1 = "coul" + (Mid(triangle, 9, 12)) + "d"
                            couleur_triangle()

                            ' The snap tolerance is ten pixels each way around a spot 30 pixels
                            ' right of the anchor at the same Top. With the anchor at Top 200 and
                            ' Left 100, a drop at Top 205 and Left 140 gives differences of 5 and
                            ' 10 and is accepted.
                            If triangle33_6.Top - ctrl.Top <= 10 And triangle33_6.Top - ctrl.Top >= -10 And triangle33_6.Left - (ctrl.Left + 30) <= 10 And triangle33_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' The right-edge case accepts couleur 1 or 4. The other cases
                                ' accept 2 or 4 for a g edge and 3 or 4 for a b edge, so 4 passes
                                ' in all three.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffre is set before chiffrage is called, and chiffred is
                                    ' read after it.
                                    chiffre = "coul" + (Mid(triangle, 9, 12)) + "d"
                                    chiffrage()
                                    ' The anchor's d value faces this piece's g edge and is paired
                                    ' with chiffre1g in the first row.
                                    chiffre2d = chiffred

                                    ' Snapping and disabling happen inside the scan, which keeps
                                    ' running, so later candidates are compared against the
                                    ' snapped position rather than the drop point.
                                    triangle33_6.Top = ctrl.Top
                                    triangle33_6.Left = ctrl.Left + 30
                                    triangle33_6.Enabled = False

                                    trg1 = 1

                                Else : triangle33_6.Top = triangle33_1.Top : triangle33_6.Left = triangle33_1.Left
                                    ' A nearby anchor with the wrong colour sends the piece home
                                    ' at once, even if a later anchor would have matched; Enabled
                                    ' is not changed on this path.
                                    Exit Sub

                                End If

                            End If
                        End If ' if ctrl enabled & triangle ontop socle...

                    End If


                Next
            Next
        Next

        ' After a snap, this looks for a disabled piece exactly 30 pixels to the right at the same
        ' Top. Exact equality works here because the snap copied the anchor's coordinates.
        If trg1 = 1 Then

            ' Chiffre côté gauche
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' The neighbour's g edge is the one facing this piece's right
                                ' side.
                                couleur1 = "coul" + (Mid(triangle2, 9, 12)) + "g"
                                couleur_triangle()

                                If triangle33_6.Left + 30 = ctrl2.Left And triangle33_6.Top = ctrl2.Top Then

                                    ' A correctly placed neighbour with the wrong colour undoes
                                    ' the whole placement and re-enables the piece so it can be
                                    ' dragged again.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + (Mid(triangle2, 9, 12)) + "g"
                                        chiffrage()
                                        ' This value is paired with chiffre1d in the second
                                        ' calculation row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else : triangle33_6.Top = triangle33_1.Top : triangle33_6.Left = triangle33_1.Left : triangle33_6.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' This looks for a disabled piece exactly 53 pixels above at the same Left. Its b value
        ' pairs with this piece's own h value.
        If trg1 = 1 Then

            ' Chiffre côté derrière triangle
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" + (Mid(triangle3, 9, 12)) + "b" : couleur_triangle()

                                ' Unlike the anchor test, this uses exact offsets with no
                                ' tolerance.
                                If triangle33_6.Top - 53 = ctrl3.Top And triangle33_6.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + (Mid(triangle3, 9, 12)) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else : triangle33_6.Top = triangle33_1.Top : triangle33_6.Left = triangle33_1.Left : triangle33_6.Enabled = True : Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If


        ' Vérifie s'il reste d'autres triangles sur le socle

        For h = 1 To 61 Step 1
            ' Even suffixes 2, 4 and 6 are checked here. Any disabled one other than this piece at
            ' exactly the same Top and Left means the spot is already taken.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' This check also runs when no anchor snapped; it then compares the
                            ' unsnapped drop position.
                            If triangle33_6.Top = ctrl4.Top And triangle33_6.Left = ctrl4.Left And ctrl4.Name <> "triangle33_6" Then

                                ' Enabled is set both before and after the move, so the piece
                                ' always ends up enabled on this path.
                                triangle33_6.Enabled = True
                                triangle33_6.Top = triangle33_1.Top : triangle33_6.Left = triangle33_1.Left
                                triangle33_6.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' The calculation window is built only for a case-1 snap; each later case builds its own
        ' window.
        If trg1 = 1 Then


            ' A new calculseul window opens on every successful placement, and earlier windows are
            ' not closed here.
            Dim Form As New calculseul
            Form.Show()

            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":".
            If operation = 1 Then

                Form.chiffre1.Text = chiffre2d
                Form.chiffre2.Text = chiffre1g
                Form.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the operand that compares greater goes first, so values 9 and 4
                ' give the row 9 - 4 rather than 4 - 9.
                If chiffre2d > chiffre1g Then

                    Form.chiffre1.Text = chiffre2d
                    Form.chiffre2.Text = chiffre1g

                Else : Form.chiffre1.Text = chiffre1g : Form.chiffre2.Text = chiffre2d
                End If

                Form.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example, Rnd 0.7 gives 2.4, so mul is 2 and the operands are swapped.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    Form.chiffre1.Text = chiffre2d
                    Form.chiffre2.Text = chiffre1g
                Else : Form.chiffre1.Text = chiffre1g
                    Form.chiffre2.Text = chiffre2d
                End If

                Form.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same ordering, so the operand that compares greater becomes
                ' the dividend.
                If chiffre2d > chiffre1g Then

                    Form.chiffre1.Text = chiffre2d
                    Form.chiffre2.Text = chiffre1g

                Else : Form.chiffre1.Text = chiffre1g : Form.chiffre2.Text = chiffre2d
                End If

                Form.signe1.Text = ":"

            End If

            ' Calcul gauche triangle de derriere
            If trd1 = 1 Then
                ' The second row pairs the right-side neighbour's g value with this piece's d
                ' value, using the same ordering rules as the first row.
                If operation = 1 Then
                    Form.chiffre3.Text = chiffre3g : Form.chiffre4.Text = chiffre1d
                    Form.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        Form.chiffre3.Text = chiffre3g : Form.chiffre4.Text = chiffre1d
                    Else : Form.chiffre3.Text = chiffre1d : Form.chiffre4.Text = chiffre3g
                    End If
                    Form.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Form.chiffre3.Text = chiffre3g : Form.chiffre4.Text = chiffre1d
                    Else : Form.chiffre3.Text = chiffre1d : Form.chiffre4.Text = chiffre3g
                    End If
                    Form.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        Form.chiffre3.Text = chiffre3g : Form.chiffre4.Text = chiffre1d
                    Else : Form.chiffre3.Text = chiffre1d : Form.chiffre4.Text = chiffre3g
                    End If
                    Form.signe2.Text = ":"
                End If
            End If

            ' Calcul derniere ligne
            If trh1 = 1 Then
                ' The third row pairs the upper neighbour's b value with this piece's h value.
                If operation = 1 Then
                    Form.chiffre5.Text = chiffre4b : Form.chiffre6.Text = chiffre1h
                    Form.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        Form.chiffre5.Text = chiffre4b : Form.chiffre6.Text = chiffre1h
                    Else : Form.chiffre5.Text = chiffre1h : Form.chiffre6.Text = chiffre4b
                    End If
                    Form.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Form.chiffre5.Text = chiffre4b : Form.chiffre6.Text = chiffre1h
                    Else : Form.chiffre5.Text = chiffre1h : Form.chiffre6.Text = chiffre4b
                    End If
                    Form.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        Form.chiffre5.Text = chiffre4b : Form.chiffre6.Text = chiffre1h
                    Else : Form.chiffre5.Text = chiffre1h : Form.chiffre6.Text = chiffre4b
                    End If
                    Form.signe3.Text = ":"
                End If

            End If

            ' A missing neighbour fills its row with "/" and disables its result box.
            If trd1 = 0 Then
                Form.chiffre3.Text = "/" : Form.chiffre4.Text = "/" : Form.resultat2.Text = "/" : Form.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                Form.chiffre5.Text = "/" : Form.chiffre6.Text = "/" : Form.resultat3.Text = "/" : Form.resultat3.Enabled = False
            End If

            ' total is disabled only when both extra rows are missing; with one row present it
            ' stays active.
            If trd1 = 0 And trh1 = 0 Then
                Form.total.Text = "/" : Form.total.Enabled = False
            End If

            ' When chiffremultiple is 1, nombrechiffre followed by " x" goes into the first pair
            ' of labels, and into the second and third pairs only when those rows were filled.
            If chiffremultiple = 1 Then
                Form.m1.Text = nombrechiffre & " x"
                Form.m2.Text = nombrechiffre & " x"
                ' In a single-line If, both colon-separated assignments belong to the Then branch.
                If trd1 = 1 Then Form.m3.Text = nombrechiffre & " x" : Form.m4.Text = nombrechiffre & " x"
                If trh1 = 1 Then Form.m5.Text = nombrechiffre & " x" : Form.m6.Text = nombrechiffre & " x"
            End If

        End If ' if trg1 ; affichage du calcul

        ' Cas 2 : couleur triangle gauche

        If trg1 = 0 Then


            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle33_6.Top < socle1.Top - triangle1_1.Height Then
                                ' Case 2 runs only when case 1 did not snap. It tries anchors to
                                ' the right of the drop and reads their g edge.
                                couleur1 = "coul" + (Mid(triangle, 9, 12)) + "g"
                                couleur_triangle()

                                ' The target is 30 pixels left of the anchor. With the anchor at
                                ' Left 100, the piece snaps to Left 70 when dropped with a Left
                                ' between 60 and 80 and within ten pixels of the anchor's Top.
                                If triangle33_6.Top - ctrl.Top <= 10 And triangle33_6.Top - ctrl.Top >= -10 And triangle33_6.Left - (ctrl.Left - 30) <= 10 And triangle33_6.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + (Mid(triangle, 9, 12)) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle33_6.Top = ctrl.Top
                                        triangle33_6.Left = ctrl.Left - 30
                                        triangle33_6.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only in this case and is never cleared in
                                        ' this handler.
                                        gauche = 1

                                    Else : triangle33_6.Top = triangle33_1.Top : triangle33_6.Left = triangle33_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Chiffre Côté droit
            If trg2 = 1 Then

                ' This mirrors case 1: it looks for a disabled piece exactly 30 pixels to the
                ' left, whose d edge faces this piece's g edge.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + (Mid(triangle2, 9, 12)) + "d"
                                    couleur_triangle()

                                    If triangle33_6.Left - 30 = ctrl2.Left And triangle33_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + (Mid(triangle2, 9, 12)) + "d"
                                            chiffrage()
                                            ' chiffre3d is paired with chiffre1g in the second
                                            ' row.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else : triangle33_6.Top = triangle33_1.Top : triangle33_6.Left = triangle33_1.Left : triangle33_6.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The upper neighbour uses the same 53-pixel offset and the same chiffre4b field as
            ' case 1. Only one anchor case can snap per release, so the two never collide.
            If trg2 = 1 Then

                ' Chiffre côté derrière triangle
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + (Mid(triangle3, 9, 12)) + "b" : couleur_triangle()

                                    If triangle33_6.Top - 53 = ctrl3.Top And triangle33_6.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + (Mid(triangle3, 9, 12)) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else : triangle33_6.Top = triangle33_1.Top : triangle33_6.Left = triangle33_1.Left : triangle33_6.Enabled = True : Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If


            ' Vérifie s'il reste d'autres triangles sur le socle

            For h = 1 To 61 Step 1
                ' This is the same occupancy check as in case 1, now against the case-2 snap
                ' position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle33_6.Top = ctrl4.Top And triangle33_6.Left = ctrl4.Left And ctrl4.Name <> "triangle33_6" Then

                                    triangle33_6.Enabled = True
                                    triangle33_6.Top = triangle33_1.Top : triangle33_6.Left = triangle33_1.Left
                                    triangle33_6.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            If trg2 = 1 Then


                Dim Form1 As New calculseul
                Form1.Show()

                ' The first row pairs the anchor's g value with this piece's d value.
                If operation = 1 Then

                    Form1.chiffre1.Text = chiffre2g
                    Form1.chiffre2.Text = chiffre1d
                    Form1.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then

                        Form1.chiffre1.Text = chiffre2g
                        Form1.chiffre2.Text = chiffre1d

                    Else : Form1.chiffre1.Text = chiffre1d : Form1.chiffre2.Text = chiffre2g
                    End If

                    Form1.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        Form1.chiffre1.Text = chiffre2g
                        Form1.chiffre2.Text = chiffre1d
                    Else : Form1.chiffre1.Text = chiffre1d
                        Form1.chiffre2.Text = chiffre2g
                    End If

                    Form1.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        Form1.chiffre1.Text = chiffre2g
                        Form1.chiffre2.Text = chiffre1d

                    Else : Form1.chiffre1.Text = chiffre1d : Form1.chiffre2.Text = chiffre2g
                    End If

                    Form1.signe1.Text = ":"

                End If

                ' Calcul droite triangle de derriere
                If trd2 = 1 Then
                    If operation = 1 Then
                        ' The second row pairs the left neighbour's d value with this piece's g
                        ' value.
                        Form1.chiffre3.Text = chiffre3d : Form1.chiffre4.Text = chiffre1g
                        Form1.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Form1.chiffre3.Text = chiffre3d : Form1.chiffre4.Text = chiffre1g
                        Else : Form1.chiffre3.Text = chiffre1g : Form1.chiffre4.Text = chiffre3d
                        End If
                        Form1.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Form1.chiffre3.Text = chiffre3d : Form1.chiffre4.Text = chiffre1g
                        Else : Form1.chiffre3.Text = chiffre1g : Form1.chiffre4.Text = chiffre3d
                        End If
                        Form1.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Form1.chiffre3.Text = chiffre3d : Form1.chiffre4.Text = chiffre1g
                        Else : Form1.chiffre3.Text = chiffre1g : Form1.chiffre4.Text = chiffre3d
                        End If
                        Form1.signe2.Text = ":"
                    End If
                End If

                ' Calcul derniere ligne
                If trh2 = 1 Then
                    If operation = 1 Then
                        ' The third row is built the same way as in case 1, from chiffre4b and
                        ' chiffre1h.
                        Form1.chiffre5.Text = chiffre4b : Form1.chiffre6.Text = chiffre1h
                        Form1.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            Form1.chiffre5.Text = chiffre4b : Form1.chiffre6.Text = chiffre1h
                        Else : Form1.chiffre5.Text = chiffre1h : Form1.chiffre6.Text = chiffre4b
                        End If
                        Form1.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Form1.chiffre5.Text = chiffre4b : Form1.chiffre6.Text = chiffre1h
                        Else : Form1.chiffre5.Text = chiffre1h : Form1.chiffre6.Text = chiffre4b
                        End If
                        Form1.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            Form1.chiffre5.Text = chiffre4b : Form1.chiffre6.Text = chiffre1h
                        Else : Form1.chiffre5.Text = chiffre1h : Form1.chiffre6.Text = chiffre4b
                        End If
                        Form1.signe3.Text = ":"
                    End If

                End If

                ' The "/" fill and disabling follow the same rules as in case 1.
                If trd2 = 0 Then
                    Form1.chiffre3.Text = "/" : Form1.chiffre4.Text = "/" : Form1.resultat2.Text = "/" : Form1.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    Form1.chiffre5.Text = "/" : Form1.chiffre6.Text = "/" : Form1.resultat3.Text = "/" : Form1.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    Form1.total.Text = "/" : Form1.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    Form1.m1.Text = nombrechiffre & " x"
                    Form1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then Form1.m3.Text = nombrechiffre & " x" : Form1.m4.Text = nombrechiffre & " x"
                    If trh2 = 1 Then Form1.m5.Text = nombrechiffre & " x" : Form1.m6.Text = nombrechiffre & " x"
                End If

            End If ' If trg2 = 1 ; affichage calcul
        End If

        ' Cas 3 : couleur triangle haut (3eme)

        If trg1 = 0 And trg2 = 0 Then

            ' Case 3 runs only when neither side anchor snapped. It tries a piece above the drop
            ' and reads its b edge.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle33_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + (Mid(triangle, 9, 12)) + "b"
                                couleur_triangle()

                                ' The target is 53 pixels below the anchor at the same Left, with
                                ' ten pixels of tolerance. An anchor at Top 100 accepts drops with
                                ' Top from 143 to 163.
                                If triangle33_6.Top - ctrl.Top - 53 <= 10 And triangle33_6.Top - ctrl.Top - 53 >= -10 And triangle33_6.Left - (ctrl.Left) <= 10 And triangle33_6.Left - (ctrl.Left) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + (Mid(triangle, 9, 12)) + "b"

                                        chiffrage()

                                        chiffre2b = chiffreb

                                        ' The piece lands exactly 53 pixels below the anchor, the
                                        ' same offset the exact neighbour checks in the other
                                        ' cases expect.
                                        triangle33_6.Top = ctrl.Top + 53
                                        triangle33_6.Left = ctrl.Left
                                        triangle33_6.Enabled = False

                                        trg3 = 1

                                    Else : triangle33_6.Top = triangle33_1.Top : triangle33_6.Left = triangle33_1.Left
                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Chiffre Côté droit

            If trg3 = 1 Then

                ' This looks for a disabled piece exactly 30 pixels to the left; its d value goes
                ' into chiffre3d.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + (Mid(triangle2, 9, 12)) + "d"
                                    couleur_triangle()

                                    If triangle33_6.Left - 30 = ctrl2.Left And triangle33_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + (Mid(triangle2, 9, 12)) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else : triangle33_6.Top = triangle33_1.Top : triangle33_6.Left = triangle33_1.Left : triangle33_6.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Chiffre gauche
            If trg3 = 1 Then

                ' This looks for a disabled piece exactly 30 pixels to the right, whose g value
                ' fills the third row. In the other cases the third row uses a b edge instead.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + (Mid(triangle3, 9, 12)) + "g"
                                    couleur_triangle()

                                    If triangle33_6.Left + 30 = ctrl3.Left And triangle33_6.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + (Mid(triangle3, 9, 12)) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else : triangle33_6.Top = triangle33_1.Top : triangle33_6.Left = triangle33_1.Left : triangle33_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Vérifie s'il reste d'autres triangles sur le socle

            For h = 1 To 61 Step 1
                ' This is the same occupancy check again, against the case-3 snap position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle33_6.Top = ctrl4.Top And triangle33_6.Left = ctrl4.Left And ctrl4.Name <> "triangle33_6" Then

                                    triangle33_6.Enabled = True
                                    triangle33_6.Top = triangle33_1.Top : triangle33_6.Left = triangle33_1.Left
                                    triangle33_6.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next


            If trg3 = 1 Then

                ' affichage du calcul

                Dim Form2 As New calculseul
                Form2.Show()

                ' affichage du calcul  for all cases (operations)

                If operation = 1 Then

                    ' The first row pairs the upper anchor's b value with this piece's h value.
                    Form2.chiffre1.Text = chiffre2b
                    Form2.chiffre2.Text = chiffre1h
                    Form2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then

                        Form2.chiffre1.Text = chiffre2b
                        Form2.chiffre2.Text = chiffre1h

                    Else : Form2.chiffre1.Text = chiffre1h : Form2.chiffre2.Text = chiffre2b
                    End If

                    Form2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        Form2.chiffre1.Text = chiffre2b
                        Form2.chiffre2.Text = chiffre1h
                    Else : Form2.chiffre1.Text = chiffre1h
                        Form2.chiffre2.Text = chiffre2b
                    End If

                    Form2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then

                        Form2.chiffre1.Text = chiffre2b
                        Form2.chiffre2.Text = chiffre1h

                    Else : Form2.chiffre1.Text = chiffre1h : Form2.chiffre2.Text = chiffre2b
                    End If

                    Form2.signe1.Text = ":"

                End If

                ' Calcul gauche triangle de derriere
                If trd3 = 1 Then
                    If operation = 1 Then
                        ' The second row pairs the left neighbour's d value with this piece's g
                        ' value, as in case 2.
                        Form2.chiffre3.Text = chiffre3d : Form2.chiffre4.Text = chiffre1g
                        Form2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Form2.chiffre3.Text = chiffre3d : Form2.chiffre4.Text = chiffre1g
                        Else : Form2.chiffre3.Text = chiffre1g : Form2.chiffre4.Text = chiffre3d
                        End If
                        Form2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Form2.chiffre3.Text = chiffre3d : Form2.chiffre4.Text = chiffre1g
                        Else : Form2.chiffre3.Text = chiffre1g : Form2.chiffre4.Text = chiffre3d
                        End If
                        Form2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Form2.chiffre3.Text = chiffre3d : Form2.chiffre4.Text = chiffre1g
                        Else : Form2.chiffre3.Text = chiffre1g : Form2.chiffre4.Text = chiffre3d
                        End If
                        Form2.signe2.Text = ":"
                    End If
                End If

                ' Calcul derniere ligne 
                If trh3 = 1 Then
                    If operation = 1 Then
                        ' The third row pairs the right neighbour's g value with this piece's d
                        ' value.
                        Form2.chiffre5.Text = chiffre4g : Form2.chiffre6.Text = chiffre1d
                        Form2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            Form2.chiffre5.Text = chiffre4g : Form2.chiffre6.Text = chiffre1d
                        Else
                            Form2.chiffre5.Text = chiffre1d : Form2.chiffre6.Text = chiffre4g
                        End If
                        Form2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Form2.chiffre5.Text = chiffre4g : Form2.chiffre6.Text = chiffre1d
                        Else : Form2.chiffre5.Text = chiffre1d : Form2.chiffre6.Text = chiffre4g
                        End If
                        Form2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            Form2.chiffre5.Text = chiffre4g : Form2.chiffre6.Text = chiffre1d
                        Else : Form2.chiffre5.Text = chiffre1d : Form2.chiffre6.Text = chiffre4g
                        End If
                        Form2.signe3.Text = ":"
                    End If
                End If

                ' The "/" fill and disabling follow the same rules as in the other two cases.
                If trd3 = 0 Then
                    Form2.chiffre3.Text = "/" : Form2.chiffre4.Text = "/" : Form2.resultat2.Text = "/" : Form2.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    Form2.chiffre5.Text = "/" : Form2.chiffre6.Text = "/" : Form2.resultat3.Text = "/" : Form2.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    Form2.total.Text = "/" : Form2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    Form2.m1.Text = nombrechiffre & " x"
                    Form2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then Form2.m3.Text = nombrechiffre & " x" : Form2.m4.Text = nombrechiffre & " x"
                    If trh3 = 1 Then Form2.m5.Text = nombrechiffre & " x" : Form2.m6.Text = nombrechiffre & " x"
                End If

            End If ' if trg3 = 1
        End If

        ' Supprime triangle et basac du calcul s'il n'y a pas de chiffre

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No anchor snapped, so the piece goes back to triangle33_1's position; Enabled is
            ' left as it was.
            triangle33_6.Top = triangle33_1.Top
            triangle33_6.Left = triangle33_1.Left
        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Rejected placements exit earlier, so the counter rises once only for a release that
            ' snapped in some case and passed every check.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
