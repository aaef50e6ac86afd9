' Handles the release of the movable tile triangle40_3 on the jeua3 form. A right click swaps it
' for triangle40_4; any other release tries to snap it next to an already placed tile whose
' touching edge colour matches. Three anchor scans run in a fixed priority: the tile goes right of
' an anchor, then left of one, then above one. After a snap, further neighbours are checked
' through couleur_triangle and chiffrage, which exchange data with this handler through shared
' form fields. A successful drop opens a new calculseul form with one to three arithmetic rows and
' raises the placed-tile counter; a colour mismatch or an occupied slot sends the tile back to
' triangle40_2's position.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Every call to couleur_triangle is preceded by setting couleur1 and followed by reading
    ''' couleur. Every call to chiffrage is preceded by setting chiffre and followed by copying
    ''' chiffred, chiffreg or chiffreh into a chiffre2/3/4 field. Those assignments and copies must
    ''' stay next to their calls, because the same shared fields are reused for every tile the loops
    ''' visit.
    ''' </summary>
    Private Sub triangle40_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_3.MouseUpEvent


        ' The right button hides this tile and shows triangle40_4 on top in its place. The drop
        ' checks below do not run for triangle40_3.
        If e.button = 2 Then
            triangle40_3.Visible = False
            triangle40_4.Visible = True
            ' BringToFront raises triangle40_4 in Panel1's z-order, so it is drawn over any
            ' overlapping sibling controls.
            triangle40_4.BringToFront()
            Exit Sub
        End If


        ' Only a left release clears _mouseDown. A middle-button release skips this line but still
        ' goes through all the drop checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If


        'variable à null
        trg1 = 0
        ' Branch 1 places the tile right of an anchor, branch 2 places it left of one, and branch
        ' 3 places it above one. For each branch, the g, d and h flags record whether the anchor,
        ' the side neighbour and the bottom neighbour matched. These are form fields that keep
        ' their values between drops, so they must be cleared here before any branch tests them.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own numbers for its left, right and bottom edges. Each arithmetic
        ' row pairs one of them with the number read from the touching edge of a neighbour, for
        ' example a neighbour's right-edge number with chiffre1g.
        chiffre1g = 8
        chiffre1d = 8
        chiffre1b = 7

        'droite bas
        For a = 1 To 61 Step 1
            ' a runs from 1 to 61 and b takes 2, 4 and 6, so 183 names from triangle1_2 to
            ' triangle61_6 are built. The odd-numbered names (_1, _3, _5) are only used by the
            ' occupancy check further down.
            For b = 2 To 6 Step 2
                ' Each built name is matched by scanning every control in Panel1. A name with no
                ' control is simply never matched, so it costs a full scan and nothing else.
                triangle = "triangle" & a & "_" & b

                'boucle permettant de recuperer le triangle de la base de donnee 
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, which is the placed state this handler gives
                        ' a snapped tile. Its Top must also be above socle1.Top minus one tile
                        ' height, so tiles resting near socle1 are not used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            'traduire le nom du triangle trouvé en couleur
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            'recuperer la couleur de la base de donnee
                            couleur_triangle()

                            'si les codes couleur sont identique
                            If triangle40_3.Top - ctrl.Top <= 10 And triangle40_3.Top - ctrl.Top >= -10 And triangle40_3.Left - (ctrl.Left + 30) <= 10 And triangle40_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' The test above accepts a release within 10 pixels either way of
                                ' the slot 30 pixels right of the anchor. For example, with
                                ' ctrl.Left = 100 and ctrl.Top = 200, a release at Left 135 and
                                ' Top 195 gives differences of 5 and -5, both in range. The
                                ' anchor's right-edge colour must then be 2 or 4; every side check
                                ' in this handler also accepts 4.
                                If couleur = 2 Or couleur = 4 Then
                                    'recuperer le chiffre du triangle trouvé dans la base de donnee
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' Mid from position 9 drops the eight letters of the word
                                    ' triangle, so triangle12_4 gives the key coul12_4d. The
                                    ' colour lookup above used the same key, and the number
                                    ' chiffrage leaves in chiffred is kept as chiffre2d.
                                    chiffrage()
                                    chiffre2d = chiffred


                                    'positionner notre triangle mobile a la place du triangle sous lui
                                    triangle40_3.Top = ctrl.Top
                                    ' Snapping to exactly ctrl.Left + 30 and ctrl.Top lets the
                                    ' neighbour checks below use exact equality instead of the 10
                                    ' pixel window.
                                    triangle40_3.Left = ctrl.Left + 30

                                    'désactivé le triangle mobile
                                    triangle40_3.Enabled = False
                                    ' Disabling marks the tile as placed, the same state the loops
                                    ' look for in other tiles. trg1 = 1 selects this branch's form
                                    ' and keeps the left and above branches from running. The scan
                                    ' carries on afterwards, so a later anchor that also passes
                                    ' the window test moves the tile again.
                                    trg1 = 1


                                Else
                                    ' On a colour mismatch the tile returns to triangle40_2's
                                    ' position and the handler ends. Unlike the later rollbacks,
                                    ' Enabled is not restored here.
                                    triangle40_3.Top = triangle40_2.Top
                                    triangle40_3.Left = triangle40_2.Left
                                    Exit Sub
                                End If


                            End If
                        End If
                    End If


                Next

            Next
        Next
        'derniere lettre droite
        If trg1 = 1 Then
            ' This runs only after a right-of-anchor snap. It looks for a placed tile exactly 30
            ' pixels to the right of the moved tile and reads that tile's left-edge key, ending in
            ' g.
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    'boucle permettant de recuperer le triangle de la base de donnee 
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor scan, this check has no socle1 height filter, so a
                            ' neighbour at any height qualifies.
                            If ctrl2.Enabled = False Then

                                'traduire le nom du triangle trouvé en couleur
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                'recuperer la couleur de la base de donnee
                                couleur_triangle()
                                ' Exact equality works because the moved tile was just snapped.
                                ' For example, a tile snapped to Left 130 and Top 200 matches a
                                ' neighbour at Left 160 and Top 200.
                                If triangle40_3.Left + 30 = ctrl2.Left And triangle40_3.Top = ctrl2.Top Then
                                    ' A left-edge colour of 1 or 4 is accepted. The neighbour's
                                    ' number goes into chiffre3g, and trd1 = 1 turns on the second
                                    ' arithmetic row.
                                    If couleur = 1 Or couleur = 4 Then

                                        'recuperer le chiffre du triangle trouvé dans la base de donnee
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' The tile was already snapped and disabled, so the
                                        ' rollback restores Enabled as well as the position;
                                        ' otherwise it would stay marked as placed at
                                        ' triangle40_2's spot.
                                        triangle40_3.Top = triangle40_2.Top
                                        triangle40_3.Left = triangle40_2.Left
                                        triangle40_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If

                    Next


                Next
            Next
        End If

        'dernier triangle
        If trg1 = 1 Then
            ' This looks for a placed tile directly below the moved one, 53 pixels lower at the
            ' same Left, and reads its key ending in h.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    'boucle permettant de recuperer le triangle de la base de donnee 
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                'traduire le nom du triangle trouvé en couleur
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                'recuperer la couleur de la base de donnee
                                couleur_triangle()
                                ' For example, a moved tile at Top 147 and Left 130 matches a tile
                                ' at Top 200 and Left 130.
                                If triangle40_3.Top + 53 = ctrl3.Top And triangle40_3.Left = ctrl3.Left Then
                                    ' A colour of 3 or 4 is accepted. The number goes into
                                    ' chiffre4h, and trh1 = 1 turns on the third arithmetic row.
                                    If couleur = 3 Or couleur = 4 Then

                                        'recuperer le chiffre du triangle trouvé dans la base de donnee
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        ' This uses the same rollback as the side neighbour:
                                        ' position taken from triangle40_2, Enabled restored, and
                                        ' nothing counted.
                                        triangle40_3.Top = triangle40_2.Top
                                        triangle40_3.Left = triangle40_2.Left
                                        triangle40_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If

                    Next


                Next
            Next
        End If





        'dernier triangle central
        For h = 1 To 61 Step 1
            ' This occupancy check runs whether or not an anchor matched. With i set to 1, 3 and 5
            ' it visits the odd-numbered names, which include triangle40_3 itself; the name test
            ' below excludes it.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                'boucle permettant de recuperer le triangle de la base de donnee 
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' A placed odd-numbered tile at exactly the moved tile's position
                            ' means the slot is taken. The tile goes back to triangle40_2's
                            ' position, re-enabled, and the handler ends before any calculseul
                            ' form is built or the counter changes.
                            If triangle40_3.Top = ctrl4.Top And triangle40_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle40_3" Then
                                triangle40_3.Enabled = True
                                triangle40_3.Top = triangle40_2.Top
                                triangle40_3.Left = triangle40_2.Left
                                triangle40_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If


                Next
            Next
        Next

        ' Only a right-of-anchor snap builds this form. calculseul is shown before its fields are
        ' filled; Show returns at once for a modeless form, so the values are written into the
        ' form while it is already visible.
        If trg1 = 1 Then
            'calcul seul
            Dim calcu As New calculseul
            calcu.Show()

            ' operation selects the sign: 1 gives plus, 2 minus, 3 times and 4 divide. For plus
            ' the anchor's number always comes first, so chiffre2d = 3 with chiffre1g = 8 reads 3
            ' + 8.
            If operation = 1 Then
                calcu.chiffre1.Text = chiffre2d
                calcu.chiffre2.Text = chiffre1g
                calcu.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For minus the larger number is placed first, so the left operand is never
                ' smaller. For example, chiffre2d = 3 and chiffre1g = 8 give 8 - 3; equal values
                ' fall to the Else branch.
                If chiffre2d > chiffre1g Then
                    calcu.chiffre1.Text = chiffre2d
                    calcu.chiffre2.Text = chiffre1g
                Else
                    calcu.chiffre1.Text = chiffre1g
                    calcu.chiffre2.Text = chiffre2d
                End If
                calcu.signe1.Text = "-"
            ElseIf operation = 3 Then
                VBMath.Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies from
                ' 1 up to 3 and Int yields 1 or 2. That picks the operand order at random.
                ' Randomize reseeds the generator from the system timer first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcu.chiffre1.Text = chiffre2d
                    calcu.chiffre2.Text = chiffre1g
                Else
                    calcu.chiffre1.Text = chiffre1g
                    calcu.chiffre2.Text = chiffre2d
                End If
                calcu.signe1.Text = "x"


            ElseIf operation = 4 Then
                ' Division orders its operands like minus. With chiffre2d = 8 and chiffre1g = 8,
                ' the Else branch shows 8 : 8.
                If chiffre2d > chiffre1g Then
                    calcu.chiffre1.Text = chiffre2d
                    calcu.chiffre2.Text = chiffre1g
                Else
                    calcu.chiffre1.Text = chiffre1g
                    calcu.chiffre2.Text = chiffre2d
                End If
                calcu.signe1.Text = ":"
            End If

            ' The second row pairs the right-hand neighbour's left-edge number, chiffre3g, with
            ' this tile's right-edge number, chiffre1d, using the same sign rules as the first
            ' row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcu.chiffre3.Text = chiffre3g
                    calcu.chiffre4.Text = chiffre1d
                    calcu.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre3g = 2 against chiffre1d = 8 shows 8 - 2.
                    If chiffre3g > chiffre1d Then
                        calcu.chiffre3.Text = chiffre3g
                        calcu.chiffre4.Text = chiffre1d
                    Else
                        calcu.chiffre3.Text = chiffre1d
                        calcu.chiffre4.Text = chiffre3g
                    End If
                    calcu.signe2.Text = "-"
                ElseIf operation = 3 Then
                    VBMath.Randomize()
                    ' This is a separate random draw, so the times rows of one form can be ordered
                    ' differently from each other.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcu.chiffre3.Text = chiffre3g
                        calcu.chiffre4.Text = chiffre1d
                    Else
                        calcu.chiffre3.Text = chiffre1d
                        calcu.chiffre4.Text = chiffre3g
                    End If
                    calcu.signe2.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcu.chiffre3.Text = chiffre3g
                        calcu.chiffre4.Text = chiffre1d
                    Else
                        calcu.chiffre3.Text = chiffre1d
                        calcu.chiffre4.Text = chiffre3g
                    End If
                    calcu.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the lower neighbour's number, chiffre4h, with this tile's
            ' bottom-edge number, chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcu.chiffre5.Text = chiffre4h
                    calcu.chiffre6.Text = chiffre1b
                    calcu.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre4h = 9 and chiffre1b = 7 read 9 - 7; chiffre4h = 4 would
                    ' read 7 - 4.
                    If chiffre4h > chiffre1b Then
                        calcu.chiffre5.Text = chiffre4h
                        calcu.chiffre6.Text = chiffre1b
                    Else
                        calcu.chiffre5.Text = chiffre1b
                        calcu.chiffre6.Text = chiffre4h
                    End If
                    calcu.signe3.Text = "-"

                ElseIf operation = 3 Then
                    VBMath.Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcu.chiffre5.Text = chiffre4h
                        calcu.chiffre6.Text = chiffre1b
                    Else
                        calcu.chiffre5.Text = chiffre1b
                        calcu.chiffre6.Text = chiffre4h
                    End If
                    calcu.signe3.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcu.chiffre5.Text = chiffre4h
                        calcu.chiffre6.Text = chiffre1b
                    Else
                        calcu.chiffre5.Text = chiffre1b
                        calcu.chiffre6.Text = chiffre4h
                    End If
                    calcu.signe3.Text = ":"
                End If
            End If

            ' A row whose neighbour did not match is filled with "/" and its result box is
            ' disabled, so it cannot be edited.
            If trd1 = 0 Then
                calcu.chiffre3.Text = "/"
                calcu.chiffre4.Text = "/"
                calcu.resultat2.Text = "/"
                calcu.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcu.chiffre5.Text = "/"
                calcu.chiffre6.Text = "/"
                calcu.resultat3.Text = "/"
                calcu.resultat3.Enabled = False

            End If

            ' total is disabled only when both extra rows are missing. With one or two extra rows
            ' it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcu.total.Text = "/"
                calcu.total.Enabled = False
            End If

            ' When chiffremultiple = 1, the m labels of each row in use get nombrechiffre followed
            ' by " x", so a nombrechiffre of 3 shows "3 x". Labels of rows left out are not
            ' touched.
            If chiffremultiple = 1 Then
                calcu.m1.Text = nombrechiffre & " x"
                calcu.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calcu.m3.Text = nombrechiffre & " x"
                    calcu.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calcu.m5.Text = nombrechiffre & " x"
                    calcu.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If

        ' This left-of-anchor branch runs only when the right-of-anchor scan snapped nothing. It
        ' follows the same steps with the sides swapped.
        If trg1 = 0 Then
            'gauche bas
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    'boucle permettant de recuperer le triangle de la base de donnee 
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same placed-and-above-socle1 filter applies, but this time the
                            ' anchor's left-edge key, ending in g, is read.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                'traduire le nom du triangle trouvé en couleur
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                'recuperer la couleur de la base de donnee
                                couleur_triangle()

                                'si les codes couleur sont identique
                                If triangle40_3.Top - ctrl.Top <= 10 And triangle40_3.Top - ctrl.Top >= -10 And triangle40_3.Left - (ctrl.Left - 30) <= 10 And triangle40_3.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The window above targets the slot 30 pixels left of the
                                    ' anchor. With ctrl.Left = 100 the slot is at 70, so a release
                                    ' at Left 64 gives -6 and passes. The anchor's left-edge
                                    ' colour must be 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then

                                        'recuperer le chiffre du triangle trouvé dans la base de donnee
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the anchor's left-edge number. The first
                                        ' row of this branch pairs it with this tile's right-edge
                                        ' number, chiffre1d.
                                        chiffre2g = chiffreg


                                        'positionner notre triangle mobile a la place du triangle sous lui
                                        triangle40_3.Top = ctrl.Top
                                        ' The tile is snapped exactly 30 pixels left of the anchor
                                        ' on the same Top, so the checks below can use exact
                                        ' equality.
                                        triangle40_3.Left = ctrl.Left - 30

                                        'désactivé le triangle mobile
                                        triangle40_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch of the handler and is
                                        ' never reset to 0 here, so a later drop handled by
                                        ' another branch leaves it as it is.
                                        gauche = 1

                                    Else
                                        triangle40_3.Top = triangle40_2.Top
                                        triangle40_3.Left = triangle40_2.Left
                                        ' As in the first anchor scan, this mismatch rollback
                                        ' moves the tile back without touching Enabled.
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If


                    Next

                Next
            Next
            ' After a left-of-anchor snap, the side neighbour is sought 30 pixels further left.
            ' Its right-edge key, ending in d, must have colour 2 or 4.
            If trg2 = 1 Then
                'derniere lettre gauche
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        'boucle permettant de recuperer le triangle de la base de donnee 
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    'traduire le nom du triangle trouvé en couleur
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    'recuperer la couleur de la base de donnee
                                    couleur_triangle()
                                    ' For example, a moved tile at Left 70 and Top 200 matches a
                                    ' neighbour at Left 40 and Top 200.
                                    If triangle40_3.Left - 30 = ctrl2.Left And triangle40_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then


                                            'recuperer le chiffre du triangle trouvé dans la base de donnee
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is kept for the second row, where it is
                                            ' paired with this tile's left-edge number, chiffre1g.
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            ' The tile was snapped and disabled above, so the
                                            ' rollback restores Enabled along with the position.
                                            triangle40_3.Top = triangle40_2.Top
                                            triangle40_3.Left = triangle40_2.Left
                                            triangle40_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If

                        Next


                    Next
                Next
            End If


            'dernier triangle
            If trg2 = 1 Then
                ' This bottom-neighbour check matches the first branch's: 53 pixels down at the
                ' same Left, colour 3 or 4 on the h key, and the number stored in chiffre4h.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        'boucle permettant de recuperer le triangle de la base de donnee 
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    'traduire le nom du triangle trouvé en couleur
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    'recuperer la couleur de la base de donnee
                                    couleur_triangle()
                                    If triangle40_3.Top + 53 = ctrl3.Top And triangle40_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then

                                            'recuperer le chiffre du triangle trouvé dans la base de donnee
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle40_3.Top = triangle40_2.Top
                                            triangle40_3.Left = triangle40_2.Left
                                            triangle40_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If

                        Next


                    Next
                Next
            End If


            'dernier triangle central
            For h = 1 To 61 Step 1
                ' The occupancy check is repeated here because a left snap moved the tile to a
                ' different spot than the first branch would have used.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    'boucle permettant de recuperer le triangle de la base de donnee 
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The self-exclusion is needed because triangle40_3 is itself
                                ' disabled after a snap and sits at its own position.
                                If triangle40_3.Top = ctrl4.Top And triangle40_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle40_3" Then
                                    triangle40_3.Enabled = True
                                    triangle40_3.Top = triangle40_2.Top
                                    triangle40_3.Left = triangle40_2.Left
                                    triangle40_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If


                    Next

                Next
            Next

            ' This form is built only for a left snap. Its first row pairs the anchor's left-edge
            ' number, chiffre2g, with chiffre1d.
            If trg2 = 1 Then
                'calcul seul
                Dim calcu As New calculseul
                calcu.Show()

                If operation = 1 Then
                    calcu.chiffre1.Text = chiffre2g
                    calcu.chiffre2.Text = chiffre1d
                    calcu.signe1.Text = "+"


                ElseIf operation = 2 Then
                    ' For example, chiffre2g = 5 and chiffre1d = 8 give 8 - 5, while chiffre2g = 9
                    ' gives 9 - 8.
                    If chiffre2g > chiffre1d Then
                        calcu.chiffre1.Text = chiffre2g
                        calcu.chiffre2.Text = chiffre1d
                    Else
                        calcu.chiffre1.Text = chiffre1d
                        calcu.chiffre2.Text = chiffre2g
                    End If
                    calcu.signe1.Text = "-"


                ElseIf operation = 3 Then
                    VBMath.Randomize()
                    ' A random draw of 1 keeps the anchor's number first; a draw of 2 puts this
                    ' tile's number first.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcu.chiffre1.Text = chiffre2g
                        calcu.chiffre2.Text = chiffre1d
                    Else
                        calcu.chiffre1.Text = chiffre1d
                        calcu.chiffre2.Text = chiffre2g
                    End If
                    calcu.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcu.chiffre1.Text = chiffre2g
                        calcu.chiffre2.Text = chiffre1d
                    Else
                        calcu.chiffre1.Text = chiffre1d
                        calcu.chiffre2.Text = chiffre2g
                    End If
                    calcu.signe1.Text = ":"
                End If

                ' The second row pairs the left neighbour's right-edge number, chiffre3d, with
                ' this tile's left-edge number, chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcu.chiffre3.Text = chiffre3d
                        calcu.chiffre4.Text = chiffre1g
                        calcu.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' For example, chiffre3d = 6 against chiffre1g = 8 shows 8 - 6.
                        If chiffre3d > chiffre1g Then
                            calcu.chiffre3.Text = chiffre3d
                            calcu.chiffre4.Text = chiffre1g
                        Else
                            calcu.chiffre3.Text = chiffre1g
                            calcu.chiffre4.Text = chiffre3d
                        End If
                        calcu.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        VBMath.Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcu.chiffre3.Text = chiffre3d
                            calcu.chiffre4.Text = chiffre1g
                        Else
                            calcu.chiffre3.Text = chiffre1g
                            calcu.chiffre4.Text = chiffre3d
                        End If
                        calcu.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcu.chiffre3.Text = chiffre3d
                            calcu.chiffre4.Text = chiffre1g
                        Else
                            calcu.chiffre3.Text = chiffre1g
                            calcu.chiffre4.Text = chiffre3d
                        End If
                        calcu.signe2.Text = ":"


                    End If
                End If


                ' The third row again uses the lower neighbour's chiffre4h with this tile's
                ' chiffre1b, following the same sign rules.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcu.chiffre5.Text = chiffre4h
                        calcu.chiffre6.Text = chiffre1b
                        calcu.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcu.chiffre5.Text = chiffre4h
                            calcu.chiffre6.Text = chiffre1b
                        Else
                            calcu.chiffre5.Text = chiffre1b
                            calcu.chiffre6.Text = chiffre4h
                        End If
                        calcu.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        VBMath.Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcu.chiffre5.Text = chiffre4h
                            calcu.chiffre6.Text = chiffre1b
                        Else
                            calcu.chiffre5.Text = chiffre1b
                            calcu.chiffre6.Text = chiffre4h
                        End If
                        calcu.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcu.chiffre5.Text = chiffre4h
                            calcu.chiffre6.Text = chiffre1b
                        Else
                            calcu.chiffre5.Text = chiffre1b
                            calcu.chiffre6.Text = chiffre4h
                        End If
                        calcu.signe3.Text = ":"

                    End If
                End If

                ' Rows without a matching neighbour are blanked with "/" and their result boxes
                ' disabled, as in the first branch.
                If trd2 = 0 Then
                    calcu.chiffre3.Text = "/"
                    calcu.chiffre4.Text = "/"
                    calcu.resultat2.Text = "/"
                    calcu.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcu.chiffre5.Text = "/"
                    calcu.chiffre6.Text = "/"
                    calcu.resultat3.Text = "/"
                    calcu.resultat3.Enabled = False

                End If

                ' total stays enabled as long as at least one of the two extra rows is in use.
                If trd2 = 0 And trh2 = 0 Then
                    calcu.total.Text = "/"
                    calcu.total.Enabled = False
                End If

                ' The m labels are prefixed only for the first row and for the extra rows that
                ' were filled.
                If chiffremultiple = 1 Then
                    calcu.m1.Text = nombrechiffre & " x"
                    calcu.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calcu.m3.Text = nombrechiffre & " x"
                        calcu.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calcu.m5.Text = nombrechiffre & " x"
                        calcu.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' This branch, where the tile is placed above an anchor, runs only when neither side
        ' branch snapped it.
        If trg1 = 0 And trg2 = 0 Then

            'triangle central bas
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    'boucle permettant de recuperer le triangle de la base de donnee 
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' This uses the same filter on placed tiles above socle1, but here the
                            ' anchor's key ending in h is read.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                'traduire le nom du triangle trouvé en couleur
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                'recuperer la couleur de la base de donnee
                                couleur_triangle()
                                ' The anchor must lie about 53 pixels under the moved tile, at
                                ' about the same Left. With ctrl.Top = 200, a release at Top 150
                                ' gives 150 - 200 + 53 = 3, which is inside the 10 pixel window.
                                If triangle40_3.Top - ctrl.Top + 53 <= 10 And triangle40_3.Top - ctrl.Top + 53 >= -10 And triangle40_3.Left - (ctrl.Left) <= 10 And triangle40_3.Left - (ctrl.Left) >= -10 Then

                                    ' The anchor's colour must be 3 or 4. Its number is kept as
                                    ' chiffre2h and paired with chiffre1b in the first row.
                                    If couleur = 3 Or couleur = 4 Then

                                        'recuperer le chiffre du triangle trouvé dans la base de donnee
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh


                                        'positionner notre triangle mobile a la place du triangle sous lui
                                        triangle40_3.Top = ctrl.Top - 53
                                        triangle40_3.Left = ctrl.Left

                                        'désactivé le triangle mobile
                                        triangle40_3.Enabled = False
                                        ' The tile now sits exactly 53 pixels above the anchor
                                        ' (Top 147 in the example) and is disabled. trg3 = 1
                                        ' selects this branch's form.
                                        trg3 = 1

                                    Else
                                        triangle40_3.Top = triangle40_2.Top
                                        triangle40_3.Left = triangle40_2.Left
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If


                    Next

                Next
            Next

            'derniere lettre central
            If trg3 = 1 Then
                ' After an above-anchor snap, a side neighbour is sought exactly 30 pixels to the
                ' left, using its key ending in d and accepting colour 2 or 4.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        'boucle permettant de recuperer le triangle de la base de donnee 
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    'traduire le nom du triangle trouvé en couleur
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    'recuperer la couleur de la base de donnee
                                    couleur_triangle()
                                    ' For example, a moved tile at Left 100 and Top 147 matches a
                                    ' neighbour at Left 70 and Top 147.
                                    If triangle40_3.Left - 30 = ctrl2.Left And triangle40_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then


                                            'recuperer le chiffre du triangle trouvé dans la base de donnee
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle40_3.Top = triangle40_2.Top
                                            triangle40_3.Left = triangle40_2.Left
                                            triangle40_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If

                        Next


                    Next
                Next
            End If

            'dernier triangle
            If trg3 = 1 Then
                ' Next, a neighbour exactly 30 pixels to the right is checked on its key ending in
                ' g, accepting colour 1 or 4.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        'boucle permettant de recuperer le triangle de la base de donnee 
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    'traduire le nom du triangle trouvé en couleur
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    'recuperer la couleur de la base de donnee
                                    couleur_triangle()
                                    ' For example, a moved tile at Left 100 matches a neighbour at
                                    ' Left 130 on the same Top.
                                    If triangle40_3.Left + 30 = ctrl3.Left And triangle40_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            'recuperer le chiffre du triangle trouvé dans la base de donnee
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            triangle40_3.Top = triangle40_2.Top
                                            triangle40_3.Left = triangle40_2.Left
                                            triangle40_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If

                        Next


                    Next
                Next
            End If

            'dernier triangle central
            For h = 1 To 61 Step 1
                ' The occupancy check runs once more for the above-anchor position before any form
                ' is built.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    'boucle permettant de recuperer le triangle de la base de donnee 
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_3.Top = ctrl4.Top And triangle40_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle40_3" Then
                                    triangle40_3.Enabled = True
                                    triangle40_3.Top = triangle40_2.Top
                                    triangle40_3.Left = triangle40_2.Left
                                    triangle40_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If


                    Next

                Next
            Next

            ' This form is built only for an above-anchor snap. Its first row pairs the anchor's
            ' chiffre2h with this tile's bottom-edge number, chiffre1b.
            If trg3 = 1 Then
                'calcul seul
                Dim calcu As New calculseul
                calcu.Show()

                If operation = 1 Then
                    calcu.chiffre1.Text = chiffre2h
                    calcu.chiffre2.Text = chiffre1b
                    calcu.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' For example, chiffre2h = 4 and chiffre1b = 7 show 7 - 4; equal values put
                    ' chiffre1b first.
                    If chiffre2h > chiffre1b Then
                        calcu.chiffre1.Text = chiffre2h
                        calcu.chiffre2.Text = chiffre1b
                    Else
                        calcu.chiffre1.Text = chiffre1b
                        calcu.chiffre2.Text = chiffre2h
                    End If
                    calcu.signe1.Text = "-"


                ElseIf operation = 3 Then
                    VBMath.Randomize()
                    ' Each times row makes its own draw, so the operand order can differ from row
                    ' to row.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcu.chiffre1.Text = chiffre2h
                        calcu.chiffre2.Text = chiffre1b
                    Else
                        calcu.chiffre1.Text = chiffre1b
                        calcu.chiffre2.Text = chiffre2h
                    End If
                    calcu.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcu.chiffre1.Text = chiffre2h
                        calcu.chiffre2.Text = chiffre1b
                    Else
                        calcu.chiffre1.Text = chiffre1b
                        calcu.chiffre2.Text = chiffre2h
                    End If
                    calcu.signe1.Text = ":"
                End If

                ' When trd3 is set, the second row pairs chiffre3d with this tile's left-edge
                ' number, chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcu.chiffre3.Text = chiffre3d
                        calcu.chiffre4.Text = chiffre1g
                        calcu.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcu.chiffre3.Text = chiffre3d
                            calcu.chiffre4.Text = chiffre1g
                        Else
                            calcu.chiffre3.Text = chiffre1g
                            calcu.chiffre4.Text = chiffre3d
                        End If
                        calcu.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        VBMath.Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcu.chiffre3.Text = chiffre3d
                            calcu.chiffre4.Text = chiffre1g
                        Else
                            calcu.chiffre3.Text = chiffre1g
                            calcu.chiffre4.Text = chiffre3d
                        End If
                        calcu.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcu.chiffre3.Text = chiffre3d
                            calcu.chiffre4.Text = chiffre1g
                        Else
                            calcu.chiffre3.Text = chiffre1g
                            calcu.chiffre4.Text = chiffre3d
                        End If
                        calcu.signe2.Text = ":"
                    End If
                End If


                If trh3 = 1 Then
                    If operation = 1 Then
                        calcu.chiffre5.Text = chiffre4h
                        calcu.chiffre6.Text = chiffre1b
                        calcu.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcu.chiffre5.Text = chiffre4h
                            calcu.chiffre6.Text = chiffre1b
                        Else
                            calcu.chiffre5.Text = chiffre1b
                            calcu.chiffre6.Text = chiffre4h
                        End If
                        calcu.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        VBMath.Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcu.chiffre5.Text = chiffre4h
                            calcu.chiffre6.Text = chiffre1b
                        Else
                            calcu.chiffre5.Text = chiffre1b
                            calcu.chiffre6.Text = chiffre4h
                        End If
                        calcu.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcu.chiffre5.Text = chiffre4h
                            calcu.chiffre6.Text = chiffre1b
                        Else
                            calcu.chiffre5.Text = chiffre1b
                            calcu.chiffre6.Text = chiffre4h
                        End If
                        calcu.signe3.Text = ":"
                    End If
                End If

                ' The second row is blanked with "/" and its result disabled when no side
                ' neighbour matched in this branch.
                If trd3 = 0 Then
                    calcu.chiffre3.Text = "/"
                    calcu.chiffre4.Text = "/"
                    calcu.resultat2.Text = "/"
                    calcu.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcu.chiffre5.Text = "/"
                    calcu.chiffre6.Text = "/"
                    calcu.resultat3.Text = "/"
                    calcu.resultat3.Enabled = False

                End If

                ' total is disabled only when neither the second nor the third row is in use.
                If trd3 = 0 And trh3 = 0 Then
                    calcu.total.Text = "/"
                    calcu.total.Enabled = False
                End If

                ' The m labels are prefixed with nombrechiffre only for the rows that are filled.
                If chiffremultiple = 1 Then
                    calcu.m1.Text = nombrechiffre & " x"
                    calcu.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calcu.m3.Text = nombrechiffre & " x"
                        calcu.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calcu.m5.Text = nombrechiffre & " x"
                        calcu.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' A drop counts only when one of the three anchor scans snapped the tile; every rollback
        ' left the handler earlier, so it never reaches this point. compteur shows the running
        ' total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' When no anchor matched, the tile, which is still enabled because it was never snapped,
        ' goes back to triangle40_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle40_3.Top = triangle40_2.Top
            triangle40_3.Left = triangle40_2.Left
        End If


    End Sub

End Class
