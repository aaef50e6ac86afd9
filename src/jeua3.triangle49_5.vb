' Handles the release of the draggable triangle piece triangle49_5: a right click swaps it for
' triangle49_6, and any other release tests the drop point against triangles already placed
' (disabled) in Panel1. Three anchorings are tried in order: this piece to the right of a placed
' triangle, then to its left, then above it. The first one found within 10 pixels snaps the piece
' into place and disables it, and further placed neighbours that line up exactly add more operand
' pairs. A colour mismatch, or landing exactly on an odd-column triangle, sends the piece back to
' triangle49_2's position and ends the handler. A snap opens a calculseul window filled with up to
' three operand pairs and the sign set by operation, then bumps the piece counter. Data moves
' through form-level state: couleur1 and chiffre are set just before couleur_triangle() and
' chiffrage(), and couleur, chiffreg, chiffred and chiffreh are read right after those calls.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the whole drop logic in one pass. Every rejection ends with Exit Sub, so on those paths
    ''' the counter at the end is never reached and no calculation window opens.
    ''' </summary>
    Private Sub triangle49_5_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_5.MouseUpEvent
        ' e.button uses the ActiveX values: 1 is the left button and 2 the right. A right click
        ' swaps this piece for triangle49_6, and the snap search below does not run afterwards.
        If e.button = 2 Then
            triangle49_5.Visible = False
            triangle49_6.Visible = True
            ' Brings the swapped-in piece in front of its siblings in the panel's z-order, so it
            ' is drawn over any triangle it overlaps.
            triangle49_6.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only the left button clears the drag flag. A release with any other button besides 2
            ' (the right button, handled above) skips this line but still runs the full snap
            ' search.
            _mouseDown = False
        End If

        ' These nine flags record what this drop achieved. trg1, trg2 and trg3 mark which of the
        ' three anchorings snapped, and the trd and trh flags mark extra neighbours found beside
        ' or below. They are cleared on every release so a previous drop cannot open a window or
        ' add to the count.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixes this piece's own edge numbers: left edge 1, right edge 8, bottom edge 2. Each
        ' calculation row pairs one of them with the number on the touching edge of a placed
        ' neighbour.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1b = 2



        ' First anchoring: looks for a placed triangle with this piece sitting on its right. Names
        ' are built for rows 1 to 61 and even columns 2, 4 and 6, and each name is compared
        ' against every control in Panel1. The cost is therefore 183 names times the number of
        ' panel controls.
        For a = 1 To 61 'lignes
            For b = 2 To 6 Step 2 'colonnes
                ' traitement de la variable triangle
                triangle = "triangle" + CType(a, String) + "_" + CType(b, String)

                ' énumère chaque contrôle du conteneur
                For Each ctrl In Panel1.Controls

                    ' vérifie s'il s'agit d'un triangle
                    If ctrl.Name = triangle Then
                        ' Only disabled (already placed) triangles qualify as anchors, and only if
                        ' their Top lies more than one triangle1_1 height above socle1's Top.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_4" gives "12_4" and couleur1 becomes "coul12_4d". The
                            ' "d" picks the neighbour's right edge, the side this piece would
                            ' touch.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle() works from couleur1, and the test below reads
                            ' couleur. The assignment must therefore come before this call, and
                            ' the call before the colour check.
                            couleur_triangle()

                            ' Accepts the drop when both offsets lie within ±10. Example: with the
                            ' anchor at Top 100 and Left 200, the target is Left 230. A drop at
                            ' Top 106 and Left 224 gives differences 6 and -6, so it snaps to Top
                            ' 100 and Left 230.
                            If triangle49_5.Top - ctrl.Top <= 10 And triangle49_5.Top - ctrl.Top >= -10 And triangle49_5.Left - (ctrl.Left + 30) <= 10 And triangle49_5.Left - (ctrl.Left + 30) >= -10 Then ' tolérance à 10 pixels
                                'chiffrage du triangle3 droit
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre takes the same edge key as couleur1, so chiffrage()
                                    ' can produce chiffred, the number on the anchor's right edge.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    ' chiffre2d holds the anchor's right-edge number. It becomes
                                    ' the first operand of row 1, against chiffre1g, this piece's
                                    ' left edge.
                                    chiffre2d = chiffred
                                    ' Moves the piece onto the exact grid offset (30 pixels right
                                    ' of the anchor). The later neighbour searches rely on this,
                                    ' because they compare positions with strict equality.
                                    triangle49_5.Top = ctrl.Top
                                    triangle49_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the state
                                    ' every search in this handler tests for on other triangles.
                                    triangle49_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch on the touching edge rejects the drop: the
                                    ' piece returns to triangle49_2's position and the handler
                                    ' stops, with no window and no count.
                                    triangle49_5.Top = triangle49_2.Top
                                    triangle49_5.Left = triangle49_2.Left
                                    Exit Sub
                                End If

                            End If

                        End If

                    End If

                Next

            Next
        Next

        ' Extra neighbours are looked for only once the first anchoring has snapped, because the
        ' exact offsets below assume the piece now sits on the grid.
        If trg1 = 1 Then
            For c = 1 To 61 'lignes
                For d = 2 To 6 Step 2 'colonnes
                    ' traitement de la variable triangle
                    triangle2 = "triangle" + CType(c, String) + "_" + CType(d, String)

                    ' énumère chaque contrôle du conteneur
                    For Each ctrl2 In Panel1.Controls

                        ' vérifie s'il s'agit d'un triangle
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The "g" suffix reads the left edge of each candidate, the side
                                ' that faces this piece when the candidate sits 30 pixels to its
                                ' right.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                ' Strict equality works because placed triangles sit on snapped
                                ' positions. For example, this piece at Left 230 matches a
                                ' triangle at Left 260 with the same Top.
                                If triangle49_5.Left + 30 = ctrl2.Left And triangle49_5.Top = ctrl2.Top Then
                                    'chiffrage du triangle3 gauche
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On a mismatch the piece is re-enabled as well as sent
                                        ' home, because the snap above had already disabled it.
                                        triangle49_5.Top = triangle49_2.Top
                                        triangle49_5.Left = triangle49_2.Left
                                        triangle49_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If


                            End If

                        End If

                    Next

                Next
            Next

            ' Looks for a placed triangle directly below, exactly 53 pixels lower with the same
            ' Left, which touches this piece's bottom edge.
            For f = 1 To 61 'lignes
                For g = 2 To 6 Step 2 'colonnes
                    ' traitement de la variable triangle
                    triangle3 = "triangle" + CType(f, String) + "_" + CType(g, String)

                    ' énumère chaque contrôle du conteneur
                    For Each ctrl3 In Panel1.Controls

                        ' vérifie s'il s'agit d'un triangle
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The "h" suffix reads the candidate's edge that faces up toward
                                ' this piece.
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()

                                ' 53 is the vertical grid step used throughout. A piece at Top 100
                                ' matches a triangle at Top 153.
                                If triangle49_5.Top + 53 = ctrl3.Top And triangle49_5.Left = ctrl3.Left Then
                                    'chiffrage du triangle3 bas
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle49_5.Top = triangle49_2.Top
                                        triangle49_5.Left = triangle49_2.Left
                                        triangle49_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If


                            End If

                        End If

                    Next
                Next
            Next
        End If

        ' recherche déplacement haut
        For h = 1 To 61 'lignes
            ' Overlap check over the odd columns 1, 3 and 5. A placed triangle at exactly this
            ' piece's position means the spot is taken. Because triangle49_5 itself falls in an
            ' odd column, the name test keeps the piece from matching itself.
            For i = 1 To 5 Step 2 'colonnes
                ' traitement de la variable triangle
                triangle4 = "triangle" + CType(h, String) + "_" + CType(i, String)

                ' énumère chaque contrôle du conteneur
                For Each ctrl4 In Panel1.Controls

                    ' vérifie s'il s'agit d'un triangle
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' This check runs even when no anchoring succeeded, so dropping
                            ' exactly onto a placed odd-column triangle also sends the piece home.
                            If triangle49_5.Top = ctrl4.Top And triangle49_5.Left = ctrl4.Left And ctrl4.Name <> "triangle49_5" Then
                                triangle49_5.Enabled = True
                                triangle49_5.Top = triangle49_2.Top
                                triangle49_5.Left = triangle49_2.Left
                                ' The piece stays enabled so it can be dragged again. The snap
                                ' flags already set are discarded, since the handler ends before
                                ' the window and the counter.
                                triangle49_5.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If

                Next

            Next
        Next


        ' recherche terminée
        'si un triangle est libéré
        
        If trg1 = 1 Then
            'calcul en haut du triangle
            Dim fenêtre As New calculseul()
            ' The window is shown first and then filled. Its fields are updated while it is
            ' already visible.
            fenêtre.Show()

            ' operation selects the sign: 1 addition, 2 subtraction, 3 multiplication, 4 division.
            ' Any other value leaves row 1's fields and sign unchanged.
            If operation = 1 Then
                fenêtre.chiffre1.Text = chiffre2d
                fenêtre.chiffre2.Text = chiffre1g
                fenêtre.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the difference is never negative.
                ' With chiffre2d = 3 and chiffre1g = 1 the row reads 3 - 1. Equal values take the
                ' Else branch, which gives the same numbers.
                If chiffre2d > chiffre1g Then
                    fenêtre.chiffre1.Text = chiffre2d
                    fenêtre.chiffre2.Text = chiffre1g
                Else
                    fenêtre.chiffre1.Text = chiffre1g
                    fenêtre.chiffre2.Text = chiffre2d
                End If
                fenêtre.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Rnd returns a value in [0, 1), so 2 * Rnd + 1
                ' lies in [1, 3) and Int yields 1 or 2, choosing the operand order with equal
                ' odds.
                Randomize()
                mul = Int((2 * Rnd()) + 1) ' un chiffre
                If mul = 1 Then
                    fenêtre.chiffre1.Text = chiffre2d
                    fenêtre.chiffre2.Text = chiffre1g
                Else
                    fenêtre.chiffre1.Text = chiffre1g
                    fenêtre.chiffre2.Text = chiffre2d
                End If
                fenêtre.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division also puts the larger number first, the same way subtraction does.
                If chiffre2d > chiffre1g Then
                    fenêtre.chiffre1.Text = chiffre2d
                    fenêtre.chiffre2.Text = chiffre1g
                Else
                    fenêtre.chiffre1.Text = chiffre1g
                    fenêtre.chiffre2.Text = chiffre2d
                End If
                fenêtre.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right-hand neighbour was found. It pairs that
            ' neighbour's left-edge number chiffre3g with this piece's right edge chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenêtre.chiffre3.Text = chiffre3g
                    fenêtre.chiffre4.Text = chiffre1d
                    fenêtre.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenêtre.chiffre3.Text = chiffre3g
                        fenêtre.chiffre4.Text = chiffre1d
                    Else
                        fenêtre.chiffre3.Text = chiffre1d
                        fenêtre.chiffre4.Text = chiffre3g
                    End If
                    fenêtre.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) ' un chiffre
                    If mul = 1 Then
                        fenêtre.chiffre3.Text = chiffre3g
                        fenêtre.chiffre4.Text = chiffre1d
                    Else
                        fenêtre.chiffre3.Text = chiffre1d
                        fenêtre.chiffre4.Text = chiffre3g
                    End If
                    fenêtre.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenêtre.chiffre3.Text = chiffre3g
                        fenêtre.chiffre4.Text = chiffre1d
                    Else
                        fenêtre.chiffre3.Text = chiffre1d
                        fenêtre.chiffre4.Text = chiffre3g
                    End If
                    fenêtre.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when a triangle was found below. It pairs that triangle's edge
            ' number chiffre4h with this piece's bottom edge chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenêtre.chiffre5.Text = chiffre4h
                    fenêtre.chiffre6.Text = chiffre1b
                    fenêtre.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        fenêtre.chiffre5.Text = chiffre4h
                        fenêtre.chiffre6.Text = chiffre1b
                    Else
                        fenêtre.chiffre5.Text = chiffre1b
                        fenêtre.chiffre6.Text = chiffre4h
                    End If
                    fenêtre.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) ' un chiffre
                    If mul = 1 Then
                        fenêtre.chiffre5.Text = chiffre4h
                        fenêtre.chiffre6.Text = chiffre1b
                    Else
                        fenêtre.chiffre5.Text = chiffre1b
                        fenêtre.chiffre6.Text = chiffre4h
                    End If
                    fenêtre.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        fenêtre.chiffre5.Text = chiffre4h
                        fenêtre.chiffre6.Text = chiffre1b
                    Else
                        fenêtre.chiffre5.Text = chiffre1b
                        fenêtre.chiffre6.Text = chiffre4h
                    End If
                    fenêtre.signe3.Text = ":"
                End If
            End If

            ' Rows with no neighbour get "/" in every field, and their result box is disabled so
            ' nothing can be typed there.
            If trd1 = 0 Then
                fenêtre.chiffre3.Text = "/"
                fenêtre.chiffre4.Text = "/"
                fenêtre.resultat2.Text = "/"
                fenêtre.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                fenêtre.chiffre5.Text = "/"
                fenêtre.chiffre6.Text = "/"
                fenêtre.resultat3.Text = "/"
                fenêtre.resultat3.Enabled = False
            End If

            ' When row 1 is the only row, the total field is also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                fenêtre.total.Text = "/"
                fenêtre.total.Enabled = False
            End If

            ' With chiffremultiple = 1, each label next to a filled operand shows nombrechiffre
            ' followed by " x". Rows 2 and 3 get labels only when their neighbour exists.
            If chiffremultiple = 1 Then
                fenêtre.m1.Text = nombrechiffre & " x"
                fenêtre.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fenêtre.m3.Text = nombrechiffre & " x"
                    fenêtre.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fenêtre.m5.Text = nombrechiffre & " x"
                    fenêtre.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second anchoring, tried only when the first did not snap: this piece on the left of a
        ' placed triangle.
        If trg1 = 0 Then

            ' recherche déplacement à gauche
            For a = 1 To 61 'lignes
                For b = 2 To 6 Step 2 'colonnes
                    ' traitement de la variable triangle
                    triangle = "triangle" + CType(a, String) + "_" + CType(b, String)

                    ' énumère chaque contrôle du conteneur
                    For Each ctrl In Panel1.Controls

                        ' vérifie s'il s'agit d'un triangle
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The "g" suffix now reads the anchor's left edge, because this
                                ' piece touches it from the left.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' The target is 30 pixels left of the anchor. With the anchor at
                                ' Left 200 the target is 170, so a drop at Left 178 gives 8 and
                                ' snaps, while Left 181 gives 11 and is not taken.
                                If triangle49_5.Top - ctrl.Top <= 10 And triangle49_5.Top - ctrl.Top >= -10 And triangle49_5.Left - (ctrl.Left - 30) <= 10 And triangle49_5.Left - (ctrl.Left - 30) >= -10 Then ' tolérance à 10 pixels
                                    ' vérifie la couleur
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g, the anchor's left-edge number, becomes the
                                        ' row 1 operand against chiffre1d, this piece's right
                                        ' edge.
                                        chiffre2g = chiffreg
                                        triangle49_5.Top = ctrl.Top
                                        triangle49_5.Left = ctrl.Left - 30
                                        triangle49_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not cleared at
                                        ' the top of this handler.
                                        gauche = 1
                                    Else
                                        ' Same rejection as the first anchoring: the piece goes
                                        ' home with no window and no count.
                                        triangle49_5.Top = triangle49_2.Top
                                        triangle49_5.Left = triangle49_2.Left
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next
            Next
            'recherche déplacement au dessus du triangle à gauche
            If trg2 = 1 Then
                ' Looks for a placed triangle 30 pixels further left whose right edge ("d")
                ' touches this piece's left edge. Only colours 3 and 4 are accepted.
                For c = 1 To 61 'lignes
                    For d = 2 To 6 Step 2 'colonnes
                        ' traitement de la variable triangle
                        triangle2 = "triangle" + CType(c, String) + "_" + CType(d, String)

                        ' énumère chaque contrôle du conteneur
                        For Each ctrl2 In Panel1.Controls

                            ' vérifie s'il s'agit d'un triangle
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle49_5.Left - 30 = ctrl2.Left And triangle49_5.Top = ctrl2.Top Then
                                        ' vérifie la couleur
                                        'chiffrage du triangle3 droit
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' The neighbour's right-edge number becomes chiffre3d,
                                            ' the row 2 operand against chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle49_5.Top = triangle49_2.Top
                                            triangle49_5.Left = triangle49_2.Left
                                            triangle49_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next
            End If

            If trg2 = 1 Then
                ' Same below-search as for the first anchoring, and it also fills chiffre4h.
                For f = 1 To 61 'lignes
                    For g = 2 To 6 Step 2 'colonnes
                        ' traitement de la variable triangle
                        triangle3 = "triangle" + CType(f, String) + "_" + CType(g, String)

                        ' énumère chaque contrôle du conteneur
                        For Each ctrl3 In Panel1.Controls

                            ' vérifie s'il s'agit d'un triangle
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()

                                    If triangle49_5.Top + 53 = ctrl3.Top And triangle49_5.Left = ctrl3.Left Then
                                        'chiffrage du triangle3 bas
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle49_5.Top = triangle49_2.Top
                                            triangle49_5.Left = triangle49_2.Left
                                            triangle49_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If


                                End If

                            End If

                        Next
                    Next
                Next
            End If

            'recherche déplacement haut
            For h = 1 To 61 'lignes
                ' Same overlap check as before, repeated because this path moved the piece to a
                ' new position.
                For i = 1 To 5 Step 2 'colonnes
                    ' traitement de la variable triangle
                    triangle4 = "triangle" + CType(h, String) + "_" + CType(i, String)

                    ' énumère chaque contrôle du conteneur
                    For Each ctrl4 In Panel1.Controls

                        ' vérifie s'il s'agit d'un triangle
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' Strict equality again. A snapped piece and a placed triangle
                                ' share identical coordinates only when they occupy the same cell.
                                If triangle49_5.Top = ctrl4.Top And triangle49_5.Left = ctrl4.Left And ctrl4.Name <> "triangle49_5" Then
                                    triangle49_5.Enabled = True
                                    triangle49_5.Top = triangle49_2.Top
                                    triangle49_5.Left = triangle49_2.Left
                                    triangle49_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If

                    Next

                Next
            Next
        End If
        ' recherche terminée

        If trg2 = 1 Then
            'calcul en haut du triangle
            Dim fenêtre As New calculseul()
            ' Builds the window for the left anchoring, with the same layout and sign rules as the
            ' first window but using the mirrored edges.
            fenêtre.Show()

            If operation = 1 Then
                ' Row 1 pairs the anchor's left-edge number chiffre2g with this piece's right edge
                ' chiffre1d.
                fenêtre.chiffre1.Text = chiffre2g
                fenêtre.chiffre2.Text = chiffre1d
                fenêtre.signe1.Text = "+"

            ElseIf operation = 2 Then
                If chiffre2g > chiffre1d Then
                    fenêtre.chiffre1.Text = chiffre2g
                    fenêtre.chiffre2.Text = chiffre1d
                Else
                    fenêtre.chiffre1.Text = chiffre1d
                    fenêtre.chiffre2.Text = chiffre2g
                End If
                fenêtre.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                mul = Int((2 * Rnd()) + 1) ' un chiffre
                If mul = 1 Then
                    fenêtre.chiffre1.Text = chiffre2g
                    fenêtre.chiffre2.Text = chiffre1d
                Else
                    fenêtre.chiffre1.Text = chiffre1d
                    fenêtre.chiffre2.Text = chiffre2g
                End If
                fenêtre.signe1.Text = "x"

            ElseIf operation = 4 Then
                If chiffre2g > chiffre1d Then
                    fenêtre.chiffre1.Text = chiffre2g
                    fenêtre.chiffre2.Text = chiffre1d
                Else
                    fenêtre.chiffre1.Text = chiffre1d
                    fenêtre.chiffre2.Text = chiffre2g
                End If
                fenêtre.signe1.Text = ":"
            End If

            If trd2 = 1 Then
                If operation = 1 Then
                    ' Row 2 pairs the left neighbour's right-edge number chiffre3d with this
                    ' piece's left edge chiffre1g.
                    fenêtre.chiffre3.Text = chiffre3d
                    fenêtre.chiffre4.Text = chiffre1g
                    fenêtre.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3d > chiffre1g Then
                        fenêtre.chiffre3.Text = chiffre3d
                        fenêtre.chiffre4.Text = chiffre1g
                    Else
                        fenêtre.chiffre3.Text = chiffre1g
                        fenêtre.chiffre4.Text = chiffre3d
                    End If
                    fenêtre.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) ' un chiffre
                    If mul = 1 Then
                        fenêtre.chiffre3.Text = chiffre3d
                        fenêtre.chiffre4.Text = chiffre1g
                    Else
                        fenêtre.chiffre3.Text = chiffre1g
                        fenêtre.chiffre4.Text = chiffre3d
                    End If
                    fenêtre.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3d > chiffre1g Then
                        fenêtre.chiffre3.Text = chiffre3d
                        fenêtre.chiffre4.Text = chiffre1g
                    Else
                        fenêtre.chiffre3.Text = chiffre1g
                        fenêtre.chiffre4.Text = chiffre3d
                    End If
                    fenêtre.signe2.Text = ":"
                End If
            End If

            If trh2 = 1 Then
                If operation = 1 Then
                    ' Row 3 uses the triangle below exactly as in the first window.
                    fenêtre.chiffre5.Text = chiffre4h
                    fenêtre.chiffre6.Text = chiffre1b
                    fenêtre.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        fenêtre.chiffre5.Text = chiffre4h
                        fenêtre.chiffre6.Text = chiffre1b
                    Else
                        fenêtre.chiffre5.Text = chiffre1b
                        fenêtre.chiffre6.Text = chiffre4h
                    End If
                    fenêtre.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) ' un chiffre
                    If mul = 1 Then
                        fenêtre.chiffre5.Text = chiffre4h
                        fenêtre.chiffre6.Text = chiffre1b
                    Else
                        fenêtre.chiffre5.Text = chiffre1b
                        fenêtre.chiffre6.Text = chiffre4h
                    End If
                    fenêtre.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        fenêtre.chiffre5.Text = chiffre4h
                        fenêtre.chiffre6.Text = chiffre1b
                    Else
                        fenêtre.chiffre5.Text = chiffre1b
                        fenêtre.chiffre6.Text = chiffre4h
                    End If
                    fenêtre.signe3.Text = ":"
                End If
            End If

            ' Missing rows are blanked and disabled as in the first window, keyed on the trd2 and
            ' trh2 flags.
            If trd2 = 0 Then
                fenêtre.chiffre3.Text = "/"
                fenêtre.chiffre4.Text = "/"
                fenêtre.resultat2.Text = "/"
                fenêtre.resultat2.Enabled = False
            End If

            If trh2 = 0 Then
                fenêtre.chiffre5.Text = "/"
                fenêtre.chiffre6.Text = "/"
                fenêtre.resultat3.Text = "/"
                fenêtre.resultat3.Enabled = False
            End If

            If trd2 = 0 And trh2 = 0 Then
                fenêtre.total.Text = "/"
                fenêtre.total.Enabled = False
            End If

            ' The multiplier labels follow the same rule as before, keyed on this path's flags.
            If chiffremultiple = 1 Then
                fenêtre.m1.Text = nombrechiffre & " x"
                fenêtre.m2.Text = nombrechiffre & " x"
                If trd2 = 1 Then
                    fenêtre.m3.Text = nombrechiffre & " x"
                    fenêtre.m4.Text = nombrechiffre & " x"
                End If
                If trh2 = 1 Then
                    fenêtre.m5.Text = nombrechiffre & " x"
                    fenêtre.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Third anchoring, tried only when neither side anchoring snapped: this piece sits one row
        ' above a placed triangle.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 'lignes
                For b = 2 To 6 Step 2 'colonnes
                    ' traitement de la variable triangle
                    triangle = "triangle" + CType(a, String) + "_" + CType(b, String)

                    ' énumère chaque contrôle du conteneur
                    For Each ctrl In Panel1.Controls

                        ' vérifie s'il s'agit d'un triangle
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The "h" suffix reads the anchor's upward edge, which meets this
                                ' piece's bottom edge chiffre1b.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()

                                ' This tests Top ≈ anchor Top - 53. With the anchor at Top 200, a
                                ' drop at Top 150 gives 150 - 200 + 53 = 3, which is within
                                ' tolerance, so the piece snaps to Top 147 at the anchor's Left.
                                If triangle49_5.Top - ctrl.Top + 53 <= 10 And triangle49_5.Top - ctrl.Top + 53 >= -10 And triangle49_5.Left - ctrl.Left <= 10 And triangle49_5.Left - ctrl.Left >= -10 Then ' tolérance à 10 pixels
                                    'chiffrage du triangle1 bas
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre2h, the anchor's upward-edge number, becomes the
                                        ' row 1 operand against chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle49_5.Top = ctrl.Top - 53
                                        triangle49_5.Left = ctrl.Left
                                        triangle49_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle49_5.Top = triangle49_2.Top
                                        triangle49_5.Left = triangle49_2.Left
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next
            Next

            'recherche déplacement droit
            If trg3 = 1 Then

                ' After snapping above, neighbours are looked for on both sides. This one is 30
                ' pixels to the left, read through its right edge ("d"), and must have colour 3 or
                ' 4.
                For c = 1 To 61 'lignes
                    For d = 2 To 6 Step 2 'colonnes
                        ' traitement de la variable triangle
                        triangle2 = "triangle" + CType(c, String) + "_" + CType(d, String)

                        ' énumère chaque contrôle du conteneur
                        For Each ctrl2 In Panel1.Controls

                            ' vérifie s'il s'agit d'un triangle
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle49_5.Left - 30 = ctrl2.Left And triangle49_5.Top = ctrl2.Top Then
                                        ' vérifie la couleur
                                        'chiffrage du triangle3 droit
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' Stores the left neighbour's number in chiffre3d and
                                            ' sets trd3, the only flag row 2 of this window
                                            ' checks.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle49_5.Top = triangle49_2.Top
                                            triangle49_5.Left = triangle49_2.Left
                                            triangle49_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next
            End If

            ' The other side: a triangle 30 pixels to the right, read through its left edge ("g"),
            ' which must have colour 1 or 4.
            If trg3 = 1 Then
                For f = 1 To 61 'lignes
                    For g = 2 To 6 Step 2 'colonnes
                        ' traitement de la variable triangle
                        triangle3 = "triangle" + CType(f, String) + "_" + CType(g, String)

                        ' énumère chaque contrôle du conteneur
                        For Each ctrl3 In Panel1.Controls

                            ' vérifie s'il s'agit d'un triangle
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If triangle49_5.Left + 30 = ctrl3.Left And triangle49_5.Top = ctrl3.Top Then
                                        ' vérifie la couleur
                                        'chiffrage du triangle3 gauche
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            ' This stores chiffre3g and sets the same trd3 flag
                                            ' used by the left-side search.
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle49_5.Top = triangle49_2.Top
                                            triangle49_5.Left = triangle49_2.Left
                                            triangle49_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If

            ' recherche déplacement haut
            For h = 1 To 61 'lignes
                ' Overlap check once more, at the position reached by the upward snap.
                For i = 1 To 5 Step 2 'colonnes
                    ' traitement de la variable triangle
                    triangle4 = "triangle" + CType(h, String) + "_" + CType(i, String)

                    ' énumère chaque contrôle du conteneur
                    For Each ctrl4 In Panel1.Controls

                        ' vérifie s'il s'agit d'un triangle
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' If another placed triangle already occupies this exact cell, the
                                ' piece is re-enabled and sent home, and no window opens.
                                If triangle49_5.Top = ctrl4.Top And triangle49_5.Left = ctrl4.Left And ctrl4.Name <> "triangle49_5" Then
                                    triangle49_5.Enabled = True
                                    triangle49_5.Top = triangle49_2.Top
                                    triangle49_5.Left = triangle49_2.Left
                                    triangle49_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If

                    Next

                Next
            Next

            ' The window for the upward anchoring is filled with the same sign and ordering rules
            ' as the other two.
            If trg3 = 1 Then
                'calcul en haut du triangle
                Dim fenêtre As New calculseul()
                fenêtre.Show()

                If operation = 1 Then
                    ' Row 1 pairs the lower triangle's upward-edge number chiffre2h with this
                    ' piece's bottom edge chiffre1b.
                    fenêtre.chiffre1.Text = chiffre2h
                    fenêtre.chiffre2.Text = chiffre1b
                    fenêtre.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        fenêtre.chiffre1.Text = chiffre2h
                        fenêtre.chiffre2.Text = chiffre1b
                    Else
                        fenêtre.chiffre1.Text = chiffre1b
                        fenêtre.chiffre2.Text = chiffre2h
                    End If
                    fenêtre.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) ' un chiffre
                    If mul = 1 Then
                        fenêtre.chiffre1.Text = chiffre2h
                        fenêtre.chiffre2.Text = chiffre1b
                    Else
                        fenêtre.chiffre1.Text = chiffre1b
                        fenêtre.chiffre2.Text = chiffre2h
                    End If
                    fenêtre.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        fenêtre.chiffre1.Text = chiffre2h
                        fenêtre.chiffre2.Text = chiffre1b
                    Else
                        fenêtre.chiffre1.Text = chiffre1b
                        fenêtre.chiffre2.Text = chiffre2h
                    End If
                    fenêtre.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        ' Row 2 here reads chiffre3d and chiffre1g, the left-neighbour pairing,
                        ' whenever trd3 is set.
                        fenêtre.chiffre3.Text = chiffre3d
                        fenêtre.chiffre4.Text = chiffre1g
                        fenêtre.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenêtre.chiffre3.Text = chiffre3d
                            fenêtre.chiffre4.Text = chiffre1g
                        Else
                            fenêtre.chiffre3.Text = chiffre1g
                            fenêtre.chiffre4.Text = chiffre3d
                        End If
                        fenêtre.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) ' un chiffre
                        If mul = 1 Then
                            fenêtre.chiffre3.Text = chiffre3d
                            fenêtre.chiffre4.Text = chiffre1g
                        Else
                            fenêtre.chiffre3.Text = chiffre1g
                            fenêtre.chiffre4.Text = chiffre3d
                        End If
                        fenêtre.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenêtre.chiffre3.Text = chiffre3d
                            fenêtre.chiffre4.Text = chiffre1g
                        Else
                            fenêtre.chiffre3.Text = chiffre1g
                            fenêtre.chiffre4.Text = chiffre3d
                        End If
                        fenêtre.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        ' Row 3 is filled only when trh3 is 1. trh3 is cleared at the top of this
                        ' handler and not set anywhere in it.
                        fenêtre.chiffre5.Text = chiffre4h
                        fenêtre.chiffre6.Text = chiffre1b
                        fenêtre.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenêtre.chiffre5.Text = chiffre4h
                            fenêtre.chiffre6.Text = chiffre1b
                        Else
                            fenêtre.chiffre5.Text = chiffre1b
                            fenêtre.chiffre6.Text = chiffre4h
                        End If
                        fenêtre.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) ' un chiffre
                        If mul = 1 Then
                            fenêtre.chiffre5.Text = chiffre4h
                            fenêtre.chiffre6.Text = chiffre1b
                        Else
                            fenêtre.chiffre5.Text = chiffre1b
                            fenêtre.chiffre6.Text = chiffre4h
                        End If
                        fenêtre.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            fenêtre.chiffre5.Text = chiffre4h
                            fenêtre.chiffre6.Text = chiffre1b
                        Else
                            fenêtre.chiffre5.Text = chiffre1b
                            fenêtre.chiffre6.Text = chiffre4h
                        End If
                        fenêtre.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour get "/" and are disabled, as in the other windows.
                If trd3 = 0 Then
                    fenêtre.chiffre3.Text = "/"
                    fenêtre.chiffre4.Text = "/"
                    fenêtre.resultat2.Text = "/"
                    fenêtre.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    fenêtre.chiffre5.Text = "/"
                    fenêtre.chiffre6.Text = "/"
                    fenêtre.resultat3.Text = "/"
                    fenêtre.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    fenêtre.total.Text = "/"
                    fenêtre.total.Enabled = False
                End If

                ' Multiplier labels follow the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    fenêtre.m1.Text = nombrechiffre & " x"
                    fenêtre.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenêtre.m3.Text = nombrechiffre & " x"
                        fenêtre.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fenêtre.m5.Text = nombrechiffre & " x"
                        fenêtre.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' compte les triangles libérés
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Counts the drop only when some anchoring snapped and no overlap or colour check
            ' later sent the piece home. The number is written to the compteur label.
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' A drop that matched no anchor within tolerance leaves the piece unplaced, so it returns
        ' to triangle49_2's position and stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle49_5.Top = triangle49_2.Top
            triangle49_5.Left = triangle49_2.Left
        End If

    End Sub

End Class
