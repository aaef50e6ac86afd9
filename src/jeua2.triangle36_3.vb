Imports System.Math
Imports System.IO.Path
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the release of triangle36_3. A right click swaps it for triangle36_4. Every other
    ''' release then tries to snap the piece next to a disabled piece, checks the colours of all
    ''' touching sides, opens one calculseul exercise and counts the piece. On any mismatch the
    ''' piece goes back to triangle36_2's position.
    ''' </summary>
    Private Sub triangle36_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_3.MouseUpEvent

        ' Button 2 hides this piece and shows triangle36_4 on top in its place. The placement checks
        ' below do not run for triangle36_3.
        If e.button = 2 Then
            triangle36_3.Visible = False
            triangle36_4.Visible = True
            triangle36_4.BringToFront()
            Exit Sub
        End If

        ' Button 1 ends the drag started on mouse down. The placement logic runs for every button
        ' but the right one.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' All nine flags are reset on every release, so a previous drop or an early Exit Sub never
        ' carries a match into this one. Suffix 1, 2 or 3 names the anchor case: piece to the
        ' right of, left of, or above a placed piece.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The three numbers this piece carries, fixed for triangle36_3. Each exercise row pairs
        ' one of them with the number on the touching side of a neighbour.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1b = 6

        ' Anchor search for a placed piece whose right side this piece can touch. Only even
        ' suffixes 2, 4 and 6 are scanned, for every number 1 to 61.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A piece counts as placed only when disabled. For the anchor, its top
                        ' must also lie more than one piece height above socle1's top. Pieces
                        ' below that line are never used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 strips the 8-letter "triangle" prefix, so
                            ' "triangle12_4" gives "coul12_4d". couleur_triangle reads couleur1
                            ' and sets couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The drop is accepted within 10 pixels of the slot 30 pixels to the
                            ' right of the anchor, at the same Top. Example: anchor Left 120 gives
                            ' slot 150; a drop at 158 qualifies, one at 161 does not.
                            If triangle36_3.Top - ctrl.Top <= 10 And triangle36_3.Top - ctrl.Top >= -10 And triangle36_3.Left - (ctrl.Left + 30) <= 10 And triangle36_3.Left - (ctrl.Left + 30) >= -10 Then  'il faut essayer de determiner le couleur du triangle pour voir si on entre dans la condition suivante
                                ' On each side, 4 is accepted alongside that side's own colour
                                ' value, so 4 matches any side. Any other value sends the piece
                                ' back with no count and no exercise.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' The number is copied into a row-specific variable at once,
                                    ' so the later lookups for the other sides do not mix with it.
                                    chiffre2d = chiffred 'on retient que iitem et couldad non allons chercher le reste seulement s'il reste dans la catégorie
                                    ' Snapping to the exact offset is required. The follow-up
                                    ' checks for the other neighbours compare positions with
                                    ' equality, not with the 10-pixel tolerance.
                                    triangle36_3.Top = ctrl.Top
                                    triangle36_3.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, so other drops can use
                                    ' it as an anchor.
                                    triangle36_3.Enabled = False
                                    trg1 = 1


                                Else
                                    ' Enabled is not touched here because this piece has not been
                                    ' disabled yet on this path.
                                    triangle36_3.Top = triangle36_2.Top
                                    triangle36_3.Left = triangle36_2.Left
                                    Exit Sub

                                End If


                            End If
                        End If
                    End If
                Next ' et pour couldad ce n'est pas le meme chiffre
            Next
        Next

        ' Only after a snap: a placed piece exactly 30 pixels further right shares this piece's
        ' right edge. Its "g" side must be colour 1 or 4.
        If trg1 = 1 Then 'on verifie si le triangle droit n'a pas deja été bougé
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle36_3.Left + 30 = ctrl2.Left And triangle36_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg 'on retient que iitem et couldad non allons chercher le reste seulement s'il reste dans la catégorie
                                        trd1 = 1
                                    Else
                                        ' This piece was already disabled by the snap, so it is
                                        ' re-enabled before going back. Otherwise it would stay
                                        ' fixed at its start position.
                                        triangle36_3.Top = triangle36_2.Top
                                        triangle36_3.Left = triangle36_2.Left
                                        triangle36_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If
        ' The piece directly below sits exactly 53 pixels lower at the same Left. Its "h" side
        ' must be colour 3 or 4 for the third exercise row.
        If trg1 = 1 Then 'on verifie si le triangle droit n'a pas deja été bougé
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle36_3.Top + 53 = ctrl3.Top And triangle36_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh 'on retient que iitem et couldad non allons chercher le reste seulement s'il reste dans la catégorie
                                        trh1 = 1
                                    Else
                                        triangle36_3.Top = triangle36_2.Top
                                        triangle36_3.Left = triangle36_2.Left
                                        triangle36_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If
        ' Occupancy check on odd-suffix pieces, run after the snap because it compares exact
        ' coordinates. A disabled odd piece already at the snapped spot means the slot is taken.
        ' The name test keeps the piece from matching itself.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            If triangle36_3.Top = ctrl4.Top And triangle36_3.Left = ctrl4.Left And ctrl4.Name <> "triangle36_3" Then
                                ' Enabled is set both before and after the move so the piece is
                                ' draggable again whatever the snap changed.
                                triangle36_3.Enabled = True
                                triangle36_3.Top = triangle36_2.Top
                                triangle36_3.Left = triangle36_2.Left
                                triangle36_3.Enabled = True
                                Exit Sub

                            End If
                        End If


                    End If

                Next
            Next

        Next
        ' One exercise window per accepted drop. Row 1 always uses the anchor's number. Rows 2 and
        ' 3 are filled only when those neighbours matched.
        If trg1 = 1 Then

            Dim calcul60 As calculseul
            calcul60 = New calculseul()
            calcul60.Show()
            ' operation selects the exercise type for every row: 1 addition, 2 subtraction, 3
            ' multiplication, 4 division.
            If operation = 1 Then 'addition pour les puces colorier et les puces du toit en triangle
                calcul60.chiffre1.Text = chiffre2d
                calcul60.chiffre2.Text = chiffre1g
                calcul60.signe1.Text = "+"

            ElseIf operation = 2 Then 'soustraction pour les puces colorier et les puces du toit en triangle

                ' The larger number goes first so the difference is never negative. Example:
                ' chiffre2d 4 against chiffre1g 6 shows 6 - 4. Equal numbers take the Else branch,
                ' where order does not matter.
                If chiffre2d > chiffre1g Then
                    calcul60.chiffre1.Text = chiffre2d
                    calcul60.chiffre2.Text = chiffre1g
                Else

                    calcul60.chiffre1.Text = chiffre1g
                    calcul60.chiffre2.Text = chiffre2d
                End If

                calcul60.signe1.Text = "-"
            ElseIf operation = 3 Then 'multiplication pour les puces colorier et les puces du toit en triangle
                ' Randomize reseeds Rnd. Rnd is in [0, 1), so Int(2 * Rnd() + 1) is always 1 or 2,
                ' which picks the factor order at random.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul60.chiffre1.Text = chiffre2d
                    calcul60.chiffre2.Text = chiffre1g
                Else
                    calcul60.chiffre1.Text = chiffre1g
                    calcul60.chiffre2.Text = chiffre2d
                End If


                calcul60.signe1.Text = "x"

            ElseIf operation = 4 Then 'div pour les puces colorier et les puces du toit en triangle

                ' Division also puts the larger number first. Nothing here checks that it divides
                ' evenly.
                If chiffre2d > chiffre1g Then
                    calcul60.chiffre1.Text = chiffre2d
                    calcul60.chiffre2.Text = chiffre1g
                Else

                    calcul60.chiffre1.Text = chiffre1g
                    calcul60.chiffre2.Text = chiffre2d
                End If

                calcul60.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's "g" number with this piece's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then 'addition pour les puces colorier et les puces du toit en triangle
                    calcul60.chiffre3.Text = chiffre3g
                    calcul60.chiffre4.Text = chiffre1d
                    calcul60.signe2.Text = "+"

                ElseIf operation = 2 Then 'soustraction pour les puces colorier et les puces du toit en triangle

                    If chiffre3g > chiffre1d Then
                        calcul60.chiffre3.Text = chiffre3g
                        calcul60.chiffre4.Text = chiffre1d
                    Else

                        calcul60.chiffre3.Text = chiffre1d
                        calcul60.chiffre4.Text = chiffre3g
                    End If

                    calcul60.signe2.Text = "-"

                ElseIf operation = 3 Then 'multiplication pour les puces colorier et les puces du toit en triangle

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul60.chiffre3.Text = chiffre3g
                        calcul60.chiffre4.Text = chiffre1d
                    Else
                        calcul60.chiffre3.Text = chiffre1d
                        calcul60.chiffre4.Text = chiffre3g
                    End If

                    calcul60.signe2.Text = "x"
                ElseIf operation = 4 Then 'div pour les puces colorier et les puces du toit en triangle
                    If chiffre3g > chiffre1d Then
                        calcul60.chiffre3.Text = chiffre3g
                        calcul60.chiffre4.Text = chiffre1d
                    Else

                        calcul60.chiffre3.Text = chiffre1d
                        calcul60.chiffre4.Text = chiffre3g
                    End If

                    calcul60.signe2.Text = ":"

                End If

            End If


            If trh1 = 1 Then
                If operation = 1 Then 'addition pour les puces colorier et les puces du toit en triangle
                    calcul60.chiffre5.Text = chiffre4h
                    calcul60.chiffre6.Text = chiffre1b
                    calcul60.signe3.Text = "+"

                ElseIf operation = 2 Then 'soustraction pour les puces colorier et les puces du toit en triangle

                    If chiffre4h > chiffre1b Then
                        calcul60.chiffre5.Text = chiffre4h
                        calcul60.chiffre6.Text = chiffre1b
                    Else

                        calcul60.chiffre5.Text = chiffre1b
                        calcul60.chiffre6.Text = chiffre4h
                    End If

                    calcul60.signe3.Text = "-"

                ElseIf operation = 3 Then 'multiplication pour les puces colorier et les puces du toit en triangle

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul60.chiffre5.Text = chiffre4h
                        calcul60.chiffre6.Text = chiffre1b
                    Else
                        calcul60.chiffre5.Text = chiffre1b
                        calcul60.chiffre6.Text = chiffre4h
                    End If

                    calcul60.signe3.Text = "x"
                ElseIf operation = 4 Then 'div pour les puces colorier et les puces du toit en triangle
                    If chiffre4h > chiffre1b Then
                        calcul60.chiffre5.Text = chiffre4h
                        calcul60.chiffre6.Text = chiffre1b
                    Else

                        calcul60.chiffre5.Text = chiffre1b
                        calcul60.chiffre6.Text = chiffre4h
                    End If

                    calcul60.signe3.Text = ":"

                End If
            End If


            ' Rows without a matching neighbour show "/" and their answer box is disabled, so only
            ' real pairs are asked.
            If trd1 = 0 Then
                calcul60.chiffre3.Text = "/"
                calcul60.chiffre4.Text = "/"
                calcul60.resultat2.Text = "/"
                calcul60.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul60.chiffre5.Text = "/"
                calcul60.chiffre6.Text = "/"
                calcul60.resultat3.Text = "/"
                calcul60.resultat3.Enabled = False
            End If

            ' With only row 1 in play, there is nothing to total, so the total box is shown as "/"
            ' and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul60.total.Text = "/"
                calcul60.total.Enabled = False

            End If

            ' When chiffremultiple is 1, nombrechiffre & " x" is shown beside each number of every
            ' filled row, and only those rows.
            If chiffremultiple = 1 Then
                calcul60.m1.Text = nombrechiffre & " x"
                calcul60.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul60.m3.Text = nombrechiffre & " x"
                    calcul60.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    calcul60.m5.Text = nombrechiffre & " x"
                    calcul60.m6.Text = nombrechiffre & " x"

                End If
            End If

        End If

        ' Tried only if no right-side snap happened: this piece may instead sit 30 pixels to the
        ' left of a placed piece, touching its "g" side.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1 'triangle gauchecouldad ltie
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Same 10-pixel window, now around the anchor's Left minus 30.
                                If triangle36_3.Top - ctrl.Top <= 10 And triangle36_3.Top - ctrl.Top >= -10 And triangle36_3.Left - (ctrl.Left - 30) <= 10 And triangle36_3.Left - (ctrl.Left - 30) >= -10 Then  'il faut essayer de determiner le couleur du triangle pour voir si on entre dans la condition suivante
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg 'on retient que iitem et couldad non allons chercher le reste seulement s'il reste dans la catégorie
                                        triangle36_3.Top = ctrl.Top
                                        ' Exact snap again, so the follow-up neighbour checks
                                        ' below can compare positions with equality.
                                        triangle36_3.Left = ctrl.Left - 30
                                        triangle36_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1


                                    Else
                                        triangle36_3.Top = triangle36_2.Top
                                        triangle36_3.Left = triangle36_2.Left
                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If
                    Next ' et pour couldad ce n'est pas le meme chiffre
                Next

            Next
            ' After a left snap, a placed piece exactly 30 pixels further left shares this piece's
            ' left edge. Its "d" side must be colour 2 or 4.
            If trg2 = 1 Then 'on verifie si le triangle droit n'a pas deja été bougé
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle36_3.Left - 30 = ctrl2.Left And triangle36_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred 'on retient que iitem et couldad non allons chercher le reste seulement s'il reste dans la catégorie
                                            trd2 = 1

                                        Else
                                            triangle36_3.Top = triangle36_2.Top
                                            triangle36_3.Left = triangle36_2.Left
                                            triangle36_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            ' The piece directly below, 53 pixels lower at the same Left, is checked the same way
            ' as in the first case. It shares chiffre4h with that case.
            If trg2 = 1 Then 'on verifie si le triangle droit n'a pas deja été bougé
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle36_3.Top + 53 = ctrl3.Top And triangle36_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh 'on retient que iitem et couldad non allons chercher le reste seulement s'il reste dans la catégorie
                                            trh2 = 1
                                        Else
                                            triangle36_3.Top = triangle36_2.Top
                                            triangle36_3.Left = triangle36_2.Left
                                            triangle36_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If


            ' Same occupancy check as in the first case: an odd-suffix piece already at the
            ' snapped spot sends this piece back re-enabled.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle36_3.Top = ctrl4.Top And triangle36_3.Left = ctrl4.Left And ctrl4.Name <> "triangle36_3" Then
                                    triangle36_3.Enabled = True
                                    triangle36_3.Top = triangle36_2.Top
                                    triangle36_3.Left = triangle36_2.Left
                                    triangle36_3.Enabled = True
                                    Exit Sub


                                End If
                            End If


                        End If

                    Next
                Next
            Next
            ' Row 1 pairs the anchor's "g" number with chiffre1d. Row 2 pairs the left neighbour's
            ' "d" number with chiffre1g.
            If trg2 = 1 Then
                Dim calcul61 As calculseul
                calcul61 = New calculseul()
                calcul61.Show()
                If operation = 1 Then 'addition pour les puces colorier et les puces du toit en triangle
                    calcul61.chiffre1.Text = chiffre2g
                    calcul61.chiffre2.Text = chiffre1d
                    calcul61.signe1.Text = "+"

                ElseIf operation = 2 Then 'soustraction pour les puces colorier et les puces du toit en triangle

                    ' The larger number goes first, as in the first case.
                    If chiffre2g > chiffre1d Then
                        calcul61.chiffre1.Text = chiffre2g
                        calcul61.chiffre2.Text = chiffre1d
                    Else

                        calcul61.chiffre1.Text = chiffre1d
                        calcul61.chiffre2.Text = chiffre2g
                    End If

                    calcul61.signe1.Text = "-"

                ElseIf operation = 3 Then 'multiplication pour les puces colorier et les puces du toit en triangle

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul61.chiffre1.Text = chiffre2g
                        calcul61.chiffre2.Text = chiffre1d
                    Else
                        calcul61.chiffre1.Text = chiffre1d
                        calcul61.chiffre2.Text = chiffre2g
                    End If

                    calcul61.signe1.Text = "x"
                ElseIf operation = 4 Then 'div pour les puces colorier et les puces du toit en triangle
                    If chiffre2g > chiffre1d Then
                        calcul61.chiffre1.Text = chiffre2g
                        calcul61.chiffre2.Text = chiffre1d
                    Else

                        calcul61.chiffre1.Text = chiffre1d
                        calcul61.chiffre2.Text = chiffre2g
                    End If

                    calcul61.signe1.Text = ":"

                End If

                If trd2 = 1 Then
                    If operation = 1 Then 'addition pour les puces colorier et les puces du toit en triangle
                        calcul61.chiffre3.Text = chiffre3d
                        calcul61.chiffre4.Text = chiffre1g
                        calcul61.signe2.Text = "+"

                    ElseIf operation = 2 Then 'soustraction pour les puces colorier et les puces du toit en triangle

                        If chiffre3d > chiffre1g Then
                            calcul61.chiffre3.Text = chiffre3d
                            calcul61.chiffre4.Text = chiffre1g
                        Else

                            calcul61.chiffre3.Text = chiffre1g
                            calcul61.chiffre4.Text = chiffre3d
                        End If

                        calcul61.signe2.Text = "-"

                    ElseIf operation = 3 Then 'multiplication pour les puces colorier et les puces du toit en triangle

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul61.chiffre3.Text = chiffre3d
                            calcul61.chiffre4.Text = chiffre1g
                        Else
                            calcul61.chiffre3.Text = chiffre1g
                            calcul61.chiffre4.Text = chiffre3d
                        End If

                        calcul61.signe2.Text = "x"
                    ElseIf operation = 4 Then 'div pour les puces colorier et les puces du toit en triangle
                        If chiffre3d > chiffre1g Then
                            calcul61.chiffre3.Text = chiffre3d
                            calcul61.chiffre4.Text = chiffre1g
                        Else

                            calcul61.chiffre3.Text = chiffre1g
                            calcul61.chiffre4.Text = chiffre3d
                        End If

                        calcul61.signe2.Text = ":"

                    End If

                End If


                If trh2 = 1 Then
                    If operation = 1 Then 'addition pour les puces colorier et les puces du toit en triangle
                        calcul61.chiffre5.Text = chiffre4h
                        calcul61.chiffre6.Text = chiffre1b
                        calcul61.signe3.Text = "+"

                    ElseIf operation = 2 Then 'soustraction pour les puces colorier et les puces du toit en triangle

                        If chiffre4h > chiffre1b Then
                            calcul61.chiffre5.Text = chiffre4h
                            calcul61.chiffre6.Text = chiffre1b
                        Else

                            calcul61.chiffre5.Text = chiffre1b
                            calcul61.chiffre6.Text = chiffre4h
                        End If

                        calcul61.signe3.Text = "-"

                    ElseIf operation = 3 Then 'multiplication pour les puces colorier et les puces du toit en triangle

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul61.chiffre5.Text = chiffre4h
                            calcul61.chiffre6.Text = chiffre1b
                        Else
                            calcul61.chiffre5.Text = chiffre1b
                            calcul61.chiffre6.Text = chiffre4h
                        End If

                        calcul61.signe3.Text = "x"
                    ElseIf operation = 4 Then 'div pour les puces colorier et les puces du toit en triangle
                        If chiffre4h > chiffre1b Then
                            calcul61.chiffre5.Text = chiffre4h
                            calcul61.chiffre6.Text = chiffre1b
                        Else

                            calcul61.chiffre5.Text = chiffre1b
                            calcul61.chiffre6.Text = chiffre4h
                        End If

                        calcul61.signe3.Text = ":"

                    End If

                End If

                If trd2 = 0 Then
                    calcul61.chiffre3.Text = "/"
                    calcul61.chiffre4.Text = "/"
                    calcul61.resultat2.Text = "/"
                    calcul61.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul61.chiffre5.Text = "/"
                    calcul61.chiffre6.Text = "/"
                    calcul61.resultat3.Text = "/"
                    calcul61.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul61.total.Text = "/"
                    calcul61.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul61.m1.Text = nombrechiffre & " x"
                    calcul61.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul61.m3.Text = nombrechiffre & " x"
                        calcul61.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        calcul61.m5.Text = nombrechiffre & " x"
                        calcul61.m6.Text = nombrechiffre & " x"

                    End If
                End If

            End If
        End If

        ' Last option, tried only if neither side snapped: this piece sits above a placed piece
        ' and touches its "h" side.
        If trg1 = 0 And trg2 = 0 Then 'triangle du bas
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The test centres on 53 pixels above the anchor. Example: anchor
                                ' Top 300 accepts drops from Top 243 to 263 and snaps to 247.
                                If triangle36_3.Top - ctrl.Top + 53 <= 10 And triangle36_3.Top - ctrl.Top + 53 >= -10 And triangle36_3.Left - ctrl.Left <= 10 And triangle36_3.Left - ctrl.Left >= -10 Then  'il faut essayer de determiner le couleur du triangle pour voir si on entre dans la condition suivante

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh 'on retient que iitem et couldad non allons chercher le reste seulement s'il reste dans la catégorie
                                        ' Exact snap 53 pixels above the anchor. The follow-up
                                        ' checks below compare with equality.
                                        triangle36_3.Top = ctrl.Top - 53
                                        triangle36_3.Left = ctrl.Left
                                        triangle36_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle36_3.Top = triangle36_2.Top
                                        triangle36_3.Left = triangle36_2.Left
                                        Exit Sub
                                    End If

                                    'et pour couldad ce n'est pas le meme chiffre
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' After snapping above, the neighbour exactly 30 pixels to the left must have colour 2
            ' or 4 on its "d" side.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle36_3.Left - 30 = ctrl2.Left And triangle36_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred 'on retient que iitem et couldad non allons chercher le reste seulement s'il reste dans la catégorie
                                            trd3 = 1

                                        Else
                                            triangle36_3.Top = triangle36_2.Top
                                            triangle36_3.Left = triangle36_2.Left
                                            triangle36_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The neighbour exactly 30 pixels to the right must have colour 1 or 4 on its "g"
            ' side.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle36_3.Left + 30 = ctrl3.Left And triangle36_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg 'on retient que iitem et couldad non allons chercher le reste seulement s'il reste dans la catégorie
                                            trd3 = 1

                                        Else
                                            triangle36_3.Top = triangle36_2.Top
                                            triangle36_3.Left = triangle36_2.Left
                                            triangle36_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' Same occupancy check as in the other two cases.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle36_3.Top = ctrl4.Top And triangle36_3.Left = ctrl4.Left And ctrl4.Name <> "triangle36_3" Then
                                    triangle36_3.Enabled = True
                                    triangle36_3.Top = triangle36_2.Top
                                    triangle36_3.Left = triangle36_2.Left
                                    triangle36_3.Enabled = True
                                    Exit Sub

                                End If
                            End If

                        End If

                    Next
                Next

            Next

            ' Row 1 pairs the lower anchor's "h" number with chiffre1b. Row 2 uses chiffre3d with
            ' chiffre1g whenever trd3 is set.
            If trg3 = 1 Then
                Dim calcul62 As calculseul
                calcul62 = New calculseul()
                calcul62.Show()
                If operation = 1 Then 'addition pour les puces colorier et les puces du toit en triangle
                    calcul62.chiffre1.Text = chiffre2h
                    calcul62.chiffre2.Text = chiffre1b
                    calcul62.signe1.Text = "+"

                ElseIf operation = 2 Then 'soustraction pour les puces colorier et les puces du toit en triangle

                    If chiffre2h > chiffre1b Then
                        calcul62.chiffre1.Text = chiffre2h
                        calcul62.chiffre2.Text = chiffre1b
                    Else

                        calcul62.chiffre1.Text = chiffre1b
                        calcul62.chiffre2.Text = chiffre2h
                    End If

                    calcul62.signe1.Text = "-"

                ElseIf operation = 3 Then 'multiplication pour les puces colorier et les puces du toit en triangle

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul62.chiffre1.Text = chiffre2h
                        calcul62.chiffre2.Text = chiffre1b
                    Else
                        calcul62.chiffre1.Text = chiffre1b
                        calcul62.chiffre2.Text = chiffre2h
                    End If

                    calcul62.signe1.Text = "x"
                ElseIf operation = 4 Then 'div pour les puces colorier et les puces du toit en triangle
                    If chiffre2h > chiffre1b Then
                        calcul62.chiffre1.Text = chiffre2h
                        calcul62.chiffre2.Text = chiffre1b
                    Else

                        calcul62.chiffre1.Text = chiffre1b
                        calcul62.chiffre2.Text = chiffre2h
                    End If

                    calcul62.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then 'addition pour les puces colorier et les puces du toit en triangle
                        calcul62.chiffre3.Text = chiffre3d
                        calcul62.chiffre4.Text = chiffre1g
                        calcul62.signe2.Text = "+"

                    ElseIf operation = 2 Then 'soustraction pour les puces colorier et les puces du toit en triangle

                        If chiffre3d > chiffre1g Then
                            calcul62.chiffre3.Text = chiffre3d
                            calcul62.chiffre4.Text = chiffre1g
                        Else

                            calcul62.chiffre3.Text = chiffre1g
                            calcul62.chiffre4.Text = chiffre3d
                        End If

                        calcul62.signe2.Text = "-"

                    ElseIf operation = 3 Then 'multiplication pour les puces colorier et les puces du toit en triangle

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul62.chiffre3.Text = chiffre3d
                            calcul62.chiffre4.Text = chiffre1g
                        Else
                            calcul62.chiffre3.Text = chiffre1g
                            calcul62.chiffre4.Text = chiffre3d
                        End If

                        calcul62.signe2.Text = "x"
                    ElseIf operation = 4 Then 'div pour les puces colorier et les puces du toit en triangle
                        If chiffre3d > chiffre1g Then
                            calcul62.chiffre3.Text = chiffre3d
                            calcul62.chiffre4.Text = chiffre1g
                        Else

                            calcul62.chiffre3.Text = chiffre1g
                            calcul62.chiffre4.Text = chiffre3d
                        End If

                        calcul62.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then
                    If operation = 1 Then 'addition pour les puces colorier et les puces du toit en triangle
                        calcul62.chiffre5.Text = chiffre4h
                        calcul62.chiffre6.Text = chiffre1b
                        calcul62.signe3.Text = "+"

                    ElseIf operation = 2 Then 'soustraction pour les puces colorier et les puces du toit en triangle

                        If chiffre4h > chiffre1b Then
                            calcul62.chiffre5.Text = chiffre4h
                            calcul62.chiffre6.Text = chiffre1b
                        Else

                            calcul62.chiffre5.Text = chiffre1b
                            calcul62.chiffre6.Text = chiffre4h
                        End If

                        calcul62.signe3.Text = "-"

                    ElseIf operation = 3 Then 'multiplication pour les puces colorier et les puces du toit en triangle

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul62.chiffre5.Text = chiffre4h
                            calcul62.chiffre6.Text = chiffre1b
                        Else
                            calcul62.chiffre5.Text = chiffre1b
                            calcul62.chiffre6.Text = chiffre4h
                        End If

                        calcul62.signe3.Text = "x"
                    ElseIf operation = 4 Then 'div pour les puces colorier et les puces du toit en triangle
                        If chiffre4h > chiffre1b Then
                            calcul62.chiffre5.Text = chiffre4h
                            calcul62.chiffre6.Text = chiffre1b
                        Else

                            calcul62.chiffre5.Text = chiffre1b
                            calcul62.chiffre6.Text = chiffre4h
                        End If

                        calcul62.signe3.Text = ":"

                    End If
                End If

                If trd3 = 0 Then
                    calcul62.chiffre3.Text = "/"
                    calcul62.chiffre4.Text = "/"
                    calcul62.resultat2.Text = "/"
                    calcul62.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul62.chiffre5.Text = "/"
                    calcul62.chiffre6.Text = "/"
                    calcul62.resultat3.Text = "/"
                    calcul62.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul62.total.Text = "/"
                    calcul62.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul62.m1.Text = nombrechiffre & " x"
                    calcul62.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul62.m3.Text = nombrechiffre & " x"
                        calcul62.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        calcul62.m5.Text = nombrechiffre & " x"
                        calcul62.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If

        End If

        ' At most one anchor case can succeed per release, so a placed piece adds exactly 1 to the
        ' counter shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' No anchor matched, so the piece goes back to triangle36_2's position. Enabled was never
        ' cleared on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle36_3.Top = triangle36_2.Top
            triangle36_3.Left = triangle36_2.Left

        End If

    End Sub

End Class
