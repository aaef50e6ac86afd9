' Handles the mouse release of the triangle51_1 tile on Panel1. It tries to snap the tile next to
' a tile that is already placed, checks the colour codes of the edges that touch, and opens a
' calculseul form filled with arithmetic pairs built from the numbers on those edges. Three
' placement attempts run in a fixed order, and each one runs only if the earlier ones found no
' anchor. Each attempt follows the same steps: anchor search, neighbour reads, overlap check and
' form fill. A rejection sends the tile back to triangle51_2's position and leaves early, while a
' success adds one to compteurtriangle.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs once per button release on the tile. Control names of the form triangleN_M, positions
    ''' read off Panel1's controls and the value of operation drive every decision. The value of
    ''' operation picks +, -, x or : for every row of the exercise form this handler opens.
    ''' </summary>
    Private Sub triangle51_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_1.MouseUpEvent

        ' There is one calculseul form per placement attempt. A form is created and shown only for
        ' the attempt whose anchor flag (trg1, trg2 or trg3) ends up at 1, and at most one of
        ' those flags can become 1 in a single release.
        Dim nombre_avant_triangle_template51 As calculseul
        Dim nombre_apres_triangle_template51 As calculseul
        Dim nombre_trg_triangle_template51 As calculseul

        ' A right-button release hides this tile and brings triangle51_2 to the front. The placement
        ' logic below does not run for that release.
        If e.button = 2 Then
            triangle51_1.Visible = False
            triangle51_2.Visible = True
            triangle51_2.BringToFront()
            ' Because of this early exit, the flags below are not reset and compteurtriangle is
            ' not touched on a right-button release.
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. A release with any other button code except 2
        ' still runs the full placement logic below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        'purge variable trouver 3 triangles templates dans une certaines distance une triangle gauche, une triangle droite et une triangle haut 
        trg1 = 0
        trd1 = 0
        trh1 = 0

        ' The searches below only ever set these flags to 1, so this reset makes every flag start
        ' from 0 for the current drop.
        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed numbers on this tile's three edges. chiffre1g is paired with a
        ' neighbour on the tile's left, chiffre1d with one on its right, and chiffre1b with the
        ' one whose Top is 53 greater. Example: with operation = 1 and a left neighbour whose edge
        ' number is 3, the first row reads 3 + 1.
        chiffre1g = 1
        chiffre1d = 5
        chiffre1b = 4
 
        ' First attempt: look for a placed anchor 30 px to the left of the drop point. The name
        ' loop only builds even suffixes (b = 2, 4, 6), so the tile itself (suffix 1) and other
        ' odd-suffixed tiles are never anchors here. Each built name is compared against every
        ' control in Panel1, which gives 183 passes over the panel's controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A placed tile is recognised by Enabled = False. An anchor must also have
                        ' a Top above socle1.Top minus one tile height. For example, with
                        ' socle1.Top = 500 and triangle1_1.Height = 53, only controls with Top <
                        ' 447 qualify. The neighbour searches that follow an anchor do not apply
                        ' this limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid is 1-based and "triangle" is 8 characters long, so Mid(…, 9, 12)
                            ' yields the suffix after it. For example, "triangle12_4" gives
                            ' "12_4", and couleur1 becomes "coul12_4d". The trailing letter
                            ' selects which edge of that tile is looked up.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur1 is filled just before this call and couleur is tested right
                            ' after it, so the assignment has to stay ahead of the call. The same
                            ' applies to chiffre and chiffrage below.
                            Call couleur_triangle()
                            ' Snap window: the drop must lie within 10 px, in both directions, of
                            ' the spot 30 px right of the anchor. Example: an anchor at Top 200,
                            ' Left 100 and a drop at Top 205, Left 124 give differences of 5 and
                            ' -6. Both are inside the window, so the tile snaps to Top 200, Left
                            ' 130.
                            If triangle51_1.Top - ctrl.Top <= 10 And triangle51_1.Top - ctrl.Top >= -10 And triangle51_1.Left - (ctrl.Left + 30) <= 10 And triangle51_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' This edge accepts codes 1 to 4. Any other code on an anchor that
                                ' is in range rejects the drop outright.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    Call chiffrage()
                                    ' The result of chiffrage comes back in chiffred and is copied
                                    ' into chiffre2d, which the first row of the form uses. The
                                    ' copy has to happen before the next chiffrage call.
                                    chiffre2d = chiffred
                                    ' Snapping sets the exact anchor offset and disables the tile,
                                    ' so later scans treat it as placed. The loops keep running
                                    ' after a match, so a later anchor that is also in range would
                                    ' move the tile again.
                                    triangle51_1.Top = ctrl.Top
                                    triangle51_1.Left = ctrl.Left + 30
                                    triangle51_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection puts the tile back on triangle51_2's position and
                                    ' leaves before anything is counted or any form is created.
                                    triangle51_1.Top = triangle51_2.Top
                                    triangle51_1.Left = triangle51_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This block runs only after a snap, so the exact equalities below compare against the
        ' snapped position. The neighbour exactly 30 px to the right is read through its "g" edge
        ' and must carry code 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61 'chercher la triangle a droite
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()
                                ' There is no tolerance here. After the snap the tile sits on the
                                ' anchor's grid, so a neighbour is either exactly at Left + 30
                                ' with the same Top or is not counted.
                                If triangle51_1.Left + 30 = ctrl2.Left And triangle51_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour with a wrong code undoes the snap. The tile
                                        ' goes back to triangle51_2's position and is re-enabled
                                        ' so it can be dragged again, and no form or counter
                                        ' update happens.
                                        triangle51_1.Top = triangle51_2.Top
                                        triangle51_1.Left = triangle51_2.Left
                                        triangle51_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third edge: a placed tile whose Top is exactly 53 greater and whose Left is equal is
        ' read through its "h" edge. It must carry code 1 or 4, and its number becomes chiffre4h
        ' for the form's third row.
        If trg1 = 1 Then
            For f = 1 To 61 'chercher la triangle en haut
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                Call couleur_triangle()
                                If triangle51_1.Top + 53 = ctrl3.Top And triangle51_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle51_1.Top = triangle51_2.Top
                                        triangle51_1.Left = triangle51_2.Left
                                        triangle51_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'chercher un triangle template reprensent la moitié du triangle de depart pour complété le triangle
        For h = 1 To 61
            ' This loop checks the odd suffixes 1, 3 and 5. A placed tile at exactly this tile's
            ' Top and Left means the spot is taken, so the drop is undone even if neighbours were
            ' already read. It also runs when trg1 = 0, and then a match at the raw drop point
            ' ends the handler before the other attempts run.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle51_1 has suffix 1 and is
                            ' itself disabled after a snap. Without the test the tile would always
                            ' collide with itself.
                            If triangle51_1.Top = ctrl4.Top And triangle51_1.Left = ctrl4.Left And ctrl4.Name <> "triangle51_1" Then
                                triangle51_1.Enabled = True
                                triangle51_1.Top = triangle51_2.Top
                                triangle51_1.Left = triangle51_2.Left
                                triangle51_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ' The form is shown before its fields are filled. Show does not wait for the user, so
            ' this handler only prepares the exercise and carries on.
            nombre_avant_triangle_template51 = New calculseul
            nombre_avant_triangle_template51.Show()

            ' operation selects the sign for all three rows. For + the neighbour's number always
            ' comes first. A value outside 1 to 4 leaves these fields as calculseul sets them.
            If operation = 1 Then
                nombre_avant_triangle_template51.chiffre1.Text = chiffre2d
                nombre_avant_triangle_template51.chiffre2.Text = chiffre1g
                nombre_avant_triangle_template51.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For -, the operand that compares greater goes first, so the difference is not
                ' negative. For example, chiffre2d = 2 and chiffre1g = 1 give 2 - 1, while
                ' chiffre2d = 0 gives 1 - 0. Equal values take the Else branch and produce the
                ' same text.
                If chiffre2d > chiffre1g Then
                    nombre_avant_triangle_template51.chiffre1.Text = chiffre2d
                    nombre_avant_triangle_template51.chiffre2.Text = chiffre1g
                Else
                    nombre_avant_triangle_template51.chiffre1.Text = chiffre1g
                    nombre_avant_triangle_template51.chiffre2.Text = chiffre2d
                End If
                nombre_avant_triangle_template51.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd is in [0, 1), so 2 * Rnd + 1 is in
                ' [1, 3) and Int gives 1 or 2. Example: Rnd = 0.7 gives 2.4, Int gives 2, and this
                ' tile's number goes first. Only the order of the factors changes.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    nombre_avant_triangle_template51.chiffre1.Text = chiffre2d
                    nombre_avant_triangle_template51.chiffre2.Text = chiffre1g
                Else
                    nombre_avant_triangle_template51.chiffre1.Text = chiffre1g
                    nombre_avant_triangle_template51.chiffre2.Text = chiffre2d
                End If

                nombre_avant_triangle_template51.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    nombre_avant_triangle_template51.chiffre1.Text = chiffre2d
                    nombre_avant_triangle_template51.chiffre2.Text = chiffre1g
                Else
                    nombre_avant_triangle_template51.chiffre1.Text = chiffre1g
                    nombre_avant_triangle_template51.chiffre2.Text = chiffre2d
                End If

                nombre_avant_triangle_template51.signe1.Text = ":"
            End If
            ' The second row is filled only when a right neighbour was read. It applies the same
            ' four rules to chiffre3g against chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    nombre_avant_triangle_template51.chiffre3.Text = chiffre3g
                    nombre_avant_triangle_template51.chiffre4.Text = chiffre1d
                    nombre_avant_triangle_template51.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        nombre_avant_triangle_template51.chiffre3.Text = chiffre3g
                        nombre_avant_triangle_template51.chiffre4.Text = chiffre1d
                    Else
                        nombre_avant_triangle_template51.chiffre3.Text = chiffre1d
                        nombre_avant_triangle_template51.chiffre4.Text = chiffre3g
                    End If
                    nombre_avant_triangle_template51.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' This is the same coin flip as for the first row, drawn again, so the two
                    ' rows can come out in different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nombre_avant_triangle_template51.chiffre3.Text = chiffre3g
                        nombre_avant_triangle_template51.chiffre4.Text = chiffre1d
                    Else
                        nombre_avant_triangle_template51.chiffre3.Text = chiffre1d
                        nombre_avant_triangle_template51.chiffre4.Text = chiffre3g
                    End If
                    nombre_avant_triangle_template51.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        nombre_avant_triangle_template51.chiffre3.Text = chiffre3g
                        nombre_avant_triangle_template51.chiffre4.Text = chiffre1d
                    Else
                        nombre_avant_triangle_template51.chiffre3.Text = chiffre1d
                        nombre_avant_triangle_template51.chiffre4.Text = chiffre3g
                    End If

                    nombre_avant_triangle_template51.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only when the neighbour 53 px down was read. It pairs
            ' chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    nombre_avant_triangle_template51.chiffre5.Text = chiffre4h
                    nombre_avant_triangle_template51.chiffre6.Text = chiffre1b
                    nombre_avant_triangle_template51.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        nombre_avant_triangle_template51.chiffre5.Text = chiffre4h
                        nombre_avant_triangle_template51.chiffre6.Text = chiffre1b
                    Else
                        nombre_avant_triangle_template51.chiffre5.Text = chiffre1b
                        nombre_avant_triangle_template51.chiffre6.Text = chiffre4h
                    End If
                    nombre_avant_triangle_template51.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nombre_avant_triangle_template51.chiffre5.Text = chiffre4h
                        nombre_avant_triangle_template51.chiffre6.Text = chiffre1b
                    Else
                        nombre_avant_triangle_template51.chiffre5.Text = chiffre1b
                        nombre_avant_triangle_template51.chiffre6.Text = chiffre4h
                    End If
                    nombre_avant_triangle_template51.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        nombre_avant_triangle_template51.chiffre5.Text = chiffre4h
                        nombre_avant_triangle_template51.chiffre6.Text = chiffre1b
                    Else
                        nombre_avant_triangle_template51.chiffre5.Text = chiffre1b
                        nombre_avant_triangle_template51.chiffre6.Text = chiffre4h
                    End If

                    nombre_avant_triangle_template51.signe3.Text = ":"
                End If
            End If

            ' A missing neighbour blanks its row with "/" and disables its result box, so the user
            ' only answers rows that exist.
            If trd1 = 0 Then
                nombre_avant_triangle_template51.chiffre3.Text = "/"
                nombre_avant_triangle_template51.chiffre4.Text = "/"
                nombre_avant_triangle_template51.resultat2.Text = "/"
                nombre_avant_triangle_template51.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                nombre_avant_triangle_template51.chiffre5.Text = "/"
                nombre_avant_triangle_template51.chiffre6.Text = "/"
                nombre_avant_triangle_template51.resultat3.Text = "/"
                nombre_avant_triangle_template51.resultat3.Enabled = False
            End If
            ' With neither extra row present there is nothing to total, so the total box is
            ' blanked and disabled as well. The first row always stays active here because trg1 =
            ' 1.
            If trd1 = 0 And trh1 = 0 Then
                nombre_avant_triangle_template51.total.Text = "/"
                nombre_avant_triangle_template51.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each row that exists gets prefixes of nombrechiffre
            ' followed by " x". For example, nombrechiffre = 3 makes m1 read "3 x". The prefixes
            ' of blanked rows are left as the form sets them.
            If chiffremultiple = 1 Then
                nombre_avant_triangle_template51.m1.Text = nombrechiffre & " x"
                nombre_avant_triangle_template51.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    nombre_avant_triangle_template51.m3.Text = nombrechiffre & " x"
                    nombre_avant_triangle_template51.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    nombre_avant_triangle_template51.m5.Text = nombrechiffre & " x"
                    nombre_avant_triangle_template51.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        If trg1 = 0 Then 'si aucune triangle template en forme gauche ou droite trouvée en haut, alors chercher les deux éléments sur le rang de la triangle de depart pour des triangle template
            ' Second attempt, the mirror of the first. The anchor must lie 30 px to the right of
            ' the drop point, be read through its "g" edge with code 3 or 4, and supply chiffre2g,
            ' which is paired with chiffre1d.
            For a = 1 To 61 'chercher la triangle a gauche
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                Call couleur_triangle()
                                ' The window is centred on ctrl.Left - 30. For an anchor at Left
                                ' 130 and a drop at Left 95, 95 - 100 = -5 is inside, so the tile
                                ' snaps to Left 100 at the anchor's Top.
                                If triangle51_1.Top - ctrl.Top <= 10 And triangle51_1.Top - ctrl.Top >= -10 And triangle51_1.Left - (ctrl.Left - 30) <= 10 And triangle51_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle51_1.Top = ctrl.Top
                                        triangle51_1.Left = ctrl.Left - 30
                                        triangle51_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, and nothing in this
                                        ' handler reads it.
                                        gauche = 1
                                    Else
                                        ' An anchor that is in range but has a wrong code ends the
                                        ' handler here. The third attempt does not run.
                                        triangle51_1.Top = triangle51_2.Top
                                        triangle51_1.Left = triangle51_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The neighbour exactly 30 px to the left is read through its "d" edge and accepts
            ' codes 1 to 4, like the first attempt's anchor. It supplies chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61 'chercher la triangle a droite

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle51_1.Left - 30 = ctrl2.Left And triangle51_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle51_1.Top = triangle51_2.Top
                                            triangle51_1.Left = triangle51_2.Left
                                            triangle51_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The third edge is checked as in the first attempt and writes the same chiffre4h that
            ' row 3 uses.
            If trg2 = 1 Then
                For f = 1 To 61 'chercher la triangle en haut
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    Call couleur_triangle()
                                    If triangle51_1.Top + 53 = ctrl3.Top And triangle51_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle51_1.Top = triangle51_2.Top
                                            triangle51_1.Left = triangle51_2.Left
                                            triangle51_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'chercher un triangle template reprensent la moitie a droit de la triangle de depart pour completer la triangle
            For h = 1 To 61
                ' This is the same overlap check as before. It applies to this attempt's snapped
                ' position, or to the raw drop point when no anchor was found.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_1.Top = ctrl4.Top And triangle51_1.Left = ctrl4.Left And ctrl4.Name <> "triangle51_1" Then
                                    triangle51_1.Enabled = True
                                    triangle51_1.Top = triangle51_2.Top
                                    triangle51_1.Left = triangle51_2.Left
                                    triangle51_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This is the form for the second attempt. Its rows mirror the first attempt's with
            ' left and right swapped: row 1 pairs chiffre2g with chiffre1d, and row 2 pairs
            ' chiffre3d with chiffre1g.
            If trg2 = 1 Then
                nombre_apres_triangle_template51 = New calculseul
                nombre_apres_triangle_template51.Show()

                If operation = 1 Then
                    nombre_apres_triangle_template51.chiffre1.Text = chiffre2g
                    nombre_apres_triangle_template51.chiffre2.Text = chiffre1d
                    nombre_apres_triangle_template51.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 4 and chiffre1d = 5 take the Else branch, giving 5 - 4.
                    If chiffre2g > chiffre1d Then
                        nombre_apres_triangle_template51.chiffre1.Text = chiffre2g
                        nombre_apres_triangle_template51.chiffre2.Text = chiffre1d
                    Else
                        nombre_apres_triangle_template51.chiffre1.Text = chiffre1d
                        nombre_apres_triangle_template51.chiffre2.Text = chiffre2g
                    End If
                    nombre_apres_triangle_template51.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The coin flip works as in the first form: mul = 1 keeps the neighbour's
                    ' number first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nombre_apres_triangle_template51.chiffre1.Text = chiffre2g
                        nombre_apres_triangle_template51.chiffre2.Text = chiffre1d
                    Else
                        nombre_apres_triangle_template51.chiffre1.Text = chiffre1d
                        nombre_apres_triangle_template51.chiffre2.Text = chiffre2g
                    End If

                    nombre_apres_triangle_template51.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        nombre_apres_triangle_template51.chiffre1.Text = chiffre2g
                        nombre_apres_triangle_template51.chiffre2.Text = chiffre1d
                    Else
                        nombre_apres_triangle_template51.chiffre1.Text = chiffre1d
                        nombre_apres_triangle_template51.chiffre2.Text = chiffre2g
                    End If

                    nombre_apres_triangle_template51.signe1.Text = ":"
                End If

                ' Row 2 exists only when the left neighbour was read in this attempt.
                If trd2 = 1 Then
                    If operation = 1 Then
                        nombre_apres_triangle_template51.chiffre3.Text = chiffre3d
                        nombre_apres_triangle_template51.chiffre4.Text = chiffre1g
                        nombre_apres_triangle_template51.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nombre_apres_triangle_template51.chiffre3.Text = chiffre3d
                            nombre_apres_triangle_template51.chiffre4.Text = chiffre1g
                        Else
                            nombre_apres_triangle_template51.chiffre3.Text = chiffre1g
                            nombre_apres_triangle_template51.chiffre4.Text = chiffre3d
                        End If
                        nombre_apres_triangle_template51.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nombre_apres_triangle_template51.chiffre3.Text = chiffre3d
                            nombre_apres_triangle_template51.chiffre4.Text = chiffre1g
                        Else
                            nombre_apres_triangle_template51.chiffre3.Text = chiffre1g
                            nombre_apres_triangle_template51.chiffre4.Text = chiffre3d
                        End If

                        nombre_apres_triangle_template51.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nombre_apres_triangle_template51.chiffre3.Text = chiffre3d
                            nombre_apres_triangle_template51.chiffre4.Text = chiffre1g
                        Else
                            nombre_apres_triangle_template51.chiffre3.Text = chiffre1g
                            nombre_apres_triangle_template51.chiffre4.Text = chiffre3d
                        End If

                        nombre_apres_triangle_template51.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses the neighbour whose Top is 53 greater, with the same pairing as in
                ' the first form.
                If trh2 = 1 Then
                    If operation = 1 Then
                        nombre_apres_triangle_template51.chiffre5.Text = chiffre4h
                        nombre_apres_triangle_template51.chiffre6.Text = chiffre1b
                        nombre_apres_triangle_template51.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            nombre_apres_triangle_template51.chiffre5.Text = chiffre4h
                            nombre_apres_triangle_template51.chiffre6.Text = chiffre1b
                        Else
                            nombre_apres_triangle_template51.chiffre5.Text = chiffre1b
                            nombre_apres_triangle_template51.chiffre6.Text = chiffre4h
                        End If
                        nombre_apres_triangle_template51.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nombre_apres_triangle_template51.chiffre5.Text = chiffre4h
                            nombre_apres_triangle_template51.chiffre6.Text = chiffre1b
                        Else
                            nombre_apres_triangle_template51.chiffre5.Text = chiffre1b
                            nombre_apres_triangle_template51.chiffre6.Text = chiffre4h
                        End If
                        nombre_apres_triangle_template51.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            nombre_apres_triangle_template51.chiffre5.Text = chiffre4h
                            nombre_apres_triangle_template51.chiffre6.Text = chiffre1b
                        Else
                            nombre_apres_triangle_template51.chiffre5.Text = chiffre1b
                            nombre_apres_triangle_template51.chiffre6.Text = chiffre4h
                        End If

                        nombre_apres_triangle_template51.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and disabled exactly as in the first form.
                If trd2 = 0 Then
                    nombre_apres_triangle_template51.chiffre3.Text = "/"
                    nombre_apres_triangle_template51.chiffre4.Text = "/"
                    nombre_apres_triangle_template51.resultat2.Text = "/"
                    nombre_apres_triangle_template51.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    nombre_apres_triangle_template51.chiffre5.Text = "/"
                    nombre_apres_triangle_template51.chiffre6.Text = "/"
                    nombre_apres_triangle_template51.resultat3.Text = "/"
                    nombre_apres_triangle_template51.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    nombre_apres_triangle_template51.total.Text = "/"
                    nombre_apres_triangle_template51.total.Enabled = False
                End If
                ' The nombrechiffre prefixes follow the same rule as in the first form, applied
                ' only to rows this attempt filled.
                If chiffremultiple = 1 Then
                    nombre_apres_triangle_template51.m1.Text = nombrechiffre & " x"
                    nombre_apres_triangle_template51.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        nombre_apres_triangle_template51.m3.Text = nombrechiffre & " x"
                        nombre_apres_triangle_template51.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        nombre_apres_triangle_template51.m5.Text = nombrechiffre & " x"
                        nombre_apres_triangle_template51.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, run only when neither side anchor was found. The anchor is a placed tile
        ' lying below the drop point, and the tile snaps 53 px above it.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 'chercher la triangle en haut
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                Call couleur_triangle()
                                ' The window tests Top - anchor.Top + 53, so it is centred 53 px
                                ' above the anchor. For an anchor at Top 300 and a drop at Top
                                ' 250, 250 - 300 + 53 = 3 is inside, and Left must be within 10 px
                                ' of the anchor's Left. The snap then sets Top to 247.
                                If triangle51_1.Top - ctrl.Top + 53 <= 10 And triangle51_1.Top - ctrl.Top + 53 >= -10 And triangle51_1.Left - ctrl.Left <= 10 And triangle51_1.Left - ctrl.Left >= -10 Then
                                    ' The anchor is read through its "h" edge and accepts codes 1
                                    ' or 4, the same as the third-edge checks of the earlier
                                    ' attempts.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle51_1.Top = ctrl.Top - 53
                                        triangle51_1.Left = ctrl.Left
                                        triangle51_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle51_1.Top = triangle51_2.Top
                                        triangle51_1.Left = triangle51_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The neighbour exactly 30 px to the left is read via its "d" edge with codes 1 to 4.
            ' It sets trd3 and supplies chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61 'chercher la triangle a droite
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle51_1.Left - 30 = ctrl2.Left And triangle51_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle51_1.Top = triangle51_2.Top
                                            triangle51_1.Left = triangle51_2.Left
                                            triangle51_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The neighbour exactly 30 px to the right is read via its "g" edge with codes 3 or 4.
            ' It writes chiffre3g and the same trd3 flag as the left search, so trd3 = 1 means one
            ' or both side neighbours were read.
            If trg3 = 1 Then
                For f = 1 To 61 'chercher la triangle a gauche
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()
                                    If triangle51_1.Left + 30 = ctrl3.Left And triangle51_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle51_1.Top = triangle51_2.Top
                                            triangle51_1.Left = triangle51_2.Left
                                            triangle51_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check runs again on the position left by this attempt. A match undoes
            ' the snap and re-enables the tile before anything is counted.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_1.Top = ctrl4.Top And triangle51_1.Left = ctrl4.Left And ctrl4.Name <> "triangle51_1" Then
                                    triangle51_1.Enabled = True
                                    triangle51_1.Top = triangle51_2.Top
                                    triangle51_1.Left = triangle51_2.Left
                                    triangle51_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                ' This is the form for the third attempt. Row 1 pairs the lower anchor's chiffre2h
                ' with chiffre1b, and row 2 pairs chiffre3d with chiffre1g.
                nombre_trg_triangle_template51 = New calculseul
                nombre_trg_triangle_template51.Show()

                If operation = 1 Then
                    nombre_trg_triangle_template51.chiffre1.Text = chiffre2h
                    nombre_trg_triangle_template51.chiffre2.Text = chiffre1b
                    nombre_trg_triangle_template51.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' As in the other forms, subtraction puts the greater operand first. chiffre2h
                    ' = 1 with chiffre1b = 4 gives 4 - 1.
                    If chiffre2h > chiffre1b Then
                        nombre_trg_triangle_template51.chiffre1.Text = chiffre2h
                        nombre_trg_triangle_template51.chiffre2.Text = chiffre1b
                    Else
                        nombre_trg_triangle_template51.chiffre1.Text = chiffre1b
                        nombre_trg_triangle_template51.chiffre2.Text = chiffre2h
                    End If
                    nombre_trg_triangle_template51.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The factor order is a fresh coin flip: mul = 2 puts chiffre1b first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nombre_trg_triangle_template51.chiffre1.Text = chiffre2h
                        nombre_trg_triangle_template51.chiffre2.Text = chiffre1b
                    Else
                        nombre_trg_triangle_template51.chiffre1.Text = chiffre1b
                        nombre_trg_triangle_template51.chiffre2.Text = chiffre2h
                    End If

                    nombre_trg_triangle_template51.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        nombre_trg_triangle_template51.chiffre1.Text = chiffre2h
                        nombre_trg_triangle_template51.chiffre2.Text = chiffre1b
                    Else
                        nombre_trg_triangle_template51.chiffre1.Text = chiffre1b
                        nombre_trg_triangle_template51.chiffre2.Text = chiffre2h
                    End If

                    nombre_trg_triangle_template51.signe1.Text = ":"
                End If
                ' Row 2 is filled whenever trd3 = 1, using chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        nombre_trg_triangle_template51.chiffre3.Text = chiffre3d
                        nombre_trg_triangle_template51.chiffre4.Text = chiffre1g
                        nombre_trg_triangle_template51.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nombre_trg_triangle_template51.chiffre3.Text = chiffre3d
                            nombre_trg_triangle_template51.chiffre4.Text = chiffre1g
                        Else
                            nombre_trg_triangle_template51.chiffre3.Text = chiffre1g
                            nombre_trg_triangle_template51.chiffre4.Text = chiffre3d
                        End If
                        nombre_trg_triangle_template51.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nombre_trg_triangle_template51.chiffre3.Text = chiffre3d
                            nombre_trg_triangle_template51.chiffre4.Text = chiffre1g
                        Else
                            nombre_trg_triangle_template51.chiffre3.Text = chiffre1g
                            nombre_trg_triangle_template51.chiffre4.Text = chiffre3d
                        End If
                        nombre_trg_triangle_template51.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nombre_trg_triangle_template51.chiffre3.Text = chiffre3d
                            nombre_trg_triangle_template51.chiffre4.Text = chiffre1g
                        Else
                            nombre_trg_triangle_template51.chiffre3.Text = chiffre1g
                            nombre_trg_triangle_template51.chiffre4.Text = chiffre3d
                        End If
                        nombre_trg_triangle_template51.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        nombre_trg_triangle_template51.chiffre5.Text = chiffre4h
                        nombre_trg_triangle_template51.chiffre6.Text = chiffre1b
                        nombre_trg_triangle_template51.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            nombre_trg_triangle_template51.chiffre5.Text = chiffre4h
                            nombre_trg_triangle_template51.chiffre6.Text = chiffre1b
                        Else
                            nombre_trg_triangle_template51.chiffre5.Text = chiffre1b
                            nombre_trg_triangle_template51.chiffre6.Text = chiffre4h
                        End If
                        nombre_trg_triangle_template51.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nombre_trg_triangle_template51.chiffre5.Text = chiffre4h
                            nombre_trg_triangle_template51.chiffre6.Text = chiffre1b
                        Else
                            nombre_trg_triangle_template51.chiffre5.Text = chiffre1b
                            nombre_trg_triangle_template51.chiffre6.Text = chiffre4h
                        End If
                        nombre_trg_triangle_template51.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            nombre_trg_triangle_template51.chiffre5.Text = chiffre4h
                            nombre_trg_triangle_template51.chiffre6.Text = chiffre1b
                        Else
                            nombre_trg_triangle_template51.chiffre5.Text = chiffre1b
                            nombre_trg_triangle_template51.chiffre6.Text = chiffre4h
                        End If
                        nombre_trg_triangle_template51.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are blanked and their result boxes disabled, as in the
                ' other forms.
                If trd3 = 0 Then
                    nombre_trg_triangle_template51.chiffre3.Text = "/"
                    nombre_trg_triangle_template51.chiffre4.Text = "/"
                    nombre_trg_triangle_template51.resultat2.Text = "/"
                    nombre_trg_triangle_template51.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    nombre_trg_triangle_template51.chiffre5.Text = "/"
                    nombre_trg_triangle_template51.chiffre6.Text = "/"
                    nombre_trg_triangle_template51.resultat3.Text = "/"
                    nombre_trg_triangle_template51.resultat3.Enabled = False
                End If
                ' The total is blanked only when both extra rows are absent.
                If trd3 = 0 And trh3 = 0 Then
                    nombre_trg_triangle_template51.total.Text = "/"
                    nombre_trg_triangle_template51.total.Enabled = False
                End If
                ' The prefixes work as in the earlier forms. Row 1 always gets one because trg3 =
                ' 1 here.
                If chiffremultiple = 1 Then
                    nombre_trg_triangle_template51.m1.Text = nombrechiffre & " x"
                    nombre_trg_triangle_template51.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        nombre_trg_triangle_template51.m3.Text = nombrechiffre & " x"
                        nombre_trg_triangle_template51.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        nombre_trg_triangle_template51.m5.Text = nombrechiffre & " x"
                        nombre_trg_triangle_template51.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Counting happens only when some attempt snapped and every check after it passed, since
        ' every rejection left through Exit Sub earlier. compteur shows the running count; for
        ' example, 6 becomes 7 on the next accepted drop.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No attempt found an anchor, so this handler neither moved nor disabled the tile, and it
        ' is simply returned to triangle51_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle51_1.Top = triangle51_2.Top
            triangle51_1.Left = triangle51_2.Left
        End If

    End Sub

End Class
