' Handles the release of the tile triangle11_5 on Panel1 and checks whether the drop fits against
' tiles already fixed there. The tile's left, right and bottom edges carry the values 8, 5 and 1.
' Three anchorings are tried in turn: to the right of a fixed tile, to its left, then above it.
' Each scans controls named triangle<n>_<k> and reads edge colours and values through
' couleur_triangle and chiffrage, which exchange data with this handler through variables declared
' outside it. A wrong colour or an overlap sends the tile back to triangle11_2's position and ends
' the handler early. A fit opens one calculseul form, fills its operand rows according to
' operation, starts Timer2 and bumps the placed-tile counter.
Option Strict Off
Option Explicit On
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over the tile. Each call rebuilds its flags, so the outcome
    ''' rests only on the tile's current Top/Left and on which named tiles in Panel1 are disabled at
    ''' that moment.
    ''' </summary>
    Private Sub triangle11_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_5.MouseUpEvent
        ' At most one of these three forms is created per release. The second anchoring runs only
        ' when the first found nothing, and the third only when both earlier ones found nothing,
        ' so the three creation points exclude each other.
        Dim calcul As calculseul
        Dim calcul2, calcul3 As calculseul

        ' A right-button release hides this tile and shows triangle11_6 in front. The rest of the
        ' handler does not run.
        If e.button = 2 Then
            ' Only visibility and z-order change here. Position, Enabled and every flag below are
            ' left as they are, and triangle11_6 appears wherever it already sits. BringToFront
            ' draws it above any overlapping control in Panel1.
            triangle11_5.Visible = False
            triangle11_6.Visible = True
            triangle11_6.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. A release of a button other than left or right
        ' leaves the flag unchanged but still goes through the whole placement check below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared before any scan. trgN records that anchoring N snapped the
        ' tile, trdN that a side neighbour was matched, and trhN that a neighbour below was
        ' matched. The branch choice, the form rows and the counter at the end read only these
        ' flags, so stale values would open a form for a drop that did not fit.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the tile's own edge values: 8 on the left edge, 5 on the right edge and 1 on
        ' the bottom edge. Each calculation row pairs one of them with the value read from the
        ' touching edge of a neighbour.
        chiffre1g = 8
        chiffre1d = 5
        chiffre1b = 1


        ''------------------------------------------------------------------
        ''------------------------------------------------------------------
        ''recherche position droite 
        ''------------------------------------------------------------------
        ''------------------------------------------------------------------
        For a = 1 To 61
            ' Only even suffixes 2, 4 and 6 are tried, giving 61 × 3 = 183 candidate names. Each
            ' name is compared against every control in Panel1, so the cost grows with both
            ' counts.
            For b = 2 To 6 Step 2
                ' Builds a candidate name, for example a = 7 and b = 4 give "triangle7_4". A name
                ' with no control in Panel1 simply matches nothing.
                triangle = "triangle" & a & "_" & b
                ''recherche du triangles coloriés ,placé ,_ désactivé
                For Each ctrl In Panel1.Controls
                    ' Controls are looked up by their Name string rather than by reference, which
                    ' is why every scan below walks the whole Controls collection for each
                    ' candidate name.
                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, which is how placed tiles are marked here
                        ' (this tile is disabled when it snaps). Its Top must also be smaller than
                        ' socle1.Top minus triangle1_1.Height. Tiles resting within one tile
                        ' height of socle1's top, or below it, cannot serve as first anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' le triangle doit être collé au socle

                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' Mid(triangle, 9, 12) drops the eight characters of "triangle" and
                            ' keeps the rest, so "triangle7_4" gives "7_4" and couleur1 becomes
                            ' "coul7_4d". The code sets couleur1 before this call and tests
                            ' couleur after it; the "d" suffix picks the anchor's right edge.
                            couleur_triangle()

                            ' A tolerance of ±10 pixels on both axes around the slot just right of
                            ' the anchor (ctrl.Left + 30). Example: anchor at Top 100, Left 200,
                            ' tile dropped at Top 106, Left 222: 106 − 100 = 6 and 222 − 230 = −8,
                            ' both within range, so the tile counts as touching.
                            If triangle11_5.Top - ctrl.Top <= 10 And triangle11_5.Top - ctrl.Top >= -10 And triangle11_5.Left - (ctrl.Left + 30) <= 10 And triangle11_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' le triangle doit être collé au socle
                                If couleur = 3 Or couleur = 4 Then 'les triangles vertes et jaunes sont acceptés
                                    ' The value is looked up with the same "coul…d" string used
                                    ' for the colour. The code reads chiffred right after
                                    ' chiffrage returns, and that result is kept as the left
                                    ' operand of the first row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snaps the tile exactly onto the slot (Top 100, Left 230 in
                                    ' the example above). The neighbour scans that follow rely on
                                    ' this, because they test positions with exact equality.
                                    triangle11_5.Top = ctrl.Top
                                    triangle11_5.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as placed, like the anchors. It is
                                    ' also why the overlap check further down must skip the tile's
                                    ' own name.
                                    triangle11_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The tile is near an anchor whose right-edge colour is
                                    ' neither 3 nor 4, so it is rejected. It goes back to
                                    ' triangle11_2's spot with Enabled untouched, and the early
                                    ' exit means no form opens and the counter does not change.
                                    triangle11_5.Top = triangle11_2.Top
                                    triangle11_5.Left = triangle11_2.Left

                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next

            Next
            '-------------------------------------------
            ''------------------------------------------------------------------
            ''------------------------------------------------------------------
            ''recherche position droite ,puis gauche enfin en bas
            ''------------------------------------------------------------------
            ''------------------------------------------------------------------
        Next


        ' Runs only after a snap, since the exact-position tests below need the tile on the grid.
        ' Side neighbours are searched among every disabled tile, without the socle1 height limit
        ' used for anchors.
        If trg1 = 1 Then ' le triangle a été posé => traitement droite 

            'triangle 6 min les multiples sont laissés de coté 
            'le triangle est validé pour le jeu

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    ''recherche du triangles coloriés ,placé ,_ désactivé
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the "g" suffix reads the left edge of a tile that might sit
                                ' to the right of this one. That edge touches this tile's right
                                ' edge, whose value is 5.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                ' An exact match is required: the neighbour must be precisely 30
                                ' pixels to the right at the same Top. Tiles placed by the same
                                ' snapping rule land on such offsets.
                                If triangle11_5.Left + 30 = ctrl2.Left And triangle11_5.Top = ctrl2.Top Then
                                    ' le triangle doit être collé à gauche
                                    If couleur = 2 Or couleur = 4 Then 'les triangles vertes et jaunes sont acceptés
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Stored for the second row, where it is paired with
                                        ' chiffre1d (5).
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The tile was disabled when it snapped, so it is
                                        ' re-enabled here before being sent back. Otherwise it
                                        ' would stay locked away from its slot. trg1 stays 1, but
                                        ' the early exit means nothing downstream reads it.
                                        triangle11_5.Top = triangle11_2.Top
                                        triangle11_5.Left = triangle11_2.Left
                                        triangle11_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next

                Next
                '------------------------------------------------------------------------
            Next


        End If '--f trg1 = 1 

        ' Third check for the same snapped tile: a tile directly below it, whose "h" edge meets
        ' this tile's bottom edge (value 1).
        If trg1 = 1 Then ''------------------------------------------------------------------
            ''------------------------------------------------------------------
            ''------------------------------------------------------------------
            ''recherche position bas 
            ''------------------------------------------------------------------
            ''------------------------------------------------------------------

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    ''recherche du triangles coloriés ,placé ,_ désactivé
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' The vertical step between rows is 53 pixels, against 30
                                ' horizontally. With the tile at Top 100, a tile below must have
                                ' Top 153 and the same Left.
                                If triangle11_5.Top + 53 = ctrl3.Top And triangle11_5.Left = ctrl3.Left Then
                                    ' le triangle doit être collé en bas
                                    If couleur = 1 Or couleur = 4 Then 'les triangles verts et jaunes sont acceptés
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' Kept for the third row, paired with chiffre1b (1).
                                        ' Colour 1 or 4 is accepted here; 4 is accepted on every
                                        ' edge in all three anchorings.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' Same rollback as for a mismatched side neighbour:
                                        ' re-enable, return to triangle11_2's position and stop
                                        ' before any form is created.
                                        triangle11_5.Top = triangle11_2.Top
                                        triangle11_5.Left = triangle11_2.Left
                                        triangle11_5.Enabled = True

                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next

                Next
            Next
        End If


        ''---------------------------------------------------------------------
        ''---------------------------------------------------------------------
        ' ''tout les triangles sont correctement positionnés 
        ''---------------------------------------------------------------------
        ''---------------------------------------------------------------------


        ''------------------------------------------------------------------
        ''check du résultat triangle remis à sa place 
        ''------------------------------------------------------------------
        For h = 1 To 61
            ' Odd suffixes 1, 3 and 5 are scanned here, unlike the even ones used for anchors.
            ' This range includes triangle11_5 itself (h = 11, i = 5).
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                ''recherche du triangles coloriés ,placé ,_ désactivé
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Detects a drop exactly on top of another disabled tile. The name
                            ' test is needed because the snapped tile is itself disabled and
                            ' always shares its own position, so without it every successful snap
                            ' would be undone here.
                            If triangle11_5.Top = ctrl4.Top And triangle11_5.Left = ctrl4.Left And ctrl4.Name <> "triangle11_5" Then
                                'triangle à sa place 
                                triangle11_5.Enabled = True
                                ' Undoes the snap: the tile is enabled again and moved to
                                ' triangle11_2's position, and the exit skips the form and the
                                ' counter. The check runs even when trg1 is 0, but an unsnapped
                                ' tile only trips it if it sits exactly on such a tile.
                                triangle11_5.Top = triangle11_2.Top
                                triangle11_5.Left = triangle11_2.Left
                                triangle11_5.Enabled = True

                                Exit Sub
                            End If

                        End If
                    End If
                Next

            Next

        Next

        ' Builds the result form for the right-of-anchor case. The three rows pair the anchor's
        ' right edge with 8, the right neighbour's left edge with 5, and the lower neighbour's top
        ' edge with 1.
        If trg1 = 1 Then 'traitement droite droite

            ' A new form is created on each successful drop, so earlier calculseul windows stay
            ' open alongside it.
            calcul = New calculseul

            calcul.Show()
            ' Timer2 and valide are set only on a successful placement. The three branches do the
            ' same, so whatever reads valide sees "1" after any accepted drop.
            Timer2.Enabled = True
            valide.Text = "1"

            'calcul 1 
            If operation = 1 Then
                ' Addition keeps a fixed order: the anchor's value first, then this tile's left
                ' value, for example "3 + 8".
                calcul.chiffre1.Text = chiffre2d ' cela remet les nombres origines 
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the operand that compares greater with > goes first. For
                ' example, chiffre2d = 3 and chiffre1g = 8 give 3 > 8 false, so the row reads "8 -
                ' 3".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then

                Randomize()
                ' Rnd() returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example Rnd() = 0.7 gives Int(2.4) = 2, which puts this tile's value
                ' first.
                mul = Int((2 * Rnd()) + 1) 'cela détermine L'ORDRE DES NOMBRES À multiplier 

                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division orders its operands like subtraction, greater first by the >
                ' comparison, so "8 : 3" rather than "3 : 8".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"

            End If

            ' Row two is filled only if a right neighbour was matched. Its left edge value is
            ' paired with this tile's right edge value 5, using the same ordering rules as row
            ' one.
            If trd1 = 1 Then 'traitement 
                'calcul 2
                If operation = 1 Then
                    ' Addition order for row two: the neighbour's value first, then this tile's 5.
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = ":"
                End If

                'fin de la condition trd1 = 1
            End If

            ' Row three is filled only when a tile was found directly below. Its value is paired
            ' with this tile's bottom value 1 under the same operation rules.
            If trh1 = 1 Then

                'calcul 3
                If operation = 1 Then
                    ' For example chiffre4h = 6 gives "6 + 1", and with operation 2 it gives "6 -
                    ' 1" because 6 > 1.
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If

                    calcul.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If

                    calcul.signe3.Text = ":"

                End If

                ' end condition trh1 = 1
            End If
            ' Rows without a neighbour are blanked with "/" and their answer box is disabled, so
            ' only rows with two real operands can be answered.
            If trd1 = 0 Then ' pas de chiffre en droite 
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then ' pas de chiffre en bas 
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' With neither neighbour present only row one is live, so the total box is blanked and
            ' locked as well. With one neighbour the total stays usable.
            If trd1 = 0 And trh1 = 0 Then ' pas de chiffre multiple à droite et en bas 
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If


            ''traitement des chiffre multiples 

            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each operand in a live row gets a multiplier label,
                ' for example nombrechiffre = 3 gives "3 x". Rows two and three are labelled only
                ' when their neighbour exists, matching the "/" blanking above.
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If

            End If


        End If '--fin de la condition trg1 


        'traitement trg2 qui est trg2 après que trg1 = 0 

        If trg1 = 0 Then

            ' Second anchoring, tried only when the first found no anchor in range; a wrong colour
            ' there would already have exited. The tile is therefore still at its drop position,
            ' and it is now tested as sitting to the left of an anchor.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    ''recherche du triangles coloriés ,placé ,_ désactivé
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same anchor rule as in the first anchoring: disabled, and more
                            ' than one tile height above socle1's top.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' le triangle doit être collé au socle

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target slot is 30 pixels left of the anchor, with the same
                                ' ±10 tolerance. Example: anchor at Left 200 gives a target of
                                ' 170, and a drop at Left 163 gives 163 − 170 = −7, which is in
                                ' range.
                                If triangle11_5.Top - ctrl.Top <= 10 And triangle11_5.Top - ctrl.Top >= -10 And triangle11_5.Left - (ctrl.Left - 30) <= 10 And triangle11_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' le triangle doit être collé au socle
                                    If couleur = 2 Or couleur = 4 Then 'les triangles vertes et jaunes sont acceptés
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's left edge ("g", colour 2 or 4) touches this
                                        ' tile's right edge, so its value will be paired with
                                        ' chiffre1d (5) in row one.
                                        chiffre2g = chiffreg
                                        triangle11_5.Top = ctrl.Top
                                        triangle11_5.Left = ctrl.Left - 30
                                        triangle11_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and nothing in this
                                        ' handler resets it. Whatever reads it outside this method
                                        ' sees 1 after any left-side snap.
                                        gauche = 1

                                    Else
                                        ' Rejected for colour. Unlike the neighbour checks, this
                                        ' path has not disabled the tile yet, so only the position
                                        ' is restored.
                                        triangle11_5.Top = triangle11_2.Top
                                        triangle11_5.Left = triangle11_2.Left

                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
                '-------------------------------------------
                ''------------------------------------------------------------------
                ''------------------------------------------------------------------
                ''recherche position droite ,puis gauche enfin en bas
                ''------------------------------------------------------------------
                ''------------------------------------------------------------------
            Next

            ' The neighbour scans for the left-of-anchor case. Both run only after the tile has
            ' snapped to the grid.
            If trg2 = 1 Then ' le triangle a été posé => traitement droite 

                'triangle 6 min les multiples sont laissés de coté 
                'le triangle est validé pour le jeu

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        ''recherche du triangles coloriés ,placé ,_ désactivé
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' Now the right edge ("d") of a possible neighbour is read,
                                    ' because that neighbour would sit to the left and touch this
                                    ' tile's left edge (8).
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    ' A neighbour must be exactly 30 pixels to the left at the
                                    ' same Top. Example: tile at Left 170 needs a neighbour at
                                    ' Left 140.
                                    If triangle11_5.Left - 30 = ctrl2.Left And triangle11_5.Top = ctrl2.Top Then
                                        ' le triangle doit être collé à gauche
                                        If couleur = 3 Or couleur = 4 Then 'les triangles vertes et jaunes sont acceptés
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' Kept for row two of the second form, paired with
                                            ' chiffre1g (8).
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Mismatched colour: undo the snap by re-enabling the
                                            ' tile and returning it to triangle11_2's position,
                                            ' then stop.
                                            triangle11_5.Top = triangle11_2.Top
                                            triangle11_5.Left = triangle11_2.Left
                                            triangle11_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next

                    Next
                    '------------------------------------------------------------------------
                Next


            End If '--f trg2 = 1 
            ' The check below is identical to the first anchoring's: a tile 53 pixels lower at the
            ' same Left, read through its "h" edge.
            If trg2 = 1 Then ''------------------------------------------------------------------
                ''------------------------------------------------------------------
                ''------------------------------------------------------------------
                ''recherche position bas 
                ''------------------------------------------------------------------
                ''------------------------------------------------------------------

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        ''recherche du triangles coloriés ,placé ,_ désactivé
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    ' For example, with the tile snapped to Top 100, Left 170, a
                                    ' tile at Top 153, Left 170 is the one looked for.
                                    If triangle11_5.Top + 53 = ctrl3.Top And triangle11_5.Left = ctrl3.Left Then
                                        ' le triangle doit être collé en bas
                                        If couleur = 1 Or couleur = 4 Then 'les triangles verts et jaunes sont acceptés
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            ' chiffre4h is shared by all three anchorings. Only
                                            ' the branch that runs on this release sets it before
                                            ' it is read.
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle11_5.Top = triangle11_2.Top
                                            triangle11_5.Left = triangle11_2.Left
                                            triangle11_5.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next

                    Next
                Next
            End If


            ''---------------------------------------------------------------------
            ''---------------------------------------------------------------------
            ' ''tout les triangles sont correctement positionnés 
            ''---------------------------------------------------------------------
            ''---------------------------------------------------------------------


            ''------------------------------------------------------------------
            ''check du résultat triangle remis à sa place 
            ''------------------------------------------------------------------
            For h = 1 To 61
                ' The overlap check is repeated for this anchoring, because the tile may have
                ' moved onto the grid since the first check ran. It uses the same odd suffixes and
                ' self-exclusion.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    ''recherche du triangles coloriés ,placé ,_ désactivé
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' A snapped tile lying exactly on another disabled tile is sent
                                ' back. The own-name test keeps the tile from matching itself.
                                If triangle11_5.Top = ctrl4.Top And triangle11_5.Left = ctrl4.Left And ctrl4.Name <> "triangle11_5" Then
                                    'triangle à sa place 
                                    triangle11_5.Enabled = True
                                    triangle11_5.Top = triangle11_2.Top
                                    triangle11_5.Left = triangle11_2.Left
                                    triangle11_5.Enabled = True

                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                Next

            Next

            ' Result form for the left-of-anchor case. Row one pairs the anchor's left edge with
            ' 5, row two the left neighbour's right edge with 8, and row three the lower neighbour
            ' with 1.
            If trg2 = 1 Then

                calcul2 = New calculseul

                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                'calcul 1 
                If operation = 1 Then
                    ' Fixed order for addition: anchor value first, then 5, for example "4 + 5".
                    calcul2.chiffre1.Text = chiffre2g ' cela remet les nombres origines 
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Greater-first ordering. For example chiffre2g = 9 against 5 gives "9 - 5",
                    ' while 2 against 5 gives "5 - 2".
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    ' Random operand order for multiplication. It yields 1 or 2 as traced in the
                    ' first form.
                    mul = Int((2 * Rnd()) + 1) 'cela détermine L'ORDRE DES NOMBRES À multiplier 

                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    ' Division orders operands like subtraction.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = ":"

                End If

                ' Row two of this form uses chiffre3d, the right-edge value of the neighbour on
                ' the left, against this tile's 8.
                If trd2 = 1 Then 'traitement 
                    'calcul 2
                    If operation = 1 Then
                        ' For example chiffre3d = 4 gives "4 + 8".
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Greater-first again, so 4 against 8 gives "8 - 4".
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = ":"
                    End If

                    'fin de la condition trd2 = 1
                End If

                ' The lower neighbour row works exactly as in the first form, with this tile's
                ' bottom value 1 as the partner.
                If trh2 = 1 Then

                    'calcul 3
                    If operation = 1 Then
                        ' For example chiffre4h = 2 gives "2 + 1".
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If

                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If

                        calcul2.signe3.Text = ":"

                    End If

                    ' end condition trh2 = 1
                End If
                ' A missing side neighbour blanks row two and locks its answer box.
                If trd2 = 0 Then ' pas de chiffre en droite 
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If

                ' The same blanking applies to row three when nothing was matched below.
                If trh2 = 0 Then ' pas de chiffre en bas 
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If

                ' With only the anchor row live, the total is blanked and disabled too.
                If trd2 = 0 And trh2 = 0 Then ' pas de chiffre multiple à droite et en bas 
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If


                ''traitement des chiffre multiples 

                If chiffremultiple = 1 Then
                    ' Multiplier labels as in the first form, applied only to the rows that are
                    ' filled.
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If
        End If '--fin de la condition trg1 = 0 

        'use trg1 = 0 et trg2 = 0 donc trg3

        If trg1 = 0 And trg2 = 0 Then

            ' Third anchoring, reached only when neither side placement found an anchor in range.
            ' It tests whether the tile sits directly above a fixed tile.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    ''recherche du triangles coloriés ,placé ,_ désactivé
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The anchor rule is unchanged: disabled, and above socle1's top by
                            ' more than triangle1_1's height.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' le triangle doit être collé au socle

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                ' The "h" suffix reads the anchor's top edge, which would touch
                                ' this tile's bottom edge (1).
                                couleur_triangle()

                                ' The target Top is ctrl.Top − 53 at the same Left. Example:
                                ' anchor Top 300, drop at Top 250 gives 250 − 300 + 53 = 3, in
                                ' range, and Left 205 against 200 gives 5, in range.
                                If triangle11_5.Top - ctrl.Top + 53 <= 10 And triangle11_5.Top - ctrl.Top + 53 >= -10 And triangle11_5.Left - ctrl.Left <= 10 And triangle11_5.Left - ctrl.Left >= -10 Then
                                    ' le triangle doit être collé au socle
                                    If couleur = 1 Or couleur = 4 Then 'les triangles vertes et jaunes sont acceptés
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' Stored for row one of the third form, paired with
                                        ' chiffre1b (1).
                                        chiffre2h = chiffreh
                                        ' Snaps the tile one row above the anchor; in the example
                                        ' above the tile moves to Top 247, Left 200.
                                        triangle11_5.Top = ctrl.Top - 53
                                        triangle11_5.Left = ctrl.Left
                                        ' Marks the tile as placed, as in the other anchorings.
                                        ' The overlap check below therefore again excludes the
                                        ' tile's own name.
                                        triangle11_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' Rejected for colour before any snap, so only the
                                        ' position is restored before the early exit.
                                        triangle11_5.Top = triangle11_2.Top
                                        triangle11_5.Left = triangle11_2.Left

                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
                '-------------------------------------------
                ''------------------------------------------------------------------
                ''------------------------------------------------------------------
                ''recherche position droite ,puis gauche enfin en bas
                ''------------------------------------------------------------------
                ''------------------------------------------------------------------
            Next

            ' Side-neighbour scans for the above-anchor case. As in the other cases, they need the
            ' tile already snapped.
            If trg3 = 1 Then ' le triangle a été posé => traitement droite 

                'triangle 6 min les multiples sont laissés de coté 
                'le triangle est validé pour le jeu

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        ''recherche du triangles coloriés ,placé ,_ désactivé
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' The "d" suffix reads the right edge of a possible neighbour
                                    ' on the left, which touches this tile's 8.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    ' Exact test: a neighbour 30 pixels to the left on the same
                                    ' row.
                                    If triangle11_5.Left - 30 = ctrl2.Left And triangle11_5.Top = ctrl2.Top Then
                                        ' le triangle doit être collé à gauche
                                        If couleur = 3 Or couleur = 4 Then 'les triangles vertes et jaunes sont acceptés
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' Kept for row two of the third form, paired with
                                            ' chiffre1g (8).
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' Mismatched colour: re-enable the tile, send it back
                                            ' to triangle11_2's position and stop.
                                            triangle11_5.Top = triangle11_2.Top
                                            triangle11_5.Left = triangle11_2.Left
                                            triangle11_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next

                    Next
                    '------------------------------------------------------------------------
                Next


            End If '--f trg3 = 1 
            ' Second side scan, this time for a neighbour on the right.
            If trg3 = 1 Then ''------------------------------------------------------------------
                ''------------------------------------------------------------------
                ''------------------------------------------------------------------
                ''recherche position droite 
                ''------------------------------------------------------------------
                ''------------------------------------------------------------------

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        ''recherche du triangles coloriés ,placé ,_ désactivé
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    ' The "g" suffix reads the left edge of a neighbour on the
                                    ' right, which touches this tile's 5.
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' A neighbour must sit exactly 30 pixels to the right on the
                                    ' same row, with colour 2 or 4.
                                    If triangle11_5.Left + 30 = ctrl3.Left And triangle11_5.Top = ctrl3.Top Then
                                        ' le triangle doit être collé à droite
                                        If couleur = 2 Or couleur = 4 Then 'les triangles verts et jaunes sont acceptés
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            ' Rollback as in every neighbour mismatch: the tile
                                            ' was disabled on snap, so it is re-enabled first.
                                            triangle11_5.Top = triangle11_2.Top
                                            triangle11_5.Left = triangle11_2.Left
                                            triangle11_5.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next

                    Next
                Next
            End If


            ''---------------------------------------------------------------------
            ''---------------------------------------------------------------------
            ' ''tout les triangles sont correctement positionnés 
            ''---------------------------------------------------------------------
            ''---------------------------------------------------------------------


            ''------------------------------------------------------------------
            ''check du résultat triangle remis à sa place 
            ''------------------------------------------------------------------
            For h = 1 To 61
                ' Final overlap check for this anchoring, with the same odd suffixes and
                ' self-exclusion as before.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    ''recherche du triangles coloriés ,placé ,_ désactivé
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' A snapped tile sitting exactly on another disabled tile is
                                ' returned, and the handler stops before the form is built.
                                If triangle11_5.Top = ctrl4.Top And triangle11_5.Left = ctrl4.Left And ctrl4.Name <> "triangle11_5" Then
                                    'triangle à sa place 
                                    triangle11_5.Enabled = True
                                    triangle11_5.Top = triangle11_2.Top
                                    triangle11_5.Left = triangle11_2.Left
                                    triangle11_5.Enabled = True

                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                Next

            Next

            ' Result form for the above-anchor case. Row one pairs the anchor's top-edge value
            ' with this tile's bottom value 1.
            If trg3 = 1 Then

                calcul3 = New calculseul

                calcul3.Show()
                Timer2.Enabled = True
                ' Same success signals as the other two branches.
                valide.Text = "1"

                'calcul 1 
                If operation = 1 Then
                    ' Addition order: anchor value first, then 1, for example "7 + 1".
                    calcul3.chiffre1.Text = chiffre2h ' cela remet les nombres origines 
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Greater-first ordering, so 7 against 1 gives "7 - 1".
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    ' Random operand order for multiplication, 1 or 2 as traced in the first form.
                    mul = Int((2 * Rnd()) + 1) 'cela détermine L'ORDRE DES NOMBRES À multiplier 

                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If

                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    ' Division orders operands like subtraction.
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If

                    calcul3.signe1.Text = ":"

                End If

                ' Row two pairs chiffre3d, read from a left neighbour, with this tile's 8.
                If trd3 = 1 Then 'traitement 
                    'calcul 2
                    If operation = 1 Then
                        ' For example chiffre3d = 6 gives "6 + 8".
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = ":"
                    End If

                    'fin de la condition trd3 = 1
                End If

                If trh3 = 1 Then

                    'calcul 3
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If

                        calcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If

                        calcul3.signe3.Text = ":"

                    End If

                    ' end condition trh3 = 1
                End If
                ' Without a side neighbour, row two of this form is blanked and locked.
                If trd3 = 0 Then ' pas de chiffre en droite 
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then ' pas de chiffre en bas 
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If

                ' Blanks and disables the total when neither later row is live.
                If trd3 = 0 And trh3 = 0 Then ' pas de chiffre multiple à droite et en bas 
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If


                ''traitement des chiffre multiples 

                If chiffremultiple = 1 Then
                    ' Multiplier labels follow the same rule as in the other two forms.
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If

        End If

        ' The counter rises only when some anchoring snapped the tile and no later check exited
        ' early. A release that fits nowhere leaves it unchanged.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' Reached when no early exit happened and no anchor was in range, so the tile goes back to
        ' triangle11_2's position. Enabled is not changed here, and no branch disabled the tile on
        ' this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle11_5.Top = triangle11_2.Top
            triangle11_5.Left = triangle11_2.Left
            ''end analyse position 
            ''end decodage et calcul
        End If
    End Sub
End Class
