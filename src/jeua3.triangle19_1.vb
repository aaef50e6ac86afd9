' Handles a mouse release on the draggable piece triangle19_1 inside Panel1. A right release swaps
' it for triangle19_2; any other release tries to snap it beside a placed piece, first to the
' right, then to the left, then below. Candidates are found by building names such as triangle12_4
' and scanning Panel1.Controls. Colour comes from couleur_triangle (set couleur1, read couleur)
' and edge values from chiffrage (set chiffre, read chiffred, chiffreg or chiffreh). A successful
' snap checks further neighbours and overlaps, opens a calculseul window driven by operation and
' counts the piece; a failed one returns it onto triangle19_2's position.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Every piece of state this handler touches lives in class fields: the nine placement flags,
    ''' the edge values, the colour and value hand-off fields and the piece counter. A release other
    ''' than a right one therefore clears the flags first and ends either by counting the piece or
    ''' by sending it back, with several early Exit Sub paths in between.
    ''' </summary>
    Private Sub triangle19_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle19_1.MouseUpEvent
        ' A right release swaps to the other orientation, triangle19_2. The placement checks below
        ' do not run afterwards.
        If e.button = 2 Then
            ' The right-release swap leaves the placement flags, _mouseDown and the position of
            ' both pieces untouched; only visibility changes.
            triangle19_1.Visible = False
            triangle19_2.Visible = True
            ' BringToFront raises triangle19_2 above the other controls in Panel1 so the swapped
            ' piece is not drawn underneath a placed one.
            triangle19_2.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only a left release clears the drag flag; a release with any button value other than
            ' 1 or 2 still runs the placement checks below but leaves _mouseDown as it was.
            _mouseDown = False
        End If
        ' The suffix digit names the attempt (1 right, 2 left, 3 down); trg records the first
        ' snap, trd the second neighbour and trh the third. They must start at 0 because every
        ' later branch, the form filling and the final counter test read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        '-----------------------deplacement droite------------------
        chiffre1g = 9
        ' These three values belong to this piece: chiffre1g is later paired with a neighbour's
        ' d-suffixed value, chiffre1d with a neighbour's g-suffixed value and chiffre1b with an
        ' h-suffixed value, and each pair becomes one row of operands in calculseul.
        chiffre1d = 2
        chiffre1b = 2
        ' Scans the names triangle1_2 to triangle61_6 with even suffixes only, so pieces ending in
        ' _1, _3 or _5, triangle19_1 included, are never snap targets here. For each name the
        ' inner loop walks every control in Panel1. None of the loops stop on a match, so if
        ' several placed pieces fall inside the window the later one in scan order is the final
        ' target.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece. The height test also skips
                        ' pieces whose Top is at or below socle1.Top minus one piece height
                        ' (triangle1_1.Height).
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so for
                            ' triangle12_4 this builds "coul12_4d"; the length 12 just takes the
                            ' rest of the name. couleur1 has to be set before couleur_triangle is
                            ' called, because the test below reads couleur right after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: the piece must be within 10 px, both across and down,
                            ' of the spot 30 px to the right of the candidate at the candidate's
                            ' Top. Example: candidate at Left 100, Top 200; a drop at Left 138,
                            ' Top 195 gives 138 − 130 = 8 and 195 − 200 = −5, both inside ±10, so
                            ' it snaps.
                            If triangle19_1.Top - ctrl.Top <= 10 And triangle19_1.Top - ctrl.Top >= -10 And triangle19_1.Left - (ctrl.Left + 30) <= 10 And triangle19_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' A piece inside the window but with a colour other than 2 or 4
                                ' ends the whole handler through the Else branch, so the left and
                                ' down attempts are never tried after such a near miss.
                                If couleur = 2 Or couleur = 4 Then  '4 rouge  2 vert 1 bleu 3 jaune
                                    ' chiffre is the hand-off field for chiffrage and must be set
                                    ' first; the value for a d-suffixed name is then read from
                                    ' chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred        'la valeur du champ du triangle
                                    ' The snap sets the exact position (Top equal, Left plus 30).
                                    ' The second and third neighbour checks below use exact
                                    ' equality without tolerance, so they depend on this.
                                    ' Disabling the piece marks it as placed for later drops of
                                    ' other pieces.
                                    triangle19_1.Top = ctrl.Top
                                    triangle19_1.Left = ctrl.Left + 30
                                    triangle19_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Sends the piece back onto triangle19_2's position. Enabled
                                    ' is not touched here, because no snap has disabled it yet on
                                    ' this path.
                                    triangle19_1.Top = triangle19_2.Top
                                    triangle19_1.Left = triangle19_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour on the right path: a placed piece exactly 30 px further right at the
        ' same Top. Its g-suffixed colour must be 3 or 4, and its value goes to chiffre3g for
        ' pairing with chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact pixel match only; a piece one pixel off is ignored rather
                                ' than rejected, and then trd1 simply stays 0.
                                If triangle19_1.Left + 30 = ctrl2.Left And triangle19_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then  '4 rouge  2 vert 1 bleu 3 jaune
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here undoes the snap already made: the piece
                                        ' goes back onto triangle19_2's position and is
                                        ' re-enabled, so it is not left marked as placed and is
                                        ' not counted.
                                        triangle19_1.Top = triangle19_2.Top
                                        triangle19_1.Left = triangle19_2.Left
                                        triangle19_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour on the right path: a placed piece exactly 53 px lower at the same Left.
        ' Its h-suffixed colour must be 1 or 4, and its value lands in chiffre4h, a field the left
        ' path also writes.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle19_1.Top + 53 = ctrl3.Top And triangle19_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then  '4 rouge  2 vert 1 bleu 3 jaune
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' Same undo as above: back onto triangle19_2's spot,
                                        ' enabled again, and the handler stops before any form
                                        ' opens.
                                        triangle19_1.Top = triangle19_2.Top
                                        triangle19_1.Left = triangle19_2.Left
                                        triangle19_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard over the odd-suffixed names (_1, _3, _5). If another placed piece already
        ' sits at exactly this Top and Left, the drop is undone and the handler exits before any
        ' form opens or the counter moves. triangle19_1 is excluded by name because a snap has
        ' just disabled it. The guard runs whether or not a snap happened.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle19_1.Top = ctrl4.Top And triangle19_1.Left = ctrl4.Left And ctrl4.Name <> "triangle19_1" Then
                                triangle19_1.Enabled = True
                                triangle19_1.Top = triangle19_2.Top
                                triangle19_1.Left = triangle19_2.Left
                                triangle19_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A right snap opens its own new calculseul window, shown before its fields are filled.
        ' Row 1 always holds the snapped neighbour's d value and chiffre1g; rows 2 and 3 are
        ' filled only when trd1 or trh1 is set. operation picks the sign, and any value other than
        ' 1 to 4 leaves the rows without operands or a sign.
        If trg1 = 1 Then
            Dim frm1 As New calculseul()
            frm1.Show()
            If operation = 1 Then   '-----------------------------addition-----------------------------------
                frm1.chiffre1.Text = chiffre2d
                frm1.chiffre2.Text = chiffre1g
                frm1.signe1.Text = "+"
            Else
                If operation = 2 Then   '-----------------------soustraction-----------------------------------
                    ' Subtraction shows whichever value compares greater first, and on a tie the
                    ' Else branch puts this piece's value first. Example: chiffre2d = 4 and
                    ' chiffre1g = 9; 4 > 9 is false, so the row reads 9 − 4.
                    If chiffre2d > chiffre1g Then
                        frm1.chiffre1.Text = chiffre2d
                        frm1.chiffre2.Text = chiffre1g
                    Else
                        frm1.chiffre1.Text = chiffre1g
                        frm1.chiffre2.Text = chiffre2d
                    End If
                    frm1.signe1.Text = "-"
                Else
                    If operation = 3 Then   '-----------------------multiplication-----------------------------------
                        Randomize()
                        ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1
                        ' lies from 1 up to but not including 3, and Int gives 1 or 2 with equal
                        ' odds. Example: Rnd 0.7 gives 2.4, Int 2, so this piece's value is shown
                        ' first. Randomize reseeds before each draw.
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            frm1.chiffre1.Text = chiffre2d
                            frm1.chiffre2.Text = chiffre1g
                        Else
                            frm1.chiffre1.Text = chiffre1g
                            frm1.chiffre2.Text = chiffre2d
                        End If
                        frm1.signe1.Text = "x"
                    Else
                        If operation = 4 Then   '-----------------------division-----------------------------------
                            ' Division orders its operands the same way as subtraction, so the
                            ' greater value is always shown as the dividend.
                            If chiffre2d > chiffre1g Then
                                frm1.chiffre1.Text = chiffre2d
                                frm1.chiffre2.Text = chiffre1g
                            Else
                                frm1.chiffre1.Text = chiffre1g
                                frm1.chiffre2.Text = chiffre2d
                            End If
                            frm1.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 pairs the second neighbour's g value (chiffre3g) with chiffre1d and follows
            ' the same ordering rules per operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then   '-----------------------------addition-----------------------------------
                    frm1.chiffre3.Text = chiffre3g
                    frm1.chiffre4.Text = chiffre1d
                    frm1.signe2.Text = "+"
                Else
                    If operation = 2 Then   '-----------------------soustraction-----------------------------------
                        If chiffre3g > chiffre1d Then
                            frm1.chiffre3.Text = chiffre3g
                            frm1.chiffre4.Text = chiffre1d
                        Else
                            frm1.chiffre3.Text = chiffre1d
                            frm1.chiffre4.Text = chiffre3g
                        End If
                        frm1.signe2.Text = "-"
                    Else
                        If operation = 3 Then   '-----------------------multiplication-----------------------------------
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                frm1.chiffre3.Text = chiffre3g
                                frm1.chiffre4.Text = chiffre1d
                            Else
                                frm1.chiffre3.Text = chiffre1d
                                frm1.chiffre4.Text = chiffre3g
                            End If
                            frm1.signe2.Text = "x"
                        Else
                            If operation = 4 Then   '-----------------------division-----------------------------------
                                If chiffre3g > chiffre1d Then
                                    frm1.chiffre3.Text = chiffre3g
                                    frm1.chiffre4.Text = chiffre1d
                                Else
                                    frm1.chiffre3.Text = chiffre1d
                                    frm1.chiffre4.Text = chiffre3g
                                End If
                                frm1.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' Row 3 pairs the lower neighbour's h value (chiffre4h) with chiffre1b, with the same
            ' ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then   '-----------------------------addition-----------------------------------
                    frm1.chiffre5.Text = chiffre4h
                    frm1.chiffre6.Text = chiffre1b
                    frm1.signe3.Text = "+"
                Else
                    If operation = 2 Then   '-----------------------soustraction-----------------------------------
                        If chiffre4h > chiffre1b Then
                            frm1.chiffre5.Text = chiffre4h
                            frm1.chiffre6.Text = chiffre1b
                        Else
                            frm1.chiffre5.Text = chiffre1b
                            frm1.chiffre6.Text = chiffre4h
                        End If
                        frm1.signe3.Text = "-"
                    Else
                        If operation = 3 Then   '-----------------------multiplication-----------------------------------
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                frm1.chiffre5.Text = chiffre4h
                                frm1.chiffre6.Text = chiffre1b
                            Else
                                frm1.chiffre5.Text = chiffre1b
                                frm1.chiffre6.Text = chiffre4h
                            End If
                            frm1.signe3.Text = "x"
                        Else
                            If operation = 4 Then   '-----------------------division-----------------------------------
                                If chiffre4h > chiffre1b Then
                                    frm1.chiffre5.Text = chiffre4h
                                    frm1.chiffre6.Text = chiffre1b
                                Else
                                    frm1.chiffre5.Text = chiffre1b
                                    frm1.chiffre6.Text = chiffre4h
                                End If
                                frm1.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' Rows with no neighbour are filled with "/" and their answer boxes disabled, so only
            ' rows with real operands can be answered.
            If trd1 = 0 Then
                frm1.chiffre3.Text = "/"
                frm1.chiffre4.Text = "/"
                frm1.resultat2.Text = "/"
                frm1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                frm1.chiffre5.Text = "/"
                frm1.chiffre6.Text = "/"
                frm1.resultat3.Text = "/"
                frm1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are empty; a single operation
            ' leaves nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                frm1.total.Text = "/"
                frm1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of an active row gets a label of
            ' nombrechiffre followed by " x"; m1 and m2 are always set, m3 to m6 only for rows
            ' that exist.
            If chiffremultiple = 1 Then         'affichage du calcul multiplication chiffre
                frm1.m1.Text = nombrechiffre & " x"
                frm1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    frm1.m3.Text = nombrechiffre & " x"
                    frm1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    frm1.m5.Text = nombrechiffre & " x"
                    frm1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '-----------------------deplacement gauche------------------
        If trg1 = 0 Then
            ' The left attempt runs only when the right one did not snap. It mirrors the right
            ' scan: the target spot is 30 px left of the candidate, the candidate's g value is
            ' used and its colour must be 3 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: candidate at Left 130, Top 200; a drop at Left 95, Top
                                ' 204 gives 95 − 100 = −5 and 204 − 200 = 4, both inside ±10, so
                                ' the piece snaps to Left 100, Top 200.
                                If triangle19_1.Top - ctrl.Top <= 10 And triangle19_1.Top - ctrl.Top >= -10 And triangle19_1.Left - (ctrl.Left - 30) <= 10 And triangle19_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then  '4 rouge  2 vert 1 bleu 3 jaune
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg        'la valeur du champ du triangle
                                        triangle19_1.Top = ctrl.Top
                                        triangle19_1.Left = ctrl.Left - 30
                                        triangle19_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set on a left snap and is not reset anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        ' As on the right path, a near miss with the wrong colour
                                        ' ends the handler, so the down attempt is skipped.
                                        triangle19_1.Top = triangle19_2.Top
                                        triangle19_1.Left = triangle19_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second neighbour on the left path: a placed piece exactly 30 px further left at the
            ' same Top, whose d colour must be 2 or 4. Its value goes to chiffre3d and is paired
            ' with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle19_1.Left - 30 = ctrl2.Left And triangle19_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then  '4 rouge  2 vert 1 bleu 3 jaune
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred        'la valeur du champ du triangle
                                            trd2 = 1
                                        Else
                                            ' Mismatch undoes the left snap: back onto
                                            ' triangle19_2's spot and re-enabled.
                                            triangle19_1.Top = triangle19_2.Top
                                            triangle19_1.Left = triangle19_2.Left
                                            triangle19_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Third neighbour on the left path: the same exact 53 px-below test as on the right
            ' path, writing the shared chiffre4h and setting trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle19_1.Top + 53 = ctrl3.Top And triangle19_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then  '4 rouge  2 vert 1 bleu 3 jaune
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle19_1.Top = triangle19_2.Top
                                            triangle19_1.Left = triangle19_2.Left
                                            triangle19_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard as on the right path; on a hit the left snap is undone before any
            ' form opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_1.Top = ctrl4.Top And triangle19_1.Left = ctrl4.Left And ctrl4.Name <> "triangle19_1" Then
                                    triangle19_1.Enabled = True
                                    triangle19_1.Top = triangle19_2.Top
                                    triangle19_1.Left = triangle19_2.Left
                                    triangle19_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The left snap opens its own calculseul window. Row 1 pairs the snapped neighbour's g
            ' value (chiffre2g) with this piece's chiffre1d.
            If trg2 = 1 Then
                Dim frm2 As New calculseul()
                frm2.Show()
                If operation = 1 Then   '-----------------------------addition-----------------------------------
                    frm2.chiffre1.Text = chiffre2g
                    frm2.chiffre2.Text = chiffre1d
                    frm2.signe1.Text = "+"
                Else
                    If operation = 2 Then   '-----------------------soustraction-----------------------------------
                        ' Larger-first ordering as before; on a tie this piece's chiffre1d goes
                        ' first.
                        If chiffre2g > chiffre1d Then
                            frm2.chiffre1.Text = chiffre2g
                            frm2.chiffre2.Text = chiffre1d
                        Else
                            frm2.chiffre1.Text = chiffre1d
                            frm2.chiffre2.Text = chiffre2g
                        End If
                        frm2.signe1.Text = "-"
                    Else
                        If operation = 3 Then   '-----------------------multiplication-----------------------------------
                            Randomize()
                            ' Same coin flip as on the right path: 1 keeps the neighbour's value
                            ' first, 2 swaps the operands.
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                frm2.chiffre1.Text = chiffre2g
                                frm2.chiffre2.Text = chiffre1d
                            Else
                                frm2.chiffre1.Text = chiffre1d
                                frm2.chiffre2.Text = chiffre2g
                            End If
                            frm2.signe1.Text = "x"
                        Else
                            If operation = 4 Then   '-----------------------division-----------------------------------
                                If chiffre2g > chiffre1d Then
                                    frm2.chiffre1.Text = chiffre2g
                                    frm2.chiffre2.Text = chiffre1d
                                Else
                                    frm2.chiffre1.Text = chiffre1d
                                    frm2.chiffre2.Text = chiffre2g
                                End If
                                frm2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 pairs the far-left neighbour's d value (chiffre3d) with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then   '-----------------------------addition-----------------------------------
                        frm2.chiffre3.Text = chiffre3d
                        frm2.chiffre4.Text = chiffre1g
                        frm2.signe2.Text = "+"
                    Else
                        If operation = 2 Then   '-----------------------soustraction-----------------------------------
                            If chiffre3d > chiffre1g Then
                                frm2.chiffre3.Text = chiffre3d
                                frm2.chiffre4.Text = chiffre1g
                            Else
                                frm2.chiffre3.Text = chiffre1g
                                frm2.chiffre4.Text = chiffre3d
                            End If
                            frm2.signe2.Text = "-"
                        Else
                            If operation = 3 Then   '-----------------------multiplication-----------------------------------
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    frm2.chiffre3.Text = chiffre3d
                                    frm2.chiffre4.Text = chiffre1g
                                Else
                                    frm2.chiffre3.Text = chiffre1g
                                    frm2.chiffre4.Text = chiffre3d
                                End If
                                frm2.signe2.Text = "x"
                            Else
                                If operation = 4 Then   '-----------------------division-----------------------------------
                                    If chiffre3d > chiffre1g Then
                                        frm2.chiffre3.Text = chiffre3d
                                        frm2.chiffre4.Text = chiffre1g
                                    Else
                                        frm2.chiffre3.Text = chiffre1g
                                        frm2.chiffre4.Text = chiffre3d
                                    End If
                                    frm2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 pairs chiffre4h with chiffre1b exactly as on the right path.
                If trh2 = 1 Then
                    If operation = 1 Then   '-----------------------------addition-----------------------------------
                        frm2.chiffre5.Text = chiffre4h
                        frm2.chiffre6.Text = chiffre1b
                        frm2.signe3.Text = "+"
                    Else
                        If operation = 2 Then   '-----------------------soustraction-----------------------------------
                            If chiffre4h > chiffre1b Then
                                frm2.chiffre5.Text = chiffre4h
                                frm2.chiffre6.Text = chiffre1b
                            Else
                                frm2.chiffre5.Text = chiffre1b
                                frm2.chiffre6.Text = chiffre4h
                            End If
                            frm2.signe3.Text = "-"
                        Else
                            If operation = 3 Then   '-----------------------multiplication-----------------------------------
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    frm2.chiffre5.Text = chiffre4h
                                    frm2.chiffre6.Text = chiffre1b
                                Else
                                    frm2.chiffre5.Text = chiffre1b
                                    frm2.chiffre6.Text = chiffre4h
                                End If
                                frm2.signe3.Text = "x"
                            Else
                                If operation = 4 Then   '-----------------------division-----------------------------------
                                    If chiffre4h > chiffre1b Then
                                        frm2.chiffre5.Text = chiffre4h
                                        frm2.chiffre6.Text = chiffre1b
                                    Else
                                        frm2.chiffre5.Text = chiffre1b
                                        frm2.chiffre6.Text = chiffre4h
                                    End If
                                    frm2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Placeholder rules as on the right path, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    frm2.chiffre3.Text = "/"
                    frm2.chiffre4.Text = "/"
                    frm2.resultat2.Text = "/"
                    frm2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    frm2.chiffre5.Text = "/"
                    frm2.chiffre6.Text = "/"
                    frm2.resultat3.Text = "/"
                    frm2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    frm2.total.Text = "/"
                    frm2.total.Enabled = False
                End If
                ' Prefix labels as on the right path, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then         'affichage du calcul multiplication chiffre
                    frm2.m1.Text = nombrechiffre & " x"
                    frm2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        frm2.m3.Text = nombrechiffre & " x"
                        frm2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        frm2.m5.Text = nombrechiffre & " x"
                        frm2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '-----------------------deplacement bas------------------
        If trg1 = 0 And trg2 = 0 Then   'si le deplacement n'est pas possible droite ou gauche alors deplacement vers le bas
            ' The down attempt is the last resort. Here the target spot lies about 53 px above the
            ' candidate, whose h colour must be 1 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: candidate at Top 300, Left 120; a drop at Top 250, Left
                                ' 125 gives 250 − 300 + 53 = 3 and 125 − 120 = 5, both inside ±10,
                                ' so the piece snaps to Top 247, Left 120.
                                If triangle19_1.Top - ctrl.Top + 53 <= 10 And triangle19_1.Top - ctrl.Top + 53 >= -10 And triangle19_1.Left - ctrl.Left <= 10 And triangle19_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then  '4 rouge  2 vert 1 bleu 3 jaune
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh        'la valeur du champ du triangle
                                        triangle19_1.Top = ctrl.Top - 53
                                        triangle19_1.Left = ctrl.Left
                                        triangle19_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A near miss with the wrong colour sends the piece back
                                        ' and ends the handler.
                                        triangle19_1.Top = triangle19_2.Top
                                        triangle19_1.Left = triangle19_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece snapped above the target, look for a placed piece exactly 30 px to
            ' its left at the same Top. Its d colour must be 2 or 4, and its value goes to
            ' chiffre3d with trd3 set.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle19_1.Left - 30 = ctrl2.Left And triangle19_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then  '4 rouge  2 vert 1 bleu 3 jaune
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred        'la valeur du champ du triangle
                                            trd3 = 1
                                        Else
                                            ' Mismatch undoes the down snap: back onto
                                            ' triangle19_2's spot and re-enabled.
                                            triangle19_1.Top = triangle19_2.Top
                                            triangle19_1.Left = triangle19_2.Left
                                            triangle19_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A placed piece exactly 30 px to the right at the same Top is also colour-checked
            ' through its g suffix and must be 3 or 4; a mismatch undoes the down snap like the
            ' other neighbour checks.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle19_1.Left + 30 = ctrl3.Left And triangle19_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then  '4 rouge  2 vert 1 bleu 3 jaune
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg        'la valeur du champ du triangle
                                            trd3 = 1
                                        Else
                                            triangle19_1.Top = triangle19_2.Top
                                            triangle19_1.Left = triangle19_2.Left
                                            triangle19_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard, run after the down attempt.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_1.Top = ctrl4.Top And triangle19_1.Left = ctrl4.Left And ctrl4.Name <> "triangle19_1" Then
                                    triangle19_1.Enabled = True
                                    triangle19_1.Top = triangle19_2.Top
                                    triangle19_1.Left = triangle19_2.Left
                                    triangle19_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The down snap opens its own calculseul window. Row 1 pairs the lower neighbour's h
            ' value (chiffre2h) with chiffre1b; row 2 uses chiffre3d against chiffre1g when trd3
            ' is set.
            If trg3 = 1 Then
                Dim frm3 As New calculseul()
                frm3.Show()
                If operation = 1 Then   '-----------------------------addition-----------------------------------
                    frm3.chiffre1.Text = chiffre2h
                    frm3.chiffre2.Text = chiffre1b
                    frm3.signe1.Text = "+"
                Else
                    If operation = 2 Then   '-----------------------soustraction-----------------------------------
                        If chiffre2h > chiffre1b Then
                            frm3.chiffre1.Text = chiffre2h
                            frm3.chiffre2.Text = chiffre1b
                        Else
                            frm3.chiffre1.Text = chiffre1b
                            frm3.chiffre2.Text = chiffre2h
                        End If
                        frm3.signe1.Text = "-"
                    Else
                        If operation = 3 Then   '-----------------------multiplication-----------------------------------
                            Randomize()
                            ' Same 1-or-2 coin flip for operand order.
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                frm3.chiffre1.Text = chiffre2h
                                frm3.chiffre2.Text = chiffre1b
                            Else
                                frm3.chiffre1.Text = chiffre1b
                                frm3.chiffre2.Text = chiffre2h
                            End If
                            frm3.signe1.Text = "x"
                        Else
                            If operation = 4 Then   '-----------------------division-----------------------------------
                                If chiffre2h > chiffre1b Then
                                    frm3.chiffre1.Text = chiffre2h
                                    frm3.chiffre2.Text = chiffre1b
                                Else
                                    frm3.chiffre1.Text = chiffre1b
                                    frm3.chiffre2.Text = chiffre2h
                                End If
                                frm3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 follows the same per-operation rules as on the left path.
                If trd3 = 1 Then
                    If operation = 1 Then   '-----------------------------addition-----------------------------------
                        frm3.chiffre3.Text = chiffre3d
                        frm3.chiffre4.Text = chiffre1g
                        frm3.signe2.Text = "+"
                    Else
                        If operation = 2 Then   '-----------------------soustraction-----------------------------------
                            If chiffre3d > chiffre1g Then
                                frm3.chiffre3.Text = chiffre3d
                                frm3.chiffre4.Text = chiffre1g
                            Else
                                frm3.chiffre3.Text = chiffre1g
                                frm3.chiffre4.Text = chiffre3d
                            End If
                            frm3.signe2.Text = "-"
                        Else
                            If operation = 3 Then   '-----------------------multiplication-----------------------------------
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    frm3.chiffre3.Text = chiffre3d
                                    frm3.chiffre4.Text = chiffre1g
                                Else
                                    frm3.chiffre3.Text = chiffre1g
                                    frm3.chiffre4.Text = chiffre3d
                                End If
                                frm3.signe2.Text = "x"
                            Else
                                If operation = 4 Then   '-----------------------division-----------------------------------
                                    If chiffre3d > chiffre1g Then
                                        frm3.chiffre3.Text = chiffre3d
                                        frm3.chiffre4.Text = chiffre1g
                                    Else
                                        frm3.chiffre3.Text = chiffre1g
                                        frm3.chiffre4.Text = chiffre3d
                                    End If
                                    frm3.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then   '-----------------------------addition-----------------------------------
                        frm3.chiffre5.Text = chiffre4h
                        frm3.chiffre6.Text = chiffre1b
                        frm3.signe3.Text = "+"
                    Else
                        If operation = 2 Then   '-----------------------soustraction-----------------------------------
                            If chiffre4h > chiffre1b Then
                                frm3.chiffre5.Text = chiffre4h
                                frm3.chiffre6.Text = chiffre1b
                            Else
                                frm3.chiffre5.Text = chiffre1b
                                frm3.chiffre6.Text = chiffre4h
                            End If
                            frm3.signe3.Text = "-"
                        Else
                            If operation = 3 Then   '-----------------------multiplication-----------------------------------
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    frm3.chiffre5.Text = chiffre4h
                                    frm3.chiffre6.Text = chiffre1b
                                Else
                                    frm3.chiffre5.Text = chiffre1b
                                    frm3.chiffre6.Text = chiffre4h
                                End If
                                frm3.signe3.Text = "x"
                            Else
                                If operation = 4 Then   '-----------------------division-----------------------------------
                                    If chiffre4h > chiffre1b Then
                                        frm3.chiffre5.Text = chiffre4h
                                        frm3.chiffre6.Text = chiffre1b
                                    Else
                                        frm3.chiffre5.Text = chiffre1b
                                        frm3.chiffre6.Text = chiffre4h
                                    End If
                                    frm3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Placeholder rules as on the other paths, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    frm3.chiffre3.Text = "/"
                    frm3.chiffre4.Text = "/"
                    frm3.resultat2.Text = "/"
                    frm3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    frm3.chiffre5.Text = "/"
                    frm3.chiffre6.Text = "/"
                    frm3.resultat3.Text = "/"
                    frm3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    frm3.total.Text = "/"
                    frm3.total.Enabled = False
                End If

                ' Prefix labels as on the other paths, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then         'affichage du calcul multiplication chiffre
                    frm3.m1.Text = nombrechiffre & " x"
                    frm3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        frm3.m3.Text = nombrechiffre & " x"
                        frm3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        frm3.m5.Text = nombrechiffre & " x"
                        frm3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' A piece is counted once for a successful snap in any direction. Every undo path leaves
        ' through Exit Sub before this point, so rejected drops are never counted. compteur shows
        ' the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1      'pour compter le nombre de triangles
            compteur.Text = compteurtriangle
        End If
        ' No snap in any direction: the piece returns onto triangle19_2's position. It is still
        ' enabled, because only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then  'si le deplacement n'est pas possible alors triangle19_1 revient en triangle19_2
            triangle19_1.Top = triangle19_2.Top
            triangle19_1.Left = triangle19_2.Left
        End If

    End Sub

End Class
