' Handles the mouse release on piece triangle21_3 inside Panel1. A release with button 2 swaps it
' for triangle21_4; any other button tries to snap it against a piece already fixed on the board.
' Three placement passes run in order: to the right of an anchor, to its left, then above it. A
' later pass runs only if the earlier ones found no anchor. Each pass reads colour codes through
' couleur_triangle and side numbers through chiffrage, both fed through shared fields, then
' rejects overlaps with odd-suffixed pieces. A placement that survives opens a calculseul window
' that pairs this piece's fixed side numbers with its neighbours' numbers, and raises the
' placement counter.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse-up over the piece. Its outcome depends on Panel1's current layout and on
    ''' shared fields of seul set elsewhere: operation, chiffremultiple, nombrechiffre and
    ''' compteurtriangle.
    ''' </summary>
    Private Sub triangle21_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_3.MouseUpEvent
        ' Button 2 hides this piece and shows triangle21_4 in front in its place. The handler leaves
        ' here, so the snap search below does not run.
        If e.button = 2 Then
            triangle21_3.Visible = False
            triangle21_4.Visible = True
            triangle21_4.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. A button value other than 1 or 2 still runs the
        ' snap search but leaves the flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The tr flags record the contacts each pass makes: trg for the anchor, trd for a side
        ' neighbour, trh for a neighbour below. The digit names the pass. They must start at 0
        ' because the later passes, the window setup and the final fallback all test them for 0.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed numbers on this piece's own sides: g for the left, d for the right,
        ' b for the bottom. In the calculation window, each one is paired with the number of
        ' whichever neighbour touches that side.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1b = 7

        ' Pass 1 looks for an anchor that has a free spot on its right. Only suffixes 2, 4 and 6
        ' in rows 1 to 61 are tried as anchors. Every name built here scans the whole of
        ' Panel1.Controls, so the pass makes 183 full scans.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                ' For example, a = 5 and b = 4 give "triangle5_4".
                triangle = "triangle" & a & "_" & b

                ' Each control's name is compared with the built name, so a name that no control
                ' carries simply produces no match.
                For Each ctrl In Panel1.Controls


                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, which is how placed pieces are marked, since
                        ' this handler disables the piece itself once it snaps. It must also lie
                        ' above socle1.Top - triangle1_1.Height; pieces lower down never serve as
                        ' anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle5_4" gives "coul5_4d". The trailing letter selects the side
                            ' whose colour is read.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur1 is set just before this call and couleur is tested just
                            ' after it, so the two shared fields carry the request and the answer.
                            ' The call must stay between them.
                            couleur_triangle()

                            ' The snap window is plus or minus 10 pixels on both axes around the
                            ' spot one 30-pixel step right of the anchor. Example: anchor at Left
                            ' 100, Top 200, release at Left 137, Top 195. Then 137 - 130 = 7 and
                            ' 195 - 200 = -5 are both inside, so the piece lands exactly at Left
                            ' 130, Top 200.
                            If triangle21_3.Top - ctrl.Top <= 10 And triangle21_3.Top - ctrl.Top >= -10 And triangle21_3.Left - (ctrl.Left + 30) <= 10 And triangle21_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' Colour 1 or 4 on the anchor's d side accepts the contact. Any
                                ' other code sends the piece back to triangle21_2's position and
                                ' ends the handler, so no window opens and the counter does not
                                ' move.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffrage is driven the same way, through chiffre, and
                                    ' leaves the d-side number in chiffred. It is copied into
                                    ' chiffre2d at once because the next chiffrage call reuses the
                                    ' shared field.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    triangle21_3.Top = ctrl.Top
                                    triangle21_3.Left = ctrl.Left + 30

                                    ' Disabling marks the piece as placed. The scan keeps going,
                                    ' so a later anchor whose right-hand spot also lies within 10
                                    ' pixels of the new position can move the piece again.
                                    triangle21_3.Enabled = False
                                    trg1 = 1
                                Else

                                    ' A rejected colour puts the piece back at triangle21_2's
                                    ' position. Leaving here also skips the counter update at the
                                    ' end.
                                    triangle21_3.Top = triangle21_2.Top
                                    triangle21_3.Left = triangle21_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The right-neighbour check runs only after a pass-1 snap. It uses exact coordinates,
        ' because the piece now sits on its anchor's 30-pixel grid: the neighbour must be one step
        ' right, at the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The neighbour's left side faces this piece's right side, so its
                                ' g colour is read.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle21_3.Left + 30 = ctrl2.Left And triangle21_3.Top = ctrl2.Top Then

                                    ' Colour 2 or 4 accepts the contact and keeps the neighbour's
                                    ' g number as chiffre3g. Any other code undoes the placement,
                                    ' including re-enabling the piece, and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle21_3.Top = triangle21_2.Top
                                        triangle21_3.Left = triangle21_2.Left
                                        triangle21_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The bottom-neighbour check needs a piece exactly 53 pixels lower at the same Left. Its h
        ' side must carry colour 3 or 4, and its number is kept as chiffre4h.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls


                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle21_3.Top + 53 = ctrl3.Top And triangle21_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else

                                        triangle21_3.Top = triangle21_2.Top
                                        triangle21_3.Left = triangle21_2.Left
                                        triangle21_3.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' Overlap guard: pieces with suffix 1, 3 or 5 form the other family. A disabled one at
        ' exactly this piece's position blocks the spot, and the piece returns to triangle21_2's
        ' position. The guard also runs when pass 1 found no anchor; the piece then sits where it
        ' was released and matches only on exact coordinates.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' The name test stops the piece from matching itself, since 21_3 has
                            ' an odd suffix and is disabled after a snap.
                            If triangle21_3.Top = ctrl4.Top And triangle21_3.Left = ctrl4.Left And ctrl4.Name <> "triangle21_3" Then
                                triangle21_3.Enabled = True


                                triangle21_3.Top = triangle21_2.Top
                                triangle21_3.Left = triangle21_2.Left
                                triangle21_3.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If


                Next
            Next
        Next

        ' A pass-1 placement that survived every check opens a new calculseul window. Timer2 is
        ' started and valide.Text set to "1" only on this successful path.
        If trg1 = 1 Then

            ' A fresh window is created for each successful placement, and it is reached only
            ' through the local montrig21.
            Dim montrig21 As New calculseul
            montrig21.Show()
            Timer2.Enabled = True
            valide.Text = "1"


            ' operation selects the sign: 1 for addition, 2 for subtraction, 3 for multiplication,
            ' 4 for division. The first row pairs the anchor's d number with this piece's left
            ' number, 2.
            If operation = 1 Then
                montrig21.chiffre1.Text = chiffre2d
                montrig21.chiffre2.Text = chiffre1g
                montrig21.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division, the larger number goes first. Example: chiffre2d =
                ' 9 shows 9 - 2, while chiffre2d = 1 shows 2 - 1.
                If chiffre2d > chiffre1g Then
                    montrig21.chiffre1.Text = chiffre2d
                    montrig21.chiffre2.Text = chiffre1g
                Else
                    montrig21.chiffre1.Text = chiffre1g
                    montrig21.chiffre2.Text = chiffre2d
                End If
                montrig21.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random. Rnd returns a value from 0 up to but not
                ' including 1, so Int(2 * Rnd() + 1) gives 1 or 2; the value 1 puts the
                ' neighbour's number first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    montrig21.chiffre1.Text = chiffre2d
                    montrig21.chiffre2.Text = chiffre1g
                Else
                    montrig21.chiffre1.Text = chiffre1g
                    montrig21.chiffre2.Text = chiffre2d
                End If
                montrig21.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    montrig21.chiffre1.Text = chiffre2d
                    montrig21.chiffre2.Text = chiffre1g
                Else
                    montrig21.chiffre1.Text = chiffre1g
                    montrig21.chiffre2.Text = chiffre2d
                End If
                montrig21.signe1.Text = ":"
            End If

            ' The second row appears only if a right neighbour matched. It pairs that neighbour's
            ' g number with this piece's right number, 5, under the same ordering rules as the
            ' first row.
            If trd1 = 1 Then


                If operation = 1 Then
                    montrig21.chiffre3.Text = chiffre3g
                    montrig21.chiffre4.Text = chiffre1d
                    montrig21.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        montrig21.chiffre3.Text = chiffre3g
                        montrig21.chiffre4.Text = chiffre1d
                    Else
                        montrig21.chiffre3.Text = chiffre1d
                        montrig21.chiffre4.Text = chiffre3g

                    End If
                    montrig21.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        montrig21.chiffre3.Text = chiffre3g
                        montrig21.chiffre4.Text = chiffre1d

                    Else
                        montrig21.chiffre3.Text = chiffre1d
                        montrig21.chiffre4.Text = chiffre3g

                    End If
                    montrig21.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        montrig21.chiffre3.Text = chiffre3g
                        montrig21.chiffre4.Text = chiffre1d
                    Else
                        montrig21.chiffre3.Text = chiffre1d
                        montrig21.chiffre4.Text = chiffre3g
                    End If
                    montrig21.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the bottom neighbour's h number with this piece's bottom number,
            ' 7.
            If trh1 = 1 Then


                If operation = 1 Then
                    montrig21.chiffre5.Text = chiffre4h
                    montrig21.chiffre6.Text = chiffre1b
                    montrig21.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        montrig21.chiffre5.Text = chiffre4h
                        montrig21.chiffre6.Text = chiffre1b
                    Else
                        montrig21.chiffre5.Text = chiffre1b
                        montrig21.chiffre6.Text = chiffre4h

                    End If
                    montrig21.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        montrig21.chiffre5.Text = chiffre4h
                        montrig21.chiffre6.Text = chiffre1b

                    Else
                        montrig21.chiffre5.Text = chiffre1b
                        montrig21.chiffre6.Text = chiffre4h

                    End If
                    montrig21.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        montrig21.chiffre5.Text = chiffre4h
                        montrig21.chiffre6.Text = chiffre1b

                    Else
                        montrig21.chiffre5.Text = chiffre1b
                        montrig21.chiffre6.Text = chiffre4h

                    End If
                    montrig21.signe3.Text = ":"
                End If
            End If

            ' A row without a neighbour is filled with "/" and its answer box is disabled, so
            ' nothing can be typed there.
            If trd1 = 0 Then
                montrig21.chiffre3.Text = "/"
                montrig21.chiffre4.Text = "/"
                montrig21.resultat2.Text = "/"
                montrig21.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                montrig21.chiffre5.Text = "/"
                montrig21.chiffre6.Text = "/"
                montrig21.resultat3.Text = "/"
                montrig21.resultat3.Enabled = False
            End If


            ' When only the first row is in use, the total box is disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                montrig21.total.Text = "/"
                montrig21.total.Enabled = False

            End If

            ' When chiffremultiple is 1, both operands of each used row get nombrechiffre followed
            ' by " x" as a prefix. Labels of unused rows are left unchanged.
            If chiffremultiple = 1 Then
                montrig21.m1.Text = nombrechiffre & " x"
                montrig21.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    montrig21.m3.Text = nombrechiffre & " x"
                    montrig21.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    montrig21.m5.Text = nombrechiffre & " x"
                    montrig21.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If


        ' Pass 2 runs only when pass 1 found no anchor. It attaches the piece to the left of an
        ' anchor and reads the anchor's g side, so the left and right roles of pass 1 are swapped
        ' throughout.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' The target is one step left of the anchor, at ctrl.Left - 30.
                                ' Example: anchor at Left 100, Top 200, release at Left 75, Top
                                ' 208. Then 75 - 70 = 5 and 208 - 200 = 8 are both within 10, so
                                ' the piece snaps to Left 70, Top 200.
                                If triangle21_3.Top - ctrl.Top <= 10 And triangle21_3.Top - ctrl.Top >= -10 And triangle21_3.Left - (ctrl.Left - 30) <= 10 And triangle21_3.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle21_3.Top = ctrl.Top
                                        triangle21_3.Left = ctrl.Left - 30
                                        triangle21_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this pass, recording that the
                                        ' piece went to the left of its anchor.
                                        gauche = 1
                                    Else
                                        triangle21_3.Top = triangle21_2.Top
                                        triangle21_3.Left = triangle21_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In pass 2 the side neighbour sits one step left, and its d side must be colour 1 or
            ' 4. Its number becomes chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_3.Left - 30 = ctrl2.Left And triangle21_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle21_3.Top = triangle21_2.Top
                                            triangle21_3.Left = triangle21_2.Left
                                            triangle21_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If


                        Next
                    Next
                Next
            End If

            ' This bottom-neighbour check matches pass 1's and feeds chiffre4h and trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g



                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle21_3.Top + 53 = ctrl3.Top And triangle21_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle21_3.Top = triangle21_2.Top
                                            triangle21_3.Left = triangle21_2.Left
                                            triangle21_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If


                        Next
                    Next
                Next
            End If

            ' The same overlap guard as in pass 1, applied to the pass-2 position or the raw
            ' release position.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i



                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle21_3.Top = ctrl4.Top And triangle21_3.Left = ctrl4.Left And ctrl4.Name <> "triangle21_3" Then
                                    triangle21_3.Enabled = True


                                    triangle21_3.Top = triangle21_2.Top
                                    triangle21_3.Left = triangle21_2.Left
                                    triangle21_3.Enabled = True
                                    Exit Sub


                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' The pass-2 window is built only if an anchor was found and no rejection ended the
            ' handler earlier.
            If trg2 = 1 Then


                Dim montrig22 As New calculseul
                montrig22.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' The first row pairs the anchor's g number with this piece's right number, 5,
                ' because the anchor touches that side.
                If operation = 1 Then

                    montrig22.chiffre1.Text = chiffre2g
                    montrig22.chiffre2.Text = chiffre1d
                    montrig22.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        montrig22.chiffre1.Text = chiffre2g
                        montrig22.chiffre2.Text = chiffre1d
                    Else
                        montrig22.chiffre1.Text = chiffre1d
                        montrig22.chiffre2.Text = chiffre2g
                    End If
                    montrig22.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        montrig22.chiffre1.Text = chiffre2g
                        montrig22.chiffre2.Text = chiffre1d
                    Else
                        montrig22.chiffre1.Text = chiffre1d
                        montrig22.chiffre2.Text = chiffre2g
                    End If
                    montrig22.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        montrig22.chiffre1.Text = chiffre2g
                        montrig22.chiffre2.Text = chiffre1d
                    Else
                        montrig22.chiffre1.Text = chiffre1d
                        montrig22.chiffre2.Text = chiffre2g
                    End If
                    montrig22.signe1.Text = ":"
                End If

                ' The side row pairs the left neighbour's d number with this piece's left number,
                ' 2.
                If trd2 = 1 Then

                    If operation = 1 Then
                        montrig22.chiffre3.Text = chiffre3d
                        montrig22.chiffre4.Text = chiffre1g
                        montrig22.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            montrig22.chiffre3.Text = chiffre3d
                            montrig22.chiffre4.Text = chiffre1g
                        Else
                            montrig22.chiffre3.Text = chiffre1g
                            montrig22.chiffre4.Text = chiffre3d

                        End If
                        montrig22.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            montrig22.chiffre3.Text = chiffre3d
                            montrig22.chiffre4.Text = chiffre1g

                        Else
                            montrig22.chiffre3.Text = chiffre1g
                            montrig22.chiffre4.Text = chiffre3d

                        End If
                        montrig22.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            montrig22.chiffre3.Text = chiffre3d
                            montrig22.chiffre4.Text = chiffre1g
                        Else
                            montrig22.chiffre3.Text = chiffre1g
                            montrig22.chiffre4.Text = chiffre3d
                        End If
                        montrig22.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then

                    If operation = 1 Then
                        montrig22.chiffre5.Text = chiffre4h
                        montrig22.chiffre6.Text = chiffre1b
                        montrig22.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            montrig22.chiffre5.Text = chiffre4h
                            montrig22.chiffre6.Text = chiffre1b
                        Else
                            montrig22.chiffre5.Text = chiffre1b
                            montrig22.chiffre6.Text = chiffre4h

                        End If
                        montrig22.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            montrig22.chiffre5.Text = chiffre4h
                            montrig22.chiffre6.Text = chiffre1b

                        Else
                            montrig22.chiffre5.Text = chiffre1b
                            montrig22.chiffre6.Text = chiffre4h

                        End If
                        montrig22.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            montrig22.chiffre5.Text = chiffre4h
                            montrig22.chiffre6.Text = chiffre1b

                        Else
                            montrig22.chiffre5.Text = chiffre1b
                            montrig22.chiffre6.Text = chiffre4h

                        End If
                        montrig22.signe3.Text = ":"
                    End If
                End If


                If trd2 = 0 Then
                    montrig22.chiffre3.Text = "/"
                    montrig22.chiffre4.Text = "/"
                    montrig22.resultat2.Text = "/"
                    montrig22.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    montrig22.chiffre5.Text = "/"
                    montrig22.chiffre6.Text = "/"
                    montrig22.resultat3.Text = "/"
                    montrig22.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    montrig22.total.Text = "/"
                    montrig22.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    montrig22.m1.Text = nombrechiffre & " x"
                    montrig22.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        montrig22.m3.Text = nombrechiffre & " x"
                        montrig22.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then


                        montrig22.m5.Text = nombrechiffre & " x"
                        montrig22.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Pass 3 runs only if neither side pass found an anchor. It places the piece on top of an
        ' anchor and reads the anchor's h side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' Top - ctrl.Top + 53 measures the gap to the spot 53 pixels above
                                ' the anchor. Example: anchor at Top 300, Left 100, release at Top
                                ' 250, Left 96. Then 250 - 300 + 53 = 3 and 96 - 100 = -4 are both
                                ' within 10, so the piece moves to Top 247, Left 100.
                                If triangle21_3.Top - ctrl.Top + 53 <= 10 And triangle21_3.Top - ctrl.Top + 53 >= -10 And triangle21_3.Left - ctrl.Left <= 10 And triangle21_3.Left - ctrl.Left >= -10 Then

                                    ' Colour 3 or 4 on the anchor's h side is accepted. The
                                    ' anchor's number is kept in chiffre2h and later paired with
                                    ' this piece's bottom number, 7.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh


                                        triangle21_3.Top = ctrl.Top - 53
                                        triangle21_3.Left = ctrl.Left

                                        triangle21_3.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle21_3.Top = triangle21_2.Top
                                        triangle21_3.Left = triangle21_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The left neighbour in pass 3 sits one step left at the same Top, and its d side must
            ' be colour 1 or 4.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2


                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_3.Left - 30 = ctrl2.Left And triangle21_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle21_3.Top = triangle21_2.Top
                                            triangle21_3.Left = triangle21_2.Left
                                            triangle21_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If


                        Next
                    Next
                Next
            End If


            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle21_3.Left + 30 = ctrl3.Left And triangle21_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle21_3.Top = triangle21_2.Top
                                            triangle21_3.Left = triangle21_2.Left
                                            triangle21_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If


                        Next
                    Next
                Next
            End If

            ' The same overlap guard again, run against the pass-3 position or the raw release
            ' position.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle21_3.Top = ctrl4.Top And triangle21_3.Left = ctrl4.Left And ctrl4.Name <> "triangle21_3" Then
                                    triangle21_3.Enabled = True
                                    triangle21_3.Top = triangle21_2.Top
                                    triangle21_3.Left = triangle21_2.Left
                                    triangle21_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If


                    Next
                Next
            Next


            ' The pass-3 window pairs the anchor's h number with 7 in the first row.
            If trg3 = 1 Then
                Dim montrig23 As New calculseul
                montrig23.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    montrig23.chiffre1.Text = chiffre2h
                    montrig23.chiffre2.Text = chiffre1b
                    montrig23.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        montrig23.chiffre1.Text = chiffre2h
                        montrig23.chiffre2.Text = chiffre1b
                    Else
                        montrig23.chiffre1.Text = chiffre1b
                        montrig23.chiffre2.Text = chiffre2h
                    End If
                    montrig23.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        montrig23.chiffre1.Text = chiffre2h
                        montrig23.chiffre2.Text = chiffre1b
                    Else
                        montrig23.chiffre1.Text = chiffre1b
                        montrig23.chiffre2.Text = chiffre2h
                    End If
                    montrig23.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        montrig23.chiffre1.Text = chiffre2h
                        montrig23.chiffre2.Text = chiffre1b
                    Else
                        montrig23.chiffre1.Text = chiffre1b
                        montrig23.chiffre2.Text = chiffre2h
                    End If
                    montrig23.signe1.Text = ":"
                End If

                ' The side row pairs chiffre3d with this piece's left number, 2.
                If trd3 = 1 Then
                    If operation = 1 Then
                        montrig23.chiffre3.Text = chiffre3d
                        montrig23.chiffre4.Text = chiffre1g
                        montrig23.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            montrig23.chiffre3.Text = chiffre3d
                            montrig23.chiffre4.Text = chiffre1g
                        Else
                            montrig23.chiffre3.Text = chiffre1g
                            montrig23.chiffre4.Text = chiffre3d
                        End If
                        montrig23.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            montrig23.chiffre3.Text = chiffre3d
                            montrig23.chiffre4.Text = chiffre1g
                        Else
                            montrig23.chiffre3.Text = chiffre1g
                            montrig23.chiffre4.Text = chiffre3d
                        End If
                        montrig23.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            montrig23.chiffre3.Text = chiffre3d
                            montrig23.chiffre4.Text = chiffre1g
                        Else
                            montrig23.chiffre3.Text = chiffre1g
                            montrig23.chiffre4.Text = chiffre3d
                        End If
                        montrig23.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then


                    If operation = 1 Then
                        montrig23.chiffre5.Text = chiffre4h
                        montrig23.chiffre6.Text = chiffre1b
                        montrig23.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            montrig23.chiffre5.Text = chiffre4h
                            montrig23.chiffre6.Text = chiffre1b
                        Else
                            montrig23.chiffre5.Text = chiffre1b
                            montrig23.chiffre6.Text = chiffre4h

                        End If
                        montrig23.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            montrig23.chiffre5.Text = chiffre4h
                            montrig23.chiffre6.Text = chiffre1b
                        Else
                            montrig23.chiffre5.Text = chiffre1b
                            montrig23.chiffre6.Text = chiffre4h
                        End If
                        montrig23.signe3.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre4h > chiffre1b Then
                            montrig23.chiffre5.Text = chiffre4h
                            montrig23.chiffre6.Text = chiffre1b
                        Else
                            montrig23.chiffre5.Text = chiffre1b
                            montrig23.chiffre6.Text = chiffre4h

                        End If
                        montrig23.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    montrig23.chiffre3.Text = "/"
                    montrig23.chiffre4.Text = "/"
                    montrig23.resultat2.Text = "/"
                    montrig23.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    montrig23.chiffre5.Text = "/"
                    montrig23.chiffre6.Text = "/"
                    montrig23.resultat3.Text = "/"
                    montrig23.resultat3.Enabled = False
                End If


                If trd3 = 0 And trh3 = 0 Then
                    montrig23.total.Text = "/"
                    montrig23.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    montrig23.m1.Text = nombrechiffre & " x"
                    montrig23.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        montrig23.m3.Text = nombrechiffre & " x"
                        montrig23.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        montrig23.m5.Text = nombrechiffre & " x"
                        montrig23.m6.Text = nombrechiffre & " x"

                    End If
                End If


            End If
        End If
        ' Any pass that snapped counts as one placement. compteur displays the running total kept
        ' in compteurtriangle.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' If no pass found an anchor, the piece returns to triangle21_2's position. Rejections
        ' earlier in the handler have already done this and left.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle21_3.Top = triangle21_2.Top
            triangle21_3.Left = triangle21_2.Left
        End If
    End Sub

End Class
