' Decides where the triangle25_4 piece lands when a mouse button is released over Panel1, and when
' it lands, opens a calculseul window with the sums its touching edges produce. Three anchor
' positions are tried in order: 30 pixels right of a placed odd-numbered piece, 30 pixels left of
' one, then 53 pixels below one. A later position is tried only when the earlier ones found no
' anchor. Once an anchor is found, two more placed neighbours are looked for, and any colour
' mismatch or exact overlap with a placed even-numbered piece sends the piece back to
' triangle25_1's position and ends the handler. Colours come from couleur_triangle through
' couleur1 and couleur, and edge numbers from chiffrage through chiffre and
' chiffred/chiffreg/chiffreb, so each input must be set just before its call and each output read
' right after.
Imports System.Drawing.Drawing2D
Imports AxTransPicture

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles a button release on triangle25_4. The code treats e.button 2 as the right button and
    ''' 1 as the left, matching the usual mouse button codes of this kind of control.
    ''' </summary>
    Private Sub triangle25_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_4.MouseUpEvent
        ' A right click swaps this piece for triangle25_5 and shows it on top. The handler leaves
        ' here, so the placement tests below do not run on triangle25_4.
        If e.button = 2 Then
            triangle25_4.Visible = False
            triangle25_5.Visible = True
            ' BringToFront moves triangle25_5 to the top of the z-order, so it draws above any
            ' controls it overlaps.
            triangle25_5.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown. Any other button besides the right one, which was
        ' handled above, leaves _mouseDown unchanged and still runs every placement test below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Every match flag starts at zero. trg, trd and trh record the anchor, the second
        ' neighbour and the third neighbour for attempt 1 (right of an anchor), attempt 2 (left of
        ' it) and attempt 3 (below it). The later blocks decide which attempt runs and which
        ' window rows are filled only from these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed edge numbers of triangle25_4. chiffre1g is paired with a neighbour's
        ' d value, chiffre1d with a g value, and chiffre1h with a b value in the operations built
        ' below.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1h = 9

        ' Attempt 1 walks the names triangle1_1 to triangle61_5 with odd suffixes only (1, 3, 5),
        ' which is 183 names. For each name it scans every control in Panel1 for an exact match,
        ' so a name with no control simply matches nothing.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only pieces already placed (disabled) count as anchors. They count only
                        ' while triangle25_4's Top is above socle1's top minus one triangle
                        ' height, so a drop lower than that finds no anchor here.
                        If ctrl.Enabled = False And triangle25_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, because the rest is shorter than 12 characters:
                            ' triangle7_3 becomes coul7_3d. The colour is looked up before the
                            ' distance test, so couleur ends up holding the value for whichever
                            ' placed piece was examined last, even when that piece is far away.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The piece snaps when it is within 10 pixels each way of the spot 30
                            ' pixels right of the anchor. Example: an anchor at Left 100, Top 200
                            ' and a drop at Left 137, Top 195 gives 137-130=7 and 195-200=-5. Both
                            ' are inside the tolerance, so the piece moves to Left 130, Top 200.
                            If triangle25_4.Top - ctrl.Top <= 10 And triangle25_4.Top - ctrl.Top >= -10 And triangle25_4.Left - (ctrl.Left + 30) <= 10 And triangle25_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 3 or 4 lets the piece sit here. Any other value
                                ' sends it back to triangle25_1's position and leaves the handler,
                                ' so no later attempt is tried for this release.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is set to the same coul name before chiffrage runs.
                                    ' The anchor's number is then read from chiffred and kept in
                                    ' chiffre2d for the first row of the window.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle25_4.Top = ctrl.Top
                                    triangle25_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same mark
                                    ' this handler requires of every anchor and neighbour it
                                    ' accepts.
                                    triangle25_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour puts the piece back at triangle25_1's
                                    ' position. The piece has not been disabled on this path, so
                                    ' it stays movable.
                                    triangle25_4.Top = triangle25_1.Top
                                    triangle25_4.Left = triangle25_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' With the anchor fixed, this looks for a placed odd-numbered piece exactly 30 pixels
        ' right of triangle25_4 at the same Top. Equality is exact here, with no 10-pixel
        ' tolerance, because the piece has already been snapped to whole positions taken from the
        ' anchor.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This time the neighbour's g colour is read. couleur 2 or 4
                                ' accepts it, and the number chiffrage leaves in chiffreg becomes
                                ' chiffre3g for the second row.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle25_4.Left + 30) = ctrl2.Left And triangle25_4.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the snap: the piece returns to
                                        ' triangle25_1's position and is enabled again. Leaving
                                        ' here skips the window, even though trg1 is already 1.
                                        triangle25_4.Top = triangle25_1.Top
                                        triangle25_4.Left = triangle25_1.Left
                                        triangle25_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' The third neighbour is a placed odd-numbered piece at the same Left and exactly 53
        ' pixels higher, checked on its b colour with couleur 1 or 4 accepted. Its number becomes
        ' chiffre4b for the third row. Example: triangle25_4 at Top 253 needs that piece at Top
        ' 200.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle25_4.Top - 53 = ctrl3.Top And triangle25_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle25_4.Top = triangle25_1.Top
                                        triangle25_4.Left = triangle25_1.Left
                                        triangle25_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        ' This overlap check runs over even-numbered names (suffix 2, 4, 6). If any placed one
        ' sits at exactly the same Top and Left, the drop is rejected. The check runs even when
        ' attempt 1 found no anchor, and an exact overlap then ends the handler before attempts 2
        ' and 3.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps triangle25_4 from matching itself, since a
                            ' successful snap has just disabled it at this very position.
                            If triangle25_4.Top = ctrl4.Top And triangle25_4.Left = ctrl4.Left And ctrl4.Name <> "triangle25_4" Then
                                triangle25_4.Enabled = True
                                triangle25_4.Top = triangle25_1.Top
                                triangle25_4.Left = triangle25_1.Left
                                triangle25_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' A calculseul window is opened only after a successful attempt 1. Its first row pairs the
        ' anchor's chiffre2d with chiffre1g, and the operator depends on operation: 1 gives +, 2
        ' gives -, 3 gives x and 4 gives :. Any other value leaves row 1's operands and sign
        ' untouched by this handler.
        If trg1 = 1 Then
            Dim nouvelle_fenetre As New calculseul
            nouvelle_fenetre.Show()
            If operation = 1 Then
                nouvelle_fenetre.chiffre1.Text = chiffre2d
                nouvelle_fenetre.chiffre2.Text = chiffre1g
                nouvelle_fenetre.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction and division put whichever operand compares greater first. Example:
                ' chiffre2d 7 with chiffre1g 4 shows 7 - 4, and chiffre2d 3 shows 4 - 3. On a tie
                ' the Else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    nouvelle_fenetre.chiffre1.Text = chiffre2d
                    nouvelle_fenetre.chiffre2.Text = chiffre1g
                Else
                    nouvelle_fenetre.chiffre1.Text = chiffre1g
                    nouvelle_fenetre.chiffre2.Text = chiffre2d
                End If
                nouvelle_fenetre.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random. Randomize reseeds Rnd from the system
                ' timer and Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int
                ' gives 1 or 2 about equally often. A result of 1 puts the anchor's number first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    nouvelle_fenetre.chiffre1.Text = chiffre2d
                    nouvelle_fenetre.chiffre2.Text = chiffre1g
                Else
                    nouvelle_fenetre.chiffre1.Text = chiffre1g
                    nouvelle_fenetre.chiffre2.Text = chiffre2d
                End If
                nouvelle_fenetre.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    nouvelle_fenetre.chiffre1.Text = chiffre2d
                    nouvelle_fenetre.chiffre2.Text = chiffre1g
                Else
                    nouvelle_fenetre.chiffre1.Text = chiffre1g
                    nouvelle_fenetre.chiffre2.Text = chiffre2d
                End If
                nouvelle_fenetre.signe1.Text = ":"
            End If
            ' Row 2 follows the same four operator rules with chiffre3g and chiffre1d, and is
            ' filled only when the neighbour 30 pixels to the right was found.
            If trd1 = 1 Then
                If operation = 1 Then
                    nouvelle_fenetre.chiffre3.Text = chiffre3g
                    nouvelle_fenetre.chiffre4.Text = chiffre1d
                    nouvelle_fenetre.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        nouvelle_fenetre.chiffre3.Text = chiffre3g
                        nouvelle_fenetre.chiffre4.Text = chiffre1d
                    Else
                        nouvelle_fenetre.chiffre3.Text = chiffre1d
                        nouvelle_fenetre.chiffre4.Text = chiffre3g
                    End If
                    nouvelle_fenetre.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouvelle_fenetre.chiffre3.Text = chiffre3g
                        nouvelle_fenetre.chiffre4.Text = chiffre1d
                    Else
                        nouvelle_fenetre.chiffre3.Text = chiffre1d
                        nouvelle_fenetre.chiffre4.Text = chiffre3g
                    End If
                    nouvelle_fenetre.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        nouvelle_fenetre.chiffre3.Text = chiffre3g
                        nouvelle_fenetre.chiffre4.Text = chiffre1d
                    Else
                        nouvelle_fenetre.chiffre3.Text = chiffre1d
                        nouvelle_fenetre.chiffre4.Text = chiffre3g
                    End If
                    nouvelle_fenetre.signe2.Text = ":"
                End If
            End If
            ' Row 3 uses chiffre4b and chiffre1h in the same way, and is filled only when the
            ' neighbour 53 pixels above was found.
            If trh1 = 1 Then
                If operation = 1 Then
                    nouvelle_fenetre.chiffre5.Text = chiffre4b
                    nouvelle_fenetre.chiffre6.Text = chiffre1h
                    nouvelle_fenetre.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        nouvelle_fenetre.chiffre5.Text = chiffre4b
                        nouvelle_fenetre.chiffre6.Text = chiffre1h
                    Else
                        nouvelle_fenetre.chiffre5.Text = chiffre1h
                        nouvelle_fenetre.chiffre6.Text = chiffre4b
                    End If
                    nouvelle_fenetre.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouvelle_fenetre.chiffre5.Text = chiffre4b
                        nouvelle_fenetre.chiffre6.Text = chiffre1h
                    Else
                        nouvelle_fenetre.chiffre5.Text = chiffre1h
                        nouvelle_fenetre.chiffre6.Text = chiffre4b
                    End If
                    nouvelle_fenetre.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        nouvelle_fenetre.chiffre5.Text = chiffre4b
                        nouvelle_fenetre.chiffre6.Text = chiffre1h
                    Else
                        nouvelle_fenetre.chiffre5.Text = chiffre1h
                        nouvelle_fenetre.chiffre6.Text = chiffre4b
                    End If
                    nouvelle_fenetre.signe3.Text = ":"
                End If
            End If
            ' Rows with no neighbour are blanked with "/" and their result boxes are disabled, so
            ' only rows with a real pairing can be answered. total is disabled only when both
            ' extra rows are missing, which leaves row 1 on its own.
            If trd1 = 0 Then
                nouvelle_fenetre.chiffre3.Text = "/"
                nouvelle_fenetre.chiffre4.Text = "/"
                nouvelle_fenetre.resultat2.Text = "/"
                nouvelle_fenetre.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                nouvelle_fenetre.chiffre5.Text = "/"
                nouvelle_fenetre.chiffre6.Text = "/"
                nouvelle_fenetre.resultat3.Text = "/"
                nouvelle_fenetre.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                nouvelle_fenetre.total.Text = "/"
                nouvelle_fenetre.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels show nombrechiffre followed by " x". Row 1's
            ' labels are always set, and rows 2 and 3 only when their neighbour was found.
            If chiffremultiple = 1 Then
                nouvelle_fenetre.m1.Text = nombrechiffre & " " & "x"
                nouvelle_fenetre.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    nouvelle_fenetre.m3.Text = nombrechiffre & " " & "x"
                    nouvelle_fenetre.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    nouvelle_fenetre.m5.Text = nombrechiffre & " " & "x"
                    nouvelle_fenetre.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
        End If
        ' Attempt 2 runs only when attempt 1 found no anchor. It mirrors attempt 1 on the other
        ' side: the piece snaps 30 pixels left of an anchor, tested on the anchor's g colour
        ' (couleur 2 or 4), with the same 10-pixel tolerance and the same socle1 height limit.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle25_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 100, Top 200 and a drop at Left 64,
                                ' Top 208 gives 64-70=-6 and 208-200=8, so the piece snaps to Left
                                ' 70, Top 200.
                                If triangle25_4.Top - ctrl.Top <= 10 And triangle25_4.Top - ctrl.Top >= -10 And triangle25_4.Left - (ctrl.Left - 30) <= 10 And triangle25_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle25_4.Top = ctrl.Top
                                        triangle25_4.Left = ctrl.Left - 30
                                        triangle25_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this left-side snap, and this
                                        ' handler never sets it back to 0.
                                        gauche = 1
                                    Else
                                        triangle25_4.Top = triangle25_1.Top
                                        triangle25_4.Left = triangle25_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' The second neighbour for attempt 2 is a placed piece exactly 30 pixels to the left
            ' at the same Top, checked on its d colour (3 or 4 accepted). Its number becomes
            ' chiffre3d, and a mismatch undoes the snap and leaves.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle25_4.Left - 30) = ctrl2.Left And triangle25_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle25_4.Top = triangle25_1.Top
                                            triangle25_4.Left = triangle25_1.Left
                                            triangle25_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The third neighbour for attempt 2 is found exactly as in attempt 1: same Left, 53
            ' pixels higher, b colour 1 or 4, with its number in chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle25_4.Top - 53 = ctrl3.Top And triangle25_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle25_4.Top = triangle25_1.Top
                                            triangle25_4.Left = triangle25_1.Left
                                            triangle25_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' This is the same exact-overlap test as in attempt 1. When attempt 2 found no anchor,
            ' it runs on the unsnapped drop position and can end the handler before attempt 3.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_4.Top = ctrl4.Top And triangle25_4.Left = ctrl4.Left And ctrl4.Name <> "triangle25_4" Then
                                    triangle25_4.Enabled = True
                                    triangle25_4.Top = triangle25_1.Top
                                    triangle25_4.Left = triangle25_1.Left
                                    triangle25_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' The window for attempt 2 pairs the anchor's chiffre2g with chiffre1d in row 1,
            ' chiffre3d with chiffre1g in row 2, and chiffre4b with chiffre1h in row 3. It uses
            ' the same operator, ordering and blanking rules as attempt 1.
            If trg2 = 1 Then
                Dim nouvelle_fenetre As New calculseul
                nouvelle_fenetre.Show()
                If operation = 1 Then
                    nouvelle_fenetre.chiffre1.Text = chiffre2g
                    nouvelle_fenetre.chiffre2.Text = chiffre1d
                    nouvelle_fenetre.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        nouvelle_fenetre.chiffre1.Text = chiffre2g
                        nouvelle_fenetre.chiffre2.Text = chiffre1d
                    Else
                        nouvelle_fenetre.chiffre1.Text = chiffre1d
                        nouvelle_fenetre.chiffre2.Text = chiffre2g
                    End If
                    nouvelle_fenetre.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouvelle_fenetre.chiffre1.Text = chiffre2g
                        nouvelle_fenetre.chiffre2.Text = chiffre1d
                    Else
                        nouvelle_fenetre.chiffre1.Text = chiffre1d
                        nouvelle_fenetre.chiffre2.Text = chiffre2g
                    End If
                    nouvelle_fenetre.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        nouvelle_fenetre.chiffre1.Text = chiffre2g
                        nouvelle_fenetre.chiffre2.Text = chiffre1d
                    Else
                        nouvelle_fenetre.chiffre1.Text = chiffre1d
                        nouvelle_fenetre.chiffre2.Text = chiffre2g
                    End If
                    nouvelle_fenetre.signe1.Text = ":"
                End If
                ' Row 2 is filled only when the left-hand neighbour matched. Example for operation
                ' 2: chiffre3d 2 with chiffre1g 4 shows 4 - 2.
                If trd2 = 1 Then
                    If operation = 1 Then
                        nouvelle_fenetre.chiffre3.Text = chiffre3d
                        nouvelle_fenetre.chiffre4.Text = chiffre1g
                        nouvelle_fenetre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouvelle_fenetre.chiffre3.Text = chiffre3d
                            nouvelle_fenetre.chiffre4.Text = chiffre1g
                        Else
                            nouvelle_fenetre.chiffre3.Text = chiffre1g
                            nouvelle_fenetre.chiffre4.Text = chiffre3d
                        End If
                        nouvelle_fenetre.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nouvelle_fenetre.chiffre3.Text = chiffre3d
                            nouvelle_fenetre.chiffre4.Text = chiffre1g
                        Else
                            nouvelle_fenetre.chiffre3.Text = chiffre1g
                            nouvelle_fenetre.chiffre4.Text = chiffre3d
                        End If
                        nouvelle_fenetre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouvelle_fenetre.chiffre3.Text = chiffre3d
                            nouvelle_fenetre.chiffre4.Text = chiffre1g
                        Else
                            nouvelle_fenetre.chiffre3.Text = chiffre1g
                            nouvelle_fenetre.chiffre4.Text = chiffre3d
                        End If
                        nouvelle_fenetre.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when the neighbour 53 pixels above matched, and it uses the
                ' same chiffre4b and chiffre1h pairing as attempt 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        nouvelle_fenetre.chiffre5.Text = chiffre4b
                        nouvelle_fenetre.chiffre6.Text = chiffre1h
                        nouvelle_fenetre.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            nouvelle_fenetre.chiffre5.Text = chiffre4b
                            nouvelle_fenetre.chiffre6.Text = chiffre1h
                        Else
                            nouvelle_fenetre.chiffre5.Text = chiffre1h
                            nouvelle_fenetre.chiffre6.Text = chiffre4b
                        End If
                        nouvelle_fenetre.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nouvelle_fenetre.chiffre5.Text = chiffre4b
                            nouvelle_fenetre.chiffre6.Text = chiffre1h
                        Else
                            nouvelle_fenetre.chiffre5.Text = chiffre1h
                            nouvelle_fenetre.chiffre6.Text = chiffre4b
                        End If
                        nouvelle_fenetre.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            nouvelle_fenetre.chiffre5.Text = chiffre4b
                            nouvelle_fenetre.chiffre6.Text = chiffre1h
                        Else
                            nouvelle_fenetre.chiffre5.Text = chiffre1h
                            nouvelle_fenetre.chiffre6.Text = chiffre4b
                        End If
                        nouvelle_fenetre.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and disabled exactly as in attempt 1, keyed on trd2 and
                ' trh2.
                If trd2 = 0 Then
                    nouvelle_fenetre.chiffre3.Text = "/"
                    nouvelle_fenetre.chiffre4.Text = "/"
                    nouvelle_fenetre.resultat2.Text = "/"
                    nouvelle_fenetre.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    nouvelle_fenetre.chiffre5.Text = "/"
                    nouvelle_fenetre.chiffre6.Text = "/"
                    nouvelle_fenetre.resultat3.Text = "/"
                    nouvelle_fenetre.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    nouvelle_fenetre.total.Text = "/"
                    nouvelle_fenetre.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    nouvelle_fenetre.m1.Text = nombrechiffre & " " & "x"
                    nouvelle_fenetre.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        nouvelle_fenetre.m3.Text = nombrechiffre & " " & "x"
                        nouvelle_fenetre.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        nouvelle_fenetre.m5.Text = nombrechiffre & " " & "x"
                        nouvelle_fenetre.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        ' Attempt 3 runs only when neither side snap found an anchor. The piece is placed directly
        ' under an anchor, 53 pixels lower at the same Left, tested on the anchor's b colour with
        ' couleur 1 or 4 accepted.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle25_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The vertical test subtracts the 53-pixel offset before applying
                                ' the 10-pixel tolerance. Example: an anchor at Top 200, Left 100
                                ' and a drop at Top 260, Left 95 gives 260-200-53=7 and 95-100=-5,
                                ' so the piece moves to Top 253, Left 100.
                                If triangle25_4.Top - ctrl.Top - 53 <= 10 And triangle25_4.Top - ctrl.Top - 53 >= -10 And triangle25_4.Left - ctrl.Left <= 10 And triangle25_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle25_4.Top = ctrl.Top + 53
                                        triangle25_4.Left = ctrl.Left
                                        triangle25_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle25_4.Top = triangle25_1.Top
                                        triangle25_4.Left = triangle25_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' The second neighbour for attempt 3 is a placed piece exactly 30 pixels left at the
            ' same Top, with d colour 3 or 4, and its number goes into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle25_4.Left - 30) = ctrl2.Left And triangle25_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle25_4.Top = triangle25_1.Top
                                            triangle25_4.Left = triangle25_1.Left
                                            triangle25_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The third neighbour for attempt 3 sits sideways, not above: exactly 30 pixels right
            ' at the same Top, with g colour 2 or 4, and its number goes into chiffre4g. Rows 2
            ' and 3 here therefore come from the left and right neighbours.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle25_4.Left + 30) = ctrl3.Left And triangle25_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle25_4.Top = triangle25_1.Top
                                            triangle25_4.Left = triangle25_1.Left
                                            triangle25_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' This is the last exact-overlap test. Passing it is what lets a successful attempt 3
            ' open its window.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_4.Top = ctrl4.Top And triangle25_4.Left = ctrl4.Left And ctrl4.Name <> "triangle25_4" Then
                                    triangle25_4.Enabled = True
                                    triangle25_4.Top = triangle25_1.Top
                                    triangle25_4.Left = triangle25_1.Left
                                    triangle25_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' The window for attempt 3 pairs chiffre2b with chiffre1h in row 1, chiffre3d with
            ' chiffre1g in row 2, and chiffre4g with chiffre1d in row 3, using the same operator
            ' rules as the other attempts.
            If trg3 = 1 Then
                Dim nouvelle_fenetre As New calculseul
                nouvelle_fenetre.Show()
                If operation = 1 Then
                    nouvelle_fenetre.chiffre1.Text = chiffre2b
                    nouvelle_fenetre.chiffre2.Text = chiffre1h
                    nouvelle_fenetre.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        nouvelle_fenetre.chiffre1.Text = chiffre2b
                        nouvelle_fenetre.chiffre2.Text = chiffre1h
                    Else
                        nouvelle_fenetre.chiffre1.Text = chiffre1h
                        nouvelle_fenetre.chiffre2.Text = chiffre2b
                    End If
                    nouvelle_fenetre.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouvelle_fenetre.chiffre1.Text = chiffre2b
                        nouvelle_fenetre.chiffre2.Text = chiffre1h
                    Else
                        nouvelle_fenetre.chiffre1.Text = chiffre1h
                        nouvelle_fenetre.chiffre2.Text = chiffre2b
                    End If
                    nouvelle_fenetre.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        nouvelle_fenetre.chiffre1.Text = chiffre2b
                        nouvelle_fenetre.chiffre2.Text = chiffre1h
                    Else
                        nouvelle_fenetre.chiffre1.Text = chiffre1h
                        nouvelle_fenetre.chiffre2.Text = chiffre2b
                    End If
                    nouvelle_fenetre.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        nouvelle_fenetre.chiffre3.Text = chiffre3d
                        nouvelle_fenetre.chiffre4.Text = chiffre1g
                        nouvelle_fenetre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouvelle_fenetre.chiffre3.Text = chiffre3d
                            nouvelle_fenetre.chiffre4.Text = chiffre1g
                        Else
                            nouvelle_fenetre.chiffre3.Text = chiffre1g
                            nouvelle_fenetre.chiffre4.Text = chiffre3d
                        End If
                        nouvelle_fenetre.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nouvelle_fenetre.chiffre3.Text = chiffre3d
                            nouvelle_fenetre.chiffre4.Text = chiffre1g
                        Else
                            nouvelle_fenetre.chiffre3.Text = chiffre1g
                            nouvelle_fenetre.chiffre4.Text = chiffre3d
                        End If
                        nouvelle_fenetre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouvelle_fenetre.chiffre3.Text = chiffre3d
                            nouvelle_fenetre.chiffre4.Text = chiffre1g
                        Else
                            nouvelle_fenetre.chiffre3.Text = chiffre1g
                            nouvelle_fenetre.chiffre4.Text = chiffre3d
                        End If
                        nouvelle_fenetre.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        nouvelle_fenetre.chiffre5.Text = chiffre4g
                        nouvelle_fenetre.chiffre6.Text = chiffre1d
                        nouvelle_fenetre.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            nouvelle_fenetre.chiffre5.Text = chiffre4g
                            nouvelle_fenetre.chiffre6.Text = chiffre1d
                        Else
                            nouvelle_fenetre.chiffre5.Text = chiffre1d
                            nouvelle_fenetre.chiffre6.Text = chiffre4g
                        End If
                        nouvelle_fenetre.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nouvelle_fenetre.chiffre5.Text = chiffre4g
                            nouvelle_fenetre.chiffre6.Text = chiffre1d
                        Else
                            nouvelle_fenetre.chiffre5.Text = chiffre1d
                            nouvelle_fenetre.chiffre6.Text = chiffre4g
                        End If
                        nouvelle_fenetre.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            nouvelle_fenetre.chiffre5.Text = chiffre4g
                            nouvelle_fenetre.chiffre6.Text = chiffre1d
                        Else
                            nouvelle_fenetre.chiffre5.Text = chiffre1d
                            nouvelle_fenetre.chiffre6.Text = chiffre4g
                        End If
                        nouvelle_fenetre.signe3.Text = ":"
                    End If
                End If
                ' Rows with no neighbour are blanked with "/" and disabled, keyed on trd3 and
                ' trh3. total is disabled only when both are missing.
                If trd3 = 0 Then
                    nouvelle_fenetre.chiffre3.Text = "/"
                    nouvelle_fenetre.chiffre4.Text = "/"
                    nouvelle_fenetre.resultat2.Text = "/"
                    nouvelle_fenetre.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    nouvelle_fenetre.chiffre5.Text = "/"
                    nouvelle_fenetre.chiffre6.Text = "/"
                    nouvelle_fenetre.resultat3.Text = "/"
                    nouvelle_fenetre.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    nouvelle_fenetre.total.Text = "/"
                    nouvelle_fenetre.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    nouvelle_fenetre.m1.Text = nombrechiffre & " " & "x"
                    nouvelle_fenetre.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        nouvelle_fenetre.m3.Text = nombrechiffre & " " & "x"
                        nouvelle_fenetre.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        nouvelle_fenetre.m5.Text = nombrechiffre & " " & "x"
                        nouvelle_fenetre.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        ' When no attempt found an anchor, the piece returns to triangle25_1's position. It was
        ' never disabled on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle25_4.Top = triangle25_1.Top
            triangle25_4.Left = triangle25_1.Left
        End If
        ' This is reached only when no check rejected the drop, because every rejection leaves
        ' with Exit Sub first. compteurtriangle therefore rises by one per accepted placement, and
        ' compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
