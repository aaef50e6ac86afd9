' Decides where tile triangle31_5 lands when the mouse is released over Panel1, and turns each
' accepted landing into an arithmetic exercise. It finds placed tiles by building names and
' scanning Panel1.Controls. It tries three placements in a fixed order: 30 pixels right of a
' neighbour, 30 pixels left of one, and 53 pixels above one. Each touching edge is checked by
' setting couleur1 before calling couleur_triangle and then testing couleur; its number is fetched
' by setting chiffre before calling chiffrage. The trg, trd and trh flags record which edges
' matched and decide which rows a new calculseul window fills, while any clash or occupied spot
' sends the tile back to triangle31_2's position and ends the handler.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Handles the release of tile triangle31_5. A right click swaps it for triangle31_6. Any other
    ''' release then tries to snap the tile to a placed neighbour in one of three ways, rejects
    ''' colour clashes and occupied spots, opens a calculseul window with the sums for each matched
    ''' edge, and counts the tile.
    ''' </summary>
    Private Sub triangle31_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_5.MouseUpEvent
        ' Button 2 is the right button in the ActiveX mouse convention. This tile is hidden and
        ' triangle31_6 is shown on top in its place, and the rest of the method does not run on
        ' triangle31_5.
        If e.button = 2 Then
            triangle31_5.Visible = False
            triangle31_6.Visible = True
            triangle31_6.BringToFront()
            ' Leaving here skips the flag resets below, so the trg/trd/trh values from the
            ' previous release stay as they were.
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown. A release with any button other than 1 or 2 still runs
        ' all the placement logic below, with _mouseDown left unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release so that an earlier drop's matches cannot
        ' leak into this one. The digit selects the placement attempt; trg marks the snap itself,
        ' and trd and trh mark the extra edges found after it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own three edge numbers, fixed for triangle31_5. chiffre1g is
        ' paired with a neighbour read with suffix d, chiffre1d with one read with suffix g, and
        ' chiffre1b with one read with suffix h.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1b = 2
        ' This is the first attempt. It scans names triangle1_2 to triangle61_6 with even suffixes
        ' only, which is 183 names, and each name costs a full pass over Panel1.Controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must already be placed (disabled), and its top must be more
                        ' than one tile height above socle1's top, with triangle1_1.Height used as
                        ' that height; tiles still on the base are ignored.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_4 gives coul12_4d; the length 12 reaches past the end of
                            ' any suffix. couleur1 must be set before couleur_triangle runs,
                            ' because couleur is tested right after.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop must be within 10 pixels, on both axes, of the spot 30
                            ' pixels right of the candidate. Example: a candidate at Top 104, Left
                            ' 210 and a release at Top 110, Left 245 give differences 6 and 5, so
                            ' the tile snaps to Top 104, Left 240.
                            If triangle31_5.Top - ctrl.Top <= 10 And triangle31_5.Top - ctrl.Top >= -10 And triangle31_5.Left - (ctrl.Left + 30) <= 10 And triangle31_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 3 or 4 lets the tile join on this side. Any other
                                ' value rejects the whole drop at once, even if another candidate
                                ' later in the scan would have matched.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre must be set before chiffrage runs. chiffred is read
                                    ' straight after the call and kept in chiffre2d for row one of
                                    ' the window.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle31_5.Top = ctrl.Top
                                    triangle31_5.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the same
                                    ' state the scans look for on other tiles. trg1 = 1 then gates
                                    ' the two follow-up passes, the window and the counter.
                                    triangle31_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour clash the tile goes back to triangle31_2's
                                    ' position and the handler ends, so no window opens and
                                    ' compteurtriangle is not bumped.
                                    triangle31_5.Top = triangle31_2.Top
                                    triangle31_5.Left = triangle31_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This follow-up looks for a placed tile exactly 30 pixels to the right of the snapped
        ' position. Unlike the first scan, it applies no 10-pixel tolerance and no socle1 filter.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right-hand neighbour is read with suffix g and must have
                                ' couleur 1 or 4; its number becomes chiffre3g and trd1 records
                                ' the match.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle31_5.Left + 30 = ctrl2.Left And triangle31_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' By this point the snap has already disabled the tile, so
                                        ' Enabled is set back to True before the tile is returned,
                                        ' which lets it be dragged again.
                                        triangle31_5.Top = triangle31_2.Top
                                        triangle31_5.Left = triangle31_2.Left
                                        triangle31_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The last follow-up needs a placed tile exactly 53 pixels below at the same Left. For
        ' example, a tile snapped to Top 104 needs the neighbour at Top 157. It is read with
        ' suffix h and needs couleur 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle31_5.Top + 53 = ctrl3.Top And triangle31_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' As with the other follow-up clashes, the earlier snap is
                                        ' undone and the tile is enabled again.
                                        triangle31_5.Top = triangle31_2.Top
                                        triangle31_5.Left = triangle31_2.Left
                                        triangle31_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This occupancy check covers odd suffixes 1, 3 and 5. If any disabled tile other than
        ' triangle31_5 sits at exactly the same Top and Left, the spot is taken and the tile is
        ' sent back. The check also runs when no snap happened; the tile is then still at the raw
        ' drop point, so only a pixel-exact overlap rejects it.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the tile from finding itself, since triangle31_5
                            ' has an odd suffix and is disabled after a snap.
                            If triangle31_5.Top = ctrl4.Top And triangle31_5.Left = ctrl4.Left And ctrl4.Name <> "triangle31_5" Then
                                triangle31_5.Enabled = True
                                triangle31_5.Top = triangle31_2.Top
                                triangle31_5.Left = triangle31_2.Left
                                triangle31_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Row one always exists when trg1 = 1. Rows two and three depend on trd1 and trh1.
        If trg1 = 1 Then
            ' A fresh calculseul is created for each accepted drop and opened with Show rather
            ' than ShowDialog, so this handler fills its fields after it appears and then returns.
            Dim fenetre As calculseul = New calculseul
            fenetre.Show()
            ' operation picks the sign and the order. For + the neighbour's number comes first;
            ' for - and : the larger number is put first.
            If operation = 1 Then
                fenetre.chiffre1.Text = chiffre2d
                fenetre.chiffre2.Text = chiffre1g
                fenetre.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' When the two numbers are equal, the Else branch puts the tile's own number
                ' first. With chiffre1g fixed at 2, chiffre2d 5 gives 5 - 2, while chiffre2d 1
                ' gives 2 - 1.
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd is in [0, 1), so Int(2 * Rnd() + 1)
                ' is 1 or 2 with about even odds, and it decides which factor is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule. For example, chiffre2d 6 against
                ' chiffre1g 2 reads 6 : 2.
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = ":"
            End If
            ' Row two pairs the right-hand neighbour's chiffre3g with chiffre1d, using the same
            ' ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetre.chiffre3.Text = chiffre3g
                    fenetre.chiffre4.Text = chiffre1d
                    fenetre.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' chiffre1d is fixed at 8. A neighbour number of 3 therefore reads 8 - 3, and
                    ' only a number above 8 would come first.
                    If chiffre3g > chiffre1d Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = ":"
                End If
            End If

            ' Row three pairs the lower neighbour's chiffre4h with chiffre1b, which is 2. A lower
            ' number of 7 under operation 2 reads 7 - 2.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetre.chiffre5.Text = chiffre4h
                    fenetre.chiffre6.Text = chiffre1b
                    fenetre.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in its numbers and result, and its result box is
            ' disabled so it cannot be filled in.
            If trd1 = 0 Then
                fenetre.chiffre3.Text = "/"
                fenetre.chiffre4.Text = "/"
                fenetre.resultat2.Text = "/"
                fenetre.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fenetre.chiffre5.Text = "/"
                fenetre.chiffre6.Text = "/"
                fenetre.resultat3.Text = "/"
                fenetre.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, which leaves row
            ' one on its own.
            If trd1 = 0 And trh1 = 0 Then
                fenetre.total.Text = "/"
                fenetre.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown number gets the label nombrechiffre followed
            ' by " x"; for example, nombrechiffre 3 gives "3 x". Row one is always labelled, and
            ' rows two and three only when they are present.
            If chiffremultiple = 1 Then
                fenetre.m1.Text = nombrechiffre & " x"
                fenetre.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fenetre.m3.Text = nombrechiffre & " x"
                    fenetre.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fenetre.m5.Text = nombrechiffre & " x"
                    fenetre.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' The second attempt runs only when the first did not snap. It uses the same scan, but the
        ' target spot is 30 pixels to the left of a candidate, which is read with suffix g and
        ' needs couleur 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a candidate at Top 104, Left 240 and a release at Top
                                ' 100, Left 213 give differences -4 and 3, so the tile snaps to
                                ' Top 104, Left 210.
                                If triangle31_5.Top - ctrl.Top <= 10 And triangle31_5.Top - ctrl.Top >= -10 And triangle31_5.Left - (ctrl.Left - 30) <= 10 And triangle31_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle31_5.Top = ctrl.Top
                                        triangle31_5.Left = ctrl.Left - 30
                                        triangle31_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' As in the first attempt, a clash at the snap step only
                                        ' moves the tile back and ends the handler.
                                        triangle31_5.Top = triangle31_2.Top
                                        triangle31_5.Left = triangle31_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This follow-up looks for a placed tile exactly 30 pixels to the left, read with
            ' suffix d with couleur 3 or 4; its number is kept in chiffre3d and trd2 records it.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle31_5.Left - 30 = ctrl2.Left And triangle31_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle31_5.Top = triangle31_2.Top
                                            triangle31_5.Left = triangle31_2.Left
                                            triangle31_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour test is the same 53-pixel check as in the first attempt. It
            ' reuses chiffre4h, and trh2 records the match.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle31_5.Top + 53 = ctrl3.Top And triangle31_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle31_5.Top = triangle31_2.Top
                                            triangle31_5.Left = triangle31_2.Left
                                            triangle31_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupancy check is repeated because this attempt may have moved the tile after
            ' the first check ran.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_5.Top = ctrl4.Top And triangle31_5.Left = ctrl4.Left And ctrl4.Name <> "triangle31_5" Then
                                    triangle31_5.Enabled = True
                                    triangle31_5.Top = triangle31_2.Top
                                    triangle31_5.Left = triangle31_2.Left
                                    triangle31_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This window repeats the first one's layout with the pairs chiffre2g/chiffre1d,
            ' chiffre3d/chiffre1g and chiffre4h/chiffre1b.
            If trg2 = 1 Then
                Dim fenetre2 As calculseul = New calculseul
                fenetre2.Show()
                If operation = 1 Then
                    fenetre2.chiffre1.Text = chiffre2g
                    fenetre2.chiffre2.Text = chiffre1d
                    fenetre2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre1d fixed at 8, chiffre2g 4 under operation 2 reads 8 - 4.
                    If chiffre2g > chiffre1d Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        fenetre2.chiffre3.Text = chiffre3d
                        fenetre2.chiffre4.Text = chiffre1g
                        fenetre2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Here chiffre3d is compared against chiffre1g, which is 2. A neighbour
                        ' number of 9 under operation 2 reads 9 - 2.
                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        fenetre2.chiffre5.Text = chiffre4h
                        fenetre2.chiffre6.Text = chiffre1b
                        fenetre2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetre2.chiffre5.Text = chiffre4h
                            fenetre2.chiffre6.Text = chiffre1b
                        Else
                            fenetre2.chiffre5.Text = chiffre1b
                            fenetre2.chiffre6.Text = chiffre4h
                        End If
                        fenetre2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre2.chiffre5.Text = chiffre4h
                            fenetre2.chiffre6.Text = chiffre1b
                        Else
                            fenetre2.chiffre5.Text = chiffre1b
                            fenetre2.chiffre6.Text = chiffre4h
                        End If
                        fenetre2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            fenetre2.chiffre5.Text = chiffre4h
                            fenetre2.chiffre6.Text = chiffre1b
                        Else
                            fenetre2.chiffre5.Text = chiffre1b
                            fenetre2.chiffre6.Text = chiffre4h
                        End If
                        fenetre2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows get the same "/" placeholders and disabled result boxes as in the
                ' first window.
                If trd2 = 0 Then
                    fenetre2.chiffre3.Text = "/"
                    fenetre2.chiffre4.Text = "/"
                    fenetre2.resultat2.Text = "/"
                    fenetre2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fenetre2.chiffre5.Text = "/"
                    fenetre2.chiffre6.Text = "/"
                    fenetre2.resultat3.Text = "/"
                    fenetre2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fenetre2.total.Text = "/"
                    fenetre2.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule: row one always, and the other rows
                ' only when their flag is set.
                If chiffremultiple = 1 Then
                    fenetre2.m1.Text = nombrechiffre & " x"
                    fenetre2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenetre2.m3.Text = nombrechiffre & " x"
                        fenetre2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fenetre2.m5.Text = nombrechiffre & " x"
                        fenetre2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The third attempt runs only when neither sideways snap happened. The target spot is 53
        ' pixels above a candidate, which is read with suffix h and needs couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top - ctrl.Top + 53 measures the distance from the spot at
                                ' ctrl.Top - 53. For a candidate at Top 157, a release at Top 108
                                ' gives 108 - 157 + 53 = 4, which is within range, so the tile
                                ' snaps to Top 104.
                                If triangle31_5.Top - ctrl.Top + 53 <= 10 And triangle31_5.Top - ctrl.Top + 53 >= -10 And triangle31_5.Left - ctrl.Left <= 10 And triangle31_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle31_5.Top = ctrl.Top - 53
                                        triangle31_5.Left = ctrl.Left
                                        triangle31_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle31_5.Top = triangle31_2.Top
                                        triangle31_5.Left = triangle31_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This follow-up looks for a placed tile exactly 30 pixels to the left, read with
            ' suffix d and needing couleur 3 or 4; its number goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle31_5.Left - 30 = ctrl2.Left And triangle31_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle31_5.Top = triangle31_2.Top
                                            triangle31_5.Left = triangle31_2.Left
                                            triangle31_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This follow-up looks for a placed tile exactly 30 pixels to the right, read with
            ' suffix g and needing couleur 1 or 4. On a clash the tile is re-enabled and sent
            ' back.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle31_5.Left + 30 = ctrl3.Left And triangle31_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle31_5.Top = triangle31_2.Top
                                            triangle31_5.Left = triangle31_2.Left
                                            triangle31_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupancy check runs again for the position the third snap produced.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_5.Top = ctrl4.Top And triangle31_5.Left = ctrl4.Left And ctrl4.Name <> "triangle31_5" Then
                                    triangle31_5.Enabled = True
                                    triangle31_5.Top = triangle31_2.Top
                                    triangle31_5.Left = triangle31_2.Left
                                    triangle31_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the upper neighbour's chiffre2h with chiffre1b, and row two pairs
            ' chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim fenetre3 As calculseul = New calculseul
                fenetre3.Show()
                If operation = 1 Then
                    fenetre3.chiffre1.Text = chiffre2h
                    fenetre3.chiffre2.Text = chiffre1b
                    fenetre3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre1b at 2, chiffre2h 6 under operation 2 reads 6 - 2, and a tie at
                    ' 2 puts chiffre1b first.
                    If chiffre2h > chiffre1b Then
                        fenetre3.chiffre1.Text = chiffre2h
                        fenetre3.chiffre2.Text = chiffre1b
                    Else
                        fenetre3.chiffre1.Text = chiffre1b
                        fenetre3.chiffre2.Text = chiffre2h
                    End If
                    fenetre3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre3.chiffre1.Text = chiffre2h
                        fenetre3.chiffre2.Text = chiffre1b
                    Else
                        fenetre3.chiffre1.Text = chiffre1b
                        fenetre3.chiffre2.Text = chiffre2h
                    End If
                    fenetre3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        fenetre3.chiffre1.Text = chiffre2h
                        fenetre3.chiffre2.Text = chiffre1b
                    Else
                        fenetre3.chiffre1.Text = chiffre1b
                        fenetre3.chiffre2.Text = chiffre2h
                    End If
                    fenetre3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        fenetre3.chiffre3.Text = chiffre3d
                        fenetre3.chiffre4.Text = chiffre1g
                        fenetre3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Row two uses the same ordering rules. A chiffre3d of 1 against chiffre1g
                        ' 2 under division reads 2 : 1.
                        If chiffre3d > chiffre1g Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        fenetre3.chiffre5.Text = chiffre4h
                        fenetre3.chiffre6.Text = chiffre1b
                        fenetre3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetre3.chiffre5.Text = chiffre4h
                            fenetre3.chiffre6.Text = chiffre1b
                        Else
                            fenetre3.chiffre5.Text = chiffre1b
                            fenetre3.chiffre6.Text = chiffre4h
                        End If
                        fenetre3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre3.chiffre5.Text = chiffre4h
                            fenetre3.chiffre6.Text = chiffre1b
                        Else
                            fenetre3.chiffre5.Text = chiffre1b
                            fenetre3.chiffre6.Text = chiffre4h
                        End If
                        fenetre3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            fenetre3.chiffre5.Text = chiffre4h
                            fenetre3.chiffre6.Text = chiffre1b
                        Else
                            fenetre3.chiffre5.Text = chiffre1b
                            fenetre3.chiffre6.Text = chiffre4h
                        End If
                        fenetre3.signe3.Text = ":"
                    End If
                End If
                ' Rows without a matched neighbour show "/" and have their result box disabled, as
                ' in the other two windows.
                If trd3 = 0 Then
                    fenetre3.chiffre3.Text = "/"
                    fenetre3.chiffre4.Text = "/"
                    fenetre3.resultat2.Text = "/"
                    fenetre3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fenetre3.chiffre5.Text = "/"
                    fenetre3.chiffre6.Text = "/"
                    fenetre3.resultat3.Text = "/"
                    fenetre3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fenetre3.total.Text = "/"
                    fenetre3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    fenetre3.m1.Text = nombrechiffre & " x"
                    fenetre3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenetre3.m3.Text = nombrechiffre & " x"
                        fenetre3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fenetre3.m5.Text = nombrechiffre & " x"
                        fenetre3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Every rejection path has already left through Exit Sub, so this counts only accepted
        ' placements. Each one adds one to compteurtriangle, which compteur then displays.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' When no attempt snapped, for example because the tile was dropped more than 10 pixels
        ' from every spot, it goes back to triangle31_2's position and stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle31_5.Top = triangle31_2.Top
            triangle31_5.Left = triangle31_2.Left
        End If

    End Sub
End Class
