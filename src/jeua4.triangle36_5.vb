' Handles the mouse release on the draggable triangle piece triangle36_5 inside Panel1. The right
' button swaps it for triangle36_6. Otherwise the piece is tried against already placed pieces in
' three ways in turn (to the right of one, to the left of one, above one), and only the first way
' that snaps runs. Each try sets couleur1 before calling couleur_triangle and reads couleur after
' it, and sets chiffre before chiffrage and then copies chiffreg, chiffred or chiffreh. A wrong
' colour or an overlap sends the piece back to triangle36_2's position. A successful snap opens a
' calculseul form with one exercise row per touching edge and raises the counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over the piece, so it is also the point where a drop is judged.
    ''' All outcomes end in one of three states: the piece snapped and disabled with a calculseul
    ''' form shown, the piece moved back to triangle36_2's position and enabled, or the swap to
    ''' triangle36_6.
    ''' </summary>
    Private Sub triangle36_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_5.MouseUpEvent
        ' Button 2 is the right button. It swaps this piece for triangle36_6. The rest of the
        ' handler does not run afterwards, on the now hidden triangle36_5.
        If e.button = 2 Then
            triangle36_5.Visible = False
            triangle36_6.Visible = True
            triangle36_6.BringToFront()
            Exit Sub

        End If
        ' Only the left button ends the drag state; a release of any other button that is not the
        ' right one leaves _mouseDown as it was but still runs the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags are shared fields, so they are cleared on every release. Each group of
        ' three belongs to one placement mode: trg* says the main snap happened, trd* a side
        ' neighbour matched, trh* a bottom neighbour matched. The form-filling blocks read them,
        ' and stale values from an earlier drop would add rows that do not exist.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The numbers carried by this piece's own edges. Each exercise pairs one of them with the
        ' number read from the touching edge of a neighbour: chiffre1g faces the piece on the
        ' left, chiffre1d the piece on the right, and chiffre1b the piece below.
        chiffre1g = 6
        chiffre1d = 6
        chiffre1b = 3

        ' Candidate names are built as "triangle" & a & "_" & b, so a=12, b=4 gives
        ' "triangle12_4". Only even suffixes 2, 4 and 6 with indices 1 to 61 are tried. Each name
        ' is found by scanning all of Panel1.Controls, so a name with no control is silently
        ' skipped.
        For a = 1 To 61 'triangles vers le haut à gauche
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled marks a piece that is already placed. The Top test keeps only
                        ' pieces lifted clear of the base: with socle1.Top = 500 and a piece
                        ' height of 53, a candidate must have Top below 447.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'l'autre triangle est le bon en terme de couleur
                            ' Mid from position 9 drops the eight-character "triangle" prefix, and
                            ' a length of 12 reaches the end of any such name. So "triangle12_4"
                            ' gives "12_4" and couleur1 becomes "coul12_4d", the right-edge entry
                            ' of that piece for couleur_triangle.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels of the slot just right of the
                            ' candidate. With the candidate at Top 205, Left 300 and this piece
                            ' dropped at Top 200, Left 335, both differences are -5 and 5, so the
                            ' piece will be snapped to Top 205, Left 330.
                            If triangle36_5.Top - ctrl.Top <= 10 And triangle36_5.Top - ctrl.Top >= -10 And _
                               triangle36_5.Left - (ctrl.Left + 30) <= 10 And triangle36_5.Left - (ctrl.Left + 30) >= -10 Then ' il est au bon endroit
                                ' Each edge accepts its own pair of colour codes: the right edge
                                ' takes 3 or 4, the left edge 2 or 4 and the bottom edge 1 or 4,
                                ' so code 4 fits every edge.
                                If couleur = 3 Or couleur = 4 Then 'le triangle que l'on quitte a la bonne couleur
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage writes its result into chiffred. It is copied at
                                    ' once into chiffre2d, because later calls for other edges
                                    ' reuse the same output fields.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot is what lets the neighbour checks
                                    ' below use exact equality on offsets of 30 and 53 pixels
                                    ' instead of a tolerance.
                                    triangle36_5.Top = ctrl.Top
                                    triangle36_5.left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. Every search in this
                                    ' handler recognises placed pieces by Enabled = False.
                                    triangle36_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch on the main contact aborts the whole drop:
                                    ' the piece goes back to triangle36_2's position. No form is
                                    ' shown and the counter is left unchanged.
                                    triangle36_5.Top = triangle36_2.Top
                                    triangle36_5.Left = triangle36_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                    Next
            Next
        Next
        ' Once snapped, the piece is checked for a placed neighbour exactly 30 pixels to its
        ' right. The neighbour's left edge ("g") must carry code 2 or 4.
        If trg1 = 1 Then
            For c = 1 To 61 'triangles vers le haut à droite
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the main search, neighbours are not filtered by their height
                            ' against socle1. Being disabled is enough.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works only because the piece was snapped above. A
                                ' neighbour placed one pixel off is ignored rather than rejected.
                                If triangle36_5.Left + 30 = ctrl2.Left And triangle36_5.Top = ctrl2.Top Then
                                    'nouveau triangle à l'emplacement désiré
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The right neighbour's left-edge number. It is paired
                                        ' later with chiffre1d in the second exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour with the wrong colour undoes the snap. The
                                        ' piece was already disabled when it snapped, so it must
                                        ' be re-enabled here, or it would stay undraggable and
                                        ' count as placed in later searches.
                                        triangle36_5.Top = triangle36_2.Top
                                        triangle36_5.Left = triangle36_2.Left
                                        triangle36_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' The third check looks for a placed piece exactly 53 pixels below, with the same Left.
        ' Its "h" edge must carry code 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61 'triangles vers le bas de gauche
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle36_5.Top + 53 = ctrl3.Top And triangle36_5.Left = ctrl3.Left Then
                                    'nouveau triangle à l'emplacement désiré
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is filled by the bottom-neighbour search in
                                        ' the first and second modes, and the third row of the
                                        ' form reads it.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle36_5.Top = triangle36_2.Top
                                        triangle36_5.Left = triangle36_2.Left
                                        triangle36_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

        End If


        ' Collision test against pieces with odd suffixes 1, 3 and 5. If any placed one sits at
        ' exactly this piece's Top and Left, the drop is refused, even after a successful snap.
        For h = 1 To 61 'vers sa position d'origine s'il n'y a pas de bon triangle
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle36_5 itself has suffix 5 and has just been disabled by the
                            ' snap, so without the name test it would match its own position and
                            ' refuse every drop.
                            If triangle36_5.Top = ctrl4.Top And triangle36_5.left = ctrl4.Left And ctrl4.Name <> "triangle36_5" Then
                                triangle36_5.Enabled = True
                                triangle36_5.Top = triangle36_2.Top
                                triangle36_5.Left = triangle36_2.Left
                                triangle36_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only a successful snap opens a new calculseul form. Row 1 pairs the number of the
        ' touched piece's right edge (chiffre2d) with this piece's left number (chiffre1g).
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation selects the exercise type: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division. Any other value leaves the row's fields untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the result is never negative:
                ' chiffre2d = 2 and chiffre1g = 6 give "6 - 2". On equal values the else branch
                ' runs, which shows the same digits.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication order is random. Rnd returns a value in [0, 1), so Int(2 * Rnd()
                ' + 1) is 1 or 2. For example, 0.7 gives Int(2.4) = 2, which swaps the operands.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division also puts the larger value first, so chiffre2d = 3 and chiffre1g = 6
                ' give "6 : 3".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 exists only when a right neighbour matched. It pairs that neighbour's
            ' left-edge number chiffre3g with this piece's right number chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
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
            End If
            ' Row 3 exists only when a bottom neighbour matched. It pairs chiffre4h with this
            ' piece's bottom number chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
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
            End If
            ' Rows with no neighbour are filled with "/" and their answer box is disabled, so only
            ' real contacts ask for a result.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' With neither extra row, the total box is disabled as well, leaving a single-exercise
            ' form.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets a "nombrechiffre x" prefix
            ' label. m1 and m2 are always set, but m3 to m6 are set only for rows that exist.
            If chiffremultiple = 1 Then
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
        End If

        ' Second mode, tried only when the first found no placed piece to sit right of. Here the
        ' piece is placed to the left of a placed piece: the candidate's left edge ("g") meets
        ' this piece's right number chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61 'triangles vers le haut à droite
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'l'autre triangle est le bon en terme de couleur
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target slot is 30 pixels left of the candidate. With the
                                ' candidate at Left 300, a drop at Left 275 gives 275 - 270 = 5,
                                ' which is accepted, and the piece snaps to Left 270.
                                If triangle36_5.Top - ctrl.Top <= 10 And triangle36_5.Top - ctrl.Top >= -10 And _
                                   triangle36_5.Left - (ctrl.Left - 30) <= 10 And triangle36_5.Left - (ctrl.Left - 30) >= -10 Then ' il est au bon endroit
                                    If couleur = 2 Or couleur = 4 Then 'le triangle que l'on quitte a la bonne couleur
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle36_5.Top = ctrl.Top
                                        triangle36_5.left = ctrl.Left - 30
                                        triangle36_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode and is not read in this
                                        ' handler.
                                        gauche = 1
                                    Else
                                        triangle36_5.Top = triangle36_2.Top
                                        triangle36_5.Left = triangle36_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The side neighbour is now checked 30 pixels to the left. Its right edge ("d") must
            ' carry 3 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 'triangles vers le haut à droite
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle36_5.Left - 30 = ctrl2.Left And triangle36_5.Top = ctrl2.Top Then
                                        ' nouveau triangle à l'emplacement désiré
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle36_5.Top = triangle36_2.Top
                                            triangle36_5.Left = triangle36_2.Left
                                            triangle36_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The bottom-neighbour check is the same as in the first mode, and it fills the same
            ' chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61 'triangles vers le bas de gauche
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle36_5.Top + 53 = ctrl3.Top And triangle36_5.Left = ctrl3.Left Then
                                        'nouveau triangle à l'emplacement désiré
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle36_5.Top = triangle36_2.Top
                                            triangle36_5.Left = triangle36_2.Left
                                            triangle36_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If

            ' Same collision test as in the first mode. It also runs when nothing snapped, and
            ' then compares the piece's raw drop position.
            For h = 1 To 61 'vers sa position d'origine s'il n'y a pas de bon triangle
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_5.Top = ctrl4.Top And triangle36_5.left = ctrl4.Left And ctrl4.Name <> "triangle36_5" Then
                                    triangle36_5.Enabled = True
                                    triangle36_5.Top = triangle36_2.Top
                                    triangle36_5.Left = triangle36_2.Left
                                    triangle36_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the touched piece's left-edge number chiffre2g with this piece's right
            ' number chiffre1d. The ordering rules per operation are the same as in the first
            ' mode.
            If trg2 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's right-edge number chiffre3d with this piece's
                ' left number chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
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
                End If
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If


        End If
        ' Third mode, tried only when neither side placement snapped. The piece is placed directly
        ' above a placed piece, whose bottom edge ("h") is matched.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 'triangles vers le haut à gauche
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'l'autre triangle est le bon en terme de couleur
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 shifts the target to one piece-height above the
                                ' candidate. With the candidate at Top 300, a drop at Top 250
                                ' gives 250 - 300 + 53 = 3, which is accepted, and the piece snaps
                                ' to Top 247.
                                If triangle36_5.Top - ctrl.Top + 53 <= 10 And triangle36_5.Top - ctrl.Top + 53 >= -10 And _
                                   triangle36_5.Left - ctrl.Left <= 10 And triangle36_5.Left - ctrl.Left >= -10 Then ' il est au bon endroit
                                    If couleur = 1 Or couleur = 4 Then 'le triangle que l'on quitte a la bonne couleur
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snaps exactly one piece-height (53 pixels) above the
                                        ' candidate, with the same Left.
                                        triangle36_5.Top = ctrl.Top - 53
                                        triangle36_5.left = ctrl.Left
                                        triangle36_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle36_5.Top = triangle36_2.Top
                                        triangle36_5.Left = triangle36_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Checks for a placed piece exactly 30 pixels to the left. Its right-edge number goes
            ' to chiffre3d and sets trd3.
            If trg3 = 1 Then

                For c = 1 To 61 'triangles vers le haut à droite
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle36_5.Left - 30 = ctrl2.Left And triangle36_5.Top = ctrl2.Top Then
                                        'nouveau triangle à l'emplacement désiré
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle36_5.Top = triangle36_2.Top
                                            triangle36_5.Left = triangle36_2.Left
                                            triangle36_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If

            ' Checks for a placed piece exactly 30 pixels to the right, with its left edge ("g")
            ' on code 2 or 4. A match also sets trd3, so both side checks feed the same row flag.
            If trg3 = 1 Then

                For f = 1 To 61 'triangles vers le bas de gauche
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle36_5.Left + 30 = ctrl3.Left And triangle36_5.Top = ctrl3.Top Then
                                        'nouveau triangle à l'emplacement désiré
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle36_5.Top = triangle36_2.Top
                                            triangle36_5.Left = triangle36_2.Left
                                            triangle36_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If

            ' Same collision test as in the other modes. It rejects a snapped piece that landed
            ' exactly on another placed odd-suffix piece.
            For h = 1 To 61 'vers sa position d'origine s'il n'y a pas de bon triangle
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_5.Top = ctrl4.Top And triangle36_5.left = ctrl4.Left And ctrl4.Name <> "triangle36_5" Then
                                    triangle36_5.Enabled = True
                                    triangle36_5.Top = triangle36_2.Top
                                    triangle36_5.Left = triangle36_2.Left
                                    triangle36_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the lower piece's bottom-edge number chiffre2h with this piece's bottom
            ' number chiffre1b.
            If trg3 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' Row 2 reads chiffre3d, the value stored by the left-neighbour search, paired
                ' with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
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
                End If
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If


        ' The counter goes up once per successful snap, whatever the number of matching
        ' neighbours, and its new value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If


        ' When no mode found a placed piece within tolerance, the piece simply returns to
        ' triangle36_2's position. It was never disabled in that case, so Enabled needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle36_5.Top = triangle36_2.Top
            triangle36_5.Left = triangle36_2.Left
        End If


    End Sub
End Class
