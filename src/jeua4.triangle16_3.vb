' Handles the mouse release on the tile triangle16_3 inside the jeua4 form. It tries to snap the
' tile against a tile already placed in Panel1, checks the colour of each side that then meets
' another placed tile, and either keeps the tile there or sends it back to the position of
' triangle16_2. Neighbours are found by building control names such as "triangle7_4" and matching
' them against Panel1.Controls. Each side's colour and number come from couleur_triangle and
' chiffrage, which are called after the form-level strings couleur1 or chiffre are set; their
' results are read from couleur, chiffred, chiffreg or chiffreh. A kept placement opens a
' calculseul window with up to three arithmetic rows built from the matched numbers and the
' form-level operation mode, and raises the counter shown in compteur.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Three placements are tried in a fixed order. The tile is first tried to the right of a
    ''' neighbour (trg1), then to its left (trg2) only when the first found nothing, then above it
    ''' (trg3) only when both found nothing, so a tile near two neighbours snaps to the first one
    ''' found. A rejected colour or an occupied spot leaves by Exit Sub, which skips both the window
    ''' and the counter.
    ''' </summary>
    Private Sub triangle16_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_3.MouseUpEvent

        ' The right button hides this tile and shows triangle16_4 in its place. The placement checks
        ' below do not run for triangle16_3.
        If e.button = 2 Then
            triangle16_3.Visible = False
            triangle16_4.Visible = True
            ' BringToFront keeps the swapped-in triangle16_4 drawn above any overlapping controls
            ' in the panel.
            triangle16_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only the left button clears _mouseDown, but a release of any button other than the
            ' right one still runs the placement checks below.
            _mouseDown = False
        End If
        ' All nine flags start at zero on every release, so the result of an earlier drop does not
        ' carry over into this one.
        trg1 = 0 'vérif placement triangle autour triangle 16
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are fixed numbers for this tile's own sides. chiffre1g is paired with a
        ' neighbour's d-side number when the tile sits to its right, chiffre1d with a g-side
        ' number when it sits to the left, and chiffre1b with an h-side number when another tile
        ' lies 53 pixels below.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1b = 8

        ' There are 61 values of a with three names each, 183 candidate names in all. Every name
        ' triggers a full scan of Panel1.Controls, so the cost grows with both the name range and
        ' the size of the panel.
        For a = 1 To 61
            ' b takes only 2, 4 and 6. Names ending in 1, 3 and 5 are checked only by the overlap
            ' loop further down.
            For b = 2 To 6 Step 2 'ligne impaire
                ' Example: a = 7 and b = 4 give "triangle7_4".
                triangle = "triangle" & a & "_" & b
                ' A control is found by its Name alone. A name missing from the panel simply
                ' produces no match.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled marks a tile that is already placed. The Top test keeps only
                        ' tiles whose top lies more than triangle1_1.Height above socle1: with
                        ' socle1.Top at 600 and a height of 53, ctrl.Top must be less than 547.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'vérifie si triangle présent : proche du joueur et si triangle non placé : disabled

                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle7_4" yields "coul7_4d". The length 12 only caps how much of
                            ' the suffix is taken.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 has to be set
                            ' first.
                            couleur_triangle()
                            ' The snap window is ±10 pixels around the spot 30 pixels right of the
                            ' neighbour. With the neighbour at Top 200 and Left 120, the target is
                            ' Left 150. A tile at Top 203 and Left 145 differs by 3 and -5, so it
                            ' is caught.
                            If triangle16_3.Top - ctrl.Top <= 10 And triangle16_3.Top - ctrl.Top >= -10 And triangle16_3.Left - (ctrl.Left + 30) <= 10 And triangle16_3.Left - (ctrl.Left + 30) >= -10 Then 'si l'objet est présent, vérifie la couleur et place l'objet
                                ' Only colour codes 1 and 4 pass on the neighbour's d side. Code 4
                                ' passes on every side in this handler.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre is set to the same name as couleur1 before chiffrage
                                    ' runs. For a d side, the result is then read from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre2d keeps the neighbour's number for the first row of
                                    ' the calculation window, opposite chiffre1g.
                                    chiffre2d = chiffred
                                    ' The tile is moved exactly onto the target. That is why the
                                    ' later contact checks can use exact equality instead of a
                                    ' tolerance.
                                    triangle16_3.Top = ctrl.Top
                                    triangle16_3.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the same
                                    ' state the loops use to recognise other placed tiles.
                                    triangle16_3.Enabled = False
                                    ' trg1 gates both contact checks below, the window, and
                                    ' whether the left and above placements are tried at all.
                                    trg1 = 1
                                Else

                                    ' A wrong colour sends the tile back to the position of
                                    ' triangle16_2 and ends the handler, so no other placement is
                                    ' tried.
                                    triangle16_3.Top = triangle16_2.Top
                                    triangle16_3.Left = triangle16_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' First extra contact: after snapping, a placed tile exactly 30 pixels to the right at the
        ' same Top must show colour 2 or 4 on its g side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2 'ligne impaire
                    ' Unlike the snap loop, this loop has no Top filter against socle1.
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Only disabled tiles, that is placed ones, count as contacts.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Only an exact match counts. For example, a tile at Left 150 and
                                ' Top 200 needs the other tile at Left 180 and Top 200.
                                If triangle16_3.Left + 30 = ctrl2.Left And triangle16_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second row of the window, paired
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else

                                        ' Unlike the snap rejection, this path re-enables the tile
                                        ' before returning it to the spot of triangle16_2. That
                                        ' undoes the Enabled = False set when the tile snapped.
                                        triangle16_3.Top = triangle16_2.Top
                                        triangle16_3.Left = triangle16_2.Left
                                        triangle16_3.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' Second extra contact: a placed tile exactly 53 pixels lower at the same Left must show 3
        ' or 4 on its h side. Its number fills the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2 'ligne impaire
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' Example: the tile at Top 200 and Left 150 matches a placed tile
                                ' at Top 253 and Left 150.
                                If triangle16_3.Top + 53 = ctrl3.Top And triangle16_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' All three placements share chiffre4h for the third row,
                                        ' paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else

                                        triangle16_3.Top = triangle16_2.Top
                                        triangle16_3.Left = triangle16_2.Left
                                        triangle16_3.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If


        ' The overlap check walks the names ending in 1, 3 and 5, which include triangle16_3
        ' itself. The name test keeps the tile from matching its own position.
        For h = 1 To 61 'Boucle les objet de façon verticale puis horizontale par le comtrol name
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' Another placed tile at exactly the same Top and Left means the snap
                            ' landed on an occupied spot. The tile is then returned, and the
                            ' handler ends before any window opens or the counter moves.
                            If triangle16_3.Top = ctrl4.Top And triangle16_3.Left = ctrl4.Left And ctrl4.Name <> "triangle16_3" Then

                                ' Enabled goes back to True so the returned tile is not left
                                ' marked as placed.
                                triangle16_3.Enabled = True
                                triangle16_3.Top = triangle16_2.Top
                                triangle16_3.Left = triangle16_2.Left
                                triangle16_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This point is reached only when the snap and all contact and overlap checks passed. A
        ' new calculseul window is created for each accepted drop.
        If trg1 = 1 Then
            ' The window is shown with Show, which does not block, so the handler keeps filling
            ' its fields after it appears.
            Dim fenetre As New calculseul
            fenetre.Show()

            ' operation picks the row's sign. Mode 1 gives "+" with the neighbour's number first,
            ' modes 2 ("-") and 4 (":") put the larger number first, and mode 3 gives "x" in
            ' random order. Any other value leaves the first row's fields untouched.
            If operation = 1 Then
                fenetre.chiffre1.Text = chiffre2d
                fenetre.chiffre2.Text = chiffre1g
                fenetre.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d at 3 against chiffre1g at 5 shows "5 - 3". On a tie,
                ' chiffre1g goes first.
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3), and Int gives 1 or 2 with about equal odds.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                ' "x" is only the sign text. The two operands were already ordered by mul above.
                fenetre.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                ' For ":" the larger value goes first, the same as for "-".
                fenetre.signe1.Text = ":"
            End If

            ' The second row is filled only when the right-side contact was found. Otherwise it is
            ' blanked below.
            If trd1 = 1 Then
                If operation = 1 Then
                    ' The sign rules are the same as for the first row, with chiffre3g against
                    ' chiffre1d.
                    fenetre.chiffre3.Text = chiffre3g
                    fenetre.chiffre4.Text = chiffre1d
                    fenetre.signe2.Text = "+"
                ElseIf operation = 2 Then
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
            ' The third row uses chiffre4h against chiffre1b under the same rules.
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
            ' An unused row shows "/" in every field, and its result box is disabled so input is
            ' taken only on the rows in use.
            If trd1 = 0 Then
                fenetre.chiffre3.Text = "/"
                fenetre.chiffre4.Text = "/"
                fenetre.resultat2.Text = "/"
                fenetre.resultat2.Enabled = False
            End If
            ' The third row is blanked by trh1 in the same way.
            If trh1 = 0 Then
                fenetre.chiffre5.Text = "/"
                fenetre.chiffre6.Text = "/"
                fenetre.resultat3.Text = "/"
                fenetre.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, so a one-row
            ' calculation gets no total.
            If trd1 = 0 And trh1 = 0 Then
                fenetre.total.Text = "/"
                fenetre.total.Enabled = False
            End If

            ' With chiffremultiple at 1, each number in use gets a multiplier label; nombrechiffre
            ' at 3 shows "3 x". Blanked rows keep their m labels unchanged.
            If chiffremultiple = 1 Then
                ' m1 and m2 label the first row's two numbers and are set whenever chiffremultiple
                ' is 1.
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

        ' The left placement is tried only when the right placement found nothing. The tile goes
        ' 30 pixels to the left of a placed neighbour, whose g side must show 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2 'ligne impaire
                    ' The same 183 names as in the first scan are walked again, this time with a
                    ' different target offset.
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'vérifie si triangle présent : proche du joueur et si triangle non placé : disabled

                                ' Example: "triangle7_4" gives "coul7_4g" here.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is ctrl.Left - 30. A neighbour at Left 120 puts the
                                ' target at 90, which accepts a tile Left from 80 to 100 with a
                                ' Top within 10 of the neighbour.
                                If triangle16_3.Top - ctrl.Top <= 10 And triangle16_3.Top - ctrl.Top >= -10 And triangle16_3.Left - (ctrl.Left - 30) <= 10 And triangle16_3.Left - (ctrl.Left - 30) >= -10 Then 'si l'objet est présent, vérifie la couleur et place l'objet
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the neighbour's number for the first
                                        ' row, paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        ' The tile snaps exactly 30 pixels left of the neighbour.
                                        triangle16_3.Top = ctrl.Top
                                        triangle16_3.Left = ctrl.Left - 30
                                        triangle16_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' A wrong colour returns the tile to the position of
                                        ' triangle16_2 and ends the handler.
                                        triangle16_3.Top = triangle16_2.Top
                                        triangle16_3.Left = triangle16_2.Left

                                        Exit Sub
                                    End If


                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' First extra contact: a placed tile exactly 30 pixels further left at the same Top
            ' must show 1 or 4 on its d side. Its number goes to chiffre3d for the second row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2 'ligne impaire
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' This is the d side of the tile further left, for example
                                    ' "coul7_4d".
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Example: the tile at Left 90 and Top 200 matches a tile at
                                    ' Left 60 and Top 200.
                                    If triangle16_3.Left - 30 = ctrl2.Left And triangle16_3.Top = ctrl2.Top Then
                                        ' Colour codes 1 and 4 pass on a d side, as in the right
                                        ' placement.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else

                                            triangle16_3.Top = triangle16_2.Top
                                            triangle16_3.Left = triangle16_2.Left
                                            triangle16_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The contact below works as in the right placement: an exact offset of 53 pixels,
            ' colour 3 or 4, and the number stored in chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2 'ligne impaire
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    ' This is the h side of the tile below.
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle16_3.Top + 53 = ctrl3.Top And triangle16_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else

                                            triangle16_3.Top = triangle16_2.Top
                                            triangle16_3.Left = triangle16_2.Left
                                            triangle16_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The occupied-spot check is repeated here because this placement computed a new
            ' position.
            For h = 1 To 61 'Boucle les objet de façon verticale puis horizontale par le comtrol name
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' The name test excludes the tile itself, as before.
                                If triangle16_3.Top = ctrl4.Top And triangle16_3.Left = ctrl4.Left And ctrl4.Name <> "triangle16_3" Then

                                    triangle16_3.Enabled = True
                                    triangle16_3.Top = triangle16_2.Top
                                    triangle16_3.Left = triangle16_2.Left
                                    triangle16_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' For a left placement, the window pairs chiffre2g with chiffre1d on the first row and
            ' chiffre3d with chiffre1g on the second.
            If trg2 = 1 Then
                Dim fenetre As New calculseul
                fenetre.Show()

                If operation = 1 Then
                    ' With operation 1 the neighbour's number is shown first, for example "4 + 2"
                    ' when chiffre2g is 4 and chiffre1d is 2.
                    fenetre.chiffre1.Text = chiffre2g
                    fenetre.chiffre2.Text = chiffre1d
                    fenetre.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g at 1 against chiffre1d at 2 shows "2 - 1".
                    If chiffre2g > chiffre1d Then
                        fenetre.chiffre1.Text = chiffre2g
                        fenetre.chiffre2.Text = chiffre1d
                    Else
                        fenetre.chiffre1.Text = chiffre1d
                        fenetre.chiffre2.Text = chiffre2g
                    End If
                    fenetre.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Here too, Rnd gives mul a value of 1 or 2 with about equal odds.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre.chiffre1.Text = chiffre2g
                        fenetre.chiffre2.Text = chiffre1d
                    Else
                        fenetre.chiffre1.Text = chiffre1d
                        fenetre.chiffre2.Text = chiffre2g
                    End If
                    fenetre.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenetre.chiffre1.Text = chiffre2g
                        fenetre.chiffre2.Text = chiffre1d
                    Else
                        fenetre.chiffre1.Text = chiffre1d
                        fenetre.chiffre2.Text = chiffre2g
                    End If
                    fenetre.signe1.Text = ":"
                End If


                ' trd2 selects the second row, and trd2 = 0 blanks it further down.
                If trd2 = 1 Then
                    If operation = 1 Then
                        ' With operation 1, the other tile's number comes first, before this
                        ' tile's chiffre1g.
                        fenetre.chiffre3.Text = chiffre3d
                        fenetre.chiffre4.Text = chiffre1g
                        fenetre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = ":"
                    End If
                End If
                ' trh2 works the same way for the third row.
                If trh2 = 1 Then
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
                ' The blanking rules match those of the right placement.
                If trd2 = 0 Then
                    fenetre.chiffre3.Text = "/"
                    fenetre.chiffre4.Text = "/"
                    fenetre.resultat2.Text = "/"
                    fenetre.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fenetre.chiffre5.Text = "/"
                    fenetre.chiffre6.Text = "/"
                    fenetre.resultat3.Text = "/"
                    fenetre.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fenetre.total.Text = "/"
                    fenetre.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule as for the right placement.
                If chiffremultiple = 1 Then
                    fenetre.m1.Text = nombrechiffre & " x"
                    fenetre.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenetre.m3.Text = nombrechiffre & " x"
                        fenetre.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        fenetre.m5.Text = nombrechiffre & " x"
                        fenetre.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The above placement is tried only when both side placements found nothing. The tile goes
        ' 53 pixels above a placed neighbour, whose h side must show 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2 'ligne impaire
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' This uses the same filter against socle1 as the other snap loops.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'vérifie si triangle présent : proche du joueur et si triangle non placé : disabled

                                ' Example: "triangle7_4" gives "coul7_4h".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The test is on Top - ctrl.Top + 53, so it catches tiles whose
                                ' Top is within 10 of ctrl.Top - 53. A neighbour at Top 300 and
                                ' Left 150 accepts a tile at Top 237 to 257 and Left 140 to 160.
                                If triangle16_3.Top - ctrl.Top + 53 <= 10 And triangle16_3.Top - ctrl.Top + 53 >= -10 And triangle16_3.Left - ctrl.Left <= 10 And triangle16_3.Left - ctrl.Left >= -10 Then 'si l'objet est présent, vérifie la couleur et place l'objet

                                    ' Codes 3 and 4 pass on an h side.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is the neighbour's number for the first row,
                                        ' opposite chiffre1b.
                                        chiffre2h = chiffreh
                                        ' Example: a neighbour at Top 300 puts the tile at Top
                                        ' 247.
                                        triangle16_3.Top = ctrl.Top - 53
                                        triangle16_3.Left = ctrl.Left
                                        triangle16_3.Enabled = False
                                        ' trg3 gates its two side contacts, the overlap check, the
                                        ' window and the counter.
                                        trg3 = 1
                                    Else
                                        ' A wrong colour returns the tile to the position of
                                        ' triangle16_2.
                                        triangle16_3.Top = triangle16_2.Top
                                        triangle16_3.Left = triangle16_2.Left

                                        Exit Sub
                                    End If

                                End If
                            End If


                        End If
                    Next
                Next
            Next
            ' First side contact for the above placement: a placed tile exactly 30 pixels to the
            ' left must show 1 or 4 on its d side, and its number goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2 'ligne impaire
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' This is the d side of the tile to the left.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Example: the tile at Left 150 matches a tile at Left 120
                                    ' with the same Top.
                                    If triangle16_3.Left - 30 = ctrl2.Left And triangle16_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle16_3.Top = triangle16_2.Top
                                            triangle16_3.Left = triangle16_2.Left
                                            triangle16_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Second side contact: a placed tile exactly 30 pixels to the right must show 2 or 4
            ' on its g side, and its number is kept in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2 'ligne impaire
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    ' This is the g side of the tile to the right, for example
                                    ' "coul7_4g".
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle16_3.Left + 30 = ctrl3.Left And triangle16_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else

                                            triangle16_3.Top = triangle16_2.Top
                                            triangle16_3.Left = triangle16_2.Left
                                            triangle16_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The occupied-spot check for the above position follows the same rules as the earlier
            ' two.
            For h = 1 To 61 'Boucle les objet de façon verticale puis horizontale par le comtrol name
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' Returning the tile resets Enabled to True and stops before the
                                ' window opens.
                                If triangle16_3.Top = ctrl4.Top And triangle16_3.Left = ctrl4.Left And ctrl4.Name <> "triangle16_3" Then

                                    triangle16_3.Enabled = True
                                    triangle16_3.Top = triangle16_2.Top
                                    triangle16_3.Left = triangle16_2.Left
                                    triangle16_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The first row pairs chiffre2h with chiffre1b. When trd3 is set, the second row uses
            ' chiffre3d against chiffre1g.
            If trg3 = 1 Then
                Dim fenetre As New calculseul
                fenetre.Show()

                If operation = 1 Then
                    ' Example: with operation 1, chiffre2h at 6 and chiffre1b at 8 show "6 + 8".
                    fenetre.chiffre1.Text = chiffre2h
                    fenetre.chiffre2.Text = chiffre1b
                    fenetre.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        fenetre.chiffre1.Text = chiffre2h
                        fenetre.chiffre2.Text = chiffre1b
                    Else
                        ' On a tie, chiffre1b is shown first.
                        fenetre.chiffre1.Text = chiffre1b
                        fenetre.chiffre2.Text = chiffre2h
                    End If
                    fenetre.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre.chiffre1.Text = chiffre2h
                        fenetre.chiffre2.Text = chiffre1b
                    Else
                        fenetre.chiffre1.Text = chiffre1b
                        fenetre.chiffre2.Text = chiffre2h
                    End If
                    fenetre.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        fenetre.chiffre1.Text = chiffre2h
                        fenetre.chiffre2.Text = chiffre1b
                    Else
                        fenetre.chiffre1.Text = chiffre1b
                        fenetre.chiffre2.Text = chiffre2h
                    End If
                    fenetre.signe1.Text = ":"
                End If


                ' trd3 selects the second row.
                If trd3 = 1 Then
                    If operation = 1 Then
                        fenetre.chiffre3.Text = chiffre3d
                        fenetre.chiffre4.Text = chiffre1g
                        fenetre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = ":"
                    End If
                End If
                ' The third row, read from chiffre4h and chiffre1b, is filled when trh3 is 1.
                If trh3 = 1 Then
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
                ' The blanking is the same as for the other two placements.
                If trd3 = 0 Then
                    fenetre.chiffre3.Text = "/"
                    fenetre.chiffre4.Text = "/"
                    fenetre.resultat2.Text = "/"
                    fenetre.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fenetre.chiffre5.Text = "/"
                    fenetre.chiffre6.Text = "/"
                    fenetre.resultat3.Text = "/"
                    fenetre.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fenetre.total.Text = "/"
                    fenetre.total.Enabled = False
                End If

                ' The multiplier labels are set the same way as in the other two placements.
                If chiffremultiple = 1 Then
                    fenetre.m1.Text = nombrechiffre & " x"
                    fenetre.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenetre.m3.Text = nombrechiffre & " x"
                        fenetre.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        fenetre.m5.Text = nombrechiffre & " x"
                        fenetre.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The counter goes up once per accepted drop, whichever placement succeeded, and
        ' compteur.Text shows the running total. Drops rejected for colour or overlap have already
        ' left by Exit Sub.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No placement matched, so the tile goes back to the position of triangle16_2. Enabled is
        ' not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle16_3.Top = triangle16_2.Top
            triangle16_3.Left = triangle16_2.Left
        End If
    End Sub
End Class
