' Handles the release of the mouse over the draggable piece triangle15_5 on a board of named
' triangle controls inside Panel1, snapping the piece beside a piece that is already placed when
' the drop lands close enough and the facing colour sides agree. Three placements are tried in a
' fixed order: right of a placed piece, then left of one, then above one. A later placement runs
' only when the earlier ones did not snap. After a snap, the handler checks the new neighbours'
' sides, rejects the spot if another piece already sits there, and opens a calculseul form filled
' with operations built from the values chiffrage returns for the touching sides. The data travels
' through class-level fields: couleur1 and couleur pass through couleur_triangle, chiffre and
' chiffred/chiffreg/chiffreh pass through chiffrage, and the trg/trd/trh flags record which sides
' matched. Any rejected or unsnapped drop sends the piece back to the position of triangle15_2.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs for every button release on triangle15_5. Any release other than the right button goes
    ''' through the placement search below, which works on class-level fields rather than locals, so
    ''' each field read here holds whatever the last writer left in it.
    ''' </summary>
    Private Sub triangle15_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_5.MouseUpEvent
        ' Button 2 is the right button and button 1 the left, in the mouse-button numbering this
        ' control reports. A right release swaps this piece for triangle15_6 and brings that one
        ' to the front. The snap logic below does not run for the now hidden triangle15_5.
        If e.button = 2 Then
            triangle15_5.Visible = False
            triangle15_6.Visible = True
            triangle15_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' A left release ends the drag by clearing the class-level _mouseDown flag. A release
            ' reported with any other button number still runs the whole placement search, with
            ' the flag left unchanged.
            _mouseDown = False
        End If
        '*******************************************************
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own side values are fixed: chiffre1g is 5, and chiffre1d and chiffre1b are
        ' 4. Each becomes the piece's operand in a form row, paired with the value read from the
        ' neighbour whose opposite key was matched. For example, chiffre1g is paired with
        ' chiffre2d when the piece sits right of a neighbour.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1b = 4
        'quand je veux chercher à droite un triangle vide je commence par la gauche a=j
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' This handler disables a piece when it snaps it, so Enabled = False is
                        ' what marks a piece as placed. Candidates must also have their Top above
                        ' socle1.Top minus the height of triangle1_1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' on parcours donc tous les triangles contenu dans Panel1
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            'on prend la couleur du triangle
                            couleur_triangle()
                            'on appelle la fonction qui renvoit le niveau de couleur dans 'couleur' 
                            If triangle15_5.Top - ctrl.Top <= 10 And triangle15_5.Top - ctrl.Top >= -10 And triangle15_5.Left - (ctrl.Left + 30) <= 10 And triangle15_5.Left - (ctrl.Left + 30) >= -10 Then
                                'je vérifie si le triangle que je déplace est de possition disponible
                                If couleur = 3 Or couleur = 4 Then
                                    'si oui je vérifie si sa couleur correspond 
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' Mid(triangle, 9, 12) keeps what follows the eight-character
                                    ' prefix "triangle", so triangle12_4 gives the key
                                    ' "coul12_4d". chiffrage reads that key from chiffre and
                                    ' leaves its answer in chiffred, which is copied at once
                                    ' before any later chiffrage call overwrites it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    'si c'est le cas je le place
                                    triangle15_5.Top = ctrl.Top
                                    ' The drop snaps when it lies within 10 on both axes of the
                                    ' slot 30 to the right of the candidate. A candidate at Left
                                    ' 100, Top 200 accepts a drop at Left 137, Top 195
                                    ' (differences 7 and -5) and moves the piece to Left 130, Top
                                    ' 200.
                                    triangle15_5.Left = ctrl.Left + 30
                                    ' Disabling marks triangle15_5 as placed. The scan does not
                                    ' stop here, so the remaining candidates are compared against
                                    ' the snapped position instead of the original drop point.
                                    triangle15_5.Enabled = False
                                    '**********************************************************
                                    trg1 = 1 ' sert à dire si le triangle a été replacé à gauche
                                Else
                                    ' Landing near a placed piece whose d key is not colour 3 or 4
                                    ' rejects the drop outright. The piece goes back to the
                                    ' position of triangle15_2 and the handler ends with no
                                    ' counter update and no form.
                                    triangle15_5.Top = triangle15_2.Top
                                    triangle15_5.Left = triangle15_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Once snapped right of a piece, the code looks for a placed piece exactly 30 further
        ' right at the same Top. Exact equality is used because the snap has just set Left and Top
        ' as fixed offsets from a placed piece's coordinates.
        If trg1 = 1 Then '*******si je l'ai déplacé à gauche du triangle j'avance à droit de b=i
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' A right-hand neighbour is judged by its g key and needs colour 2
                                ' or 4, mirroring the 3-or-4 test on d keys. Colour 4 passes on
                                ' every side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle15_5.Left + 30 = ctrl2.Left And triangle15_5.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g keeps the right neighbour's value for the
                                        ' second row of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1  'sert à dire si le triangle a été replacé à droite
                                    Else
                                        ' A colour clash with the right neighbour undoes the snap.
                                        ' The piece goes back to the position of triangle15_2 and
                                        ' is re-enabled, because the first search had disabled it.
                                        triangle15_5.Top = triangle15_2.Top
                                        triangle15_5.Left = triangle15_2.Left
                                        triangle15_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '***********************************************************
        'à gauche d'abord
        If trg1 = 1 Then 'si je l'ai déplacé à gauche du triangle j'avance en dessous de b=i et juste a gauche
            ' The lower neighbour must sit exactly 53 below at the same Left. Its h key is read
            ' and must be colour 1 or 4, and its value goes to chiffre4h for the third row.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle15_5.Top + 53 = ctrl3.Top And triangle15_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is taken straight after chiffrage returns,
                                        ' before the overlap check below can still abandon the
                                        ' drop.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' As with the right neighbour, a clash undoes the snap and
                                        ' re-enables the piece.
                                        triangle15_5.Top = triangle15_2.Top
                                        triangle15_5.Left = triangle15_2.Left
                                        triangle15_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '************************************************************************
        'on remet enabled à true
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle15_5.Top = ctrl4.Top And triangle15_5.Left = ctrl4.Left And ctrl4.Name <> "triangle15_5" Then
                                ' On an overlap the piece is re-enabled and sent back to the
                                ' position of triangle15_2. The match flags already set are
                                ' abandoned with the early exit, so no form opens and the counter
                                ' does not move.
                                triangle15_5.Enabled = True
                                triangle15_5.Top = triangle15_2.Top
                                triangle15_5.Left = triangle15_2.Left
                                triangle15_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '*************************************************
        If trg1 = 1 Then
            ' A new calculseul form is created and shown for each successful drop, and its fields
            ' are filled after Show. Row 1 pairs the piece with the placed piece it snapped
            ' against; rows 2 and 3 cover the right and lower neighbours.
            Dim form4 As New calculseul
            form4.Show()
            ' In VB a single-line If applies to every colon-separated statement after Then, so all
            ' three assignments happen only when operation is 1.
            If operation = 1 Then form4.chiffre1.Text = chiffre2d : form4.chiffre2.Text = chiffre1g : form4.signe1.Text = "+"
            If operation = 2 Then
                ' Subtraction puts the larger value first. With chiffre2d = 3 and chiffre1g = 5,
                ' the row reads 5 - 3 rather than 3 - 5.
                If chiffre2d > chiffre1g Then
                    form4.chiffre1.Text = chiffre2d : form4.chiffre2.Text = chiffre1g
                Else
                    form4.chiffre1.Text = chiffre1g : form4.chiffre2.Text = chiffre2d
                End If
                form4.signe1.Text = "-"
            End If
            If operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is either 1 or 2. This
                ' picks at random which operand of the product is written first, and Randomize
                ' reseeds the generator before each pick.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    form4.chiffre1.Text = chiffre2d : form4.chiffre2.Text = chiffre1g
                Else
                    form4.chiffre1.Text = chiffre1g : form4.chiffre2.Text = chiffre2d
                End If
                form4.signe1.Text = "x"
            End If
            ' Division uses the same larger-first ordering as subtraction.
            If operation = 4 Then
                If chiffre2d > chiffre1g Then
                    form4.chiffre1.Text = chiffre2d : form4.chiffre2.Text = chiffre1g
                Else
                    form4.chiffre1.Text = chiffre1g : form4.chiffre2.Text = chiffre2d
                End If
                form4.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right neighbour matched. It pairs that neighbour's
            ' chiffre3g with the piece's own chiffre1d, using the same operand-ordering rules as
            ' row 1.
            If trd1 = 1 Then
                If operation = 1 Then form4.chiffre3.Text = chiffre3g : form4.chiffre4.Text = chiffre1d : form4.signe2.Text = "+"
                If operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        form4.chiffre3.Text = chiffre3g : form4.chiffre4.Text = chiffre1d
                    Else
                        form4.chiffre3.Text = chiffre1d : form4.chiffre4.Text = chiffre3g
                    End If
                    form4.signe2.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form4.chiffre3.Text = chiffre3g : form4.chiffre4.Text = chiffre1d
                    Else
                        form4.chiffre3.Text = chiffre1d : form4.chiffre4.Text = chiffre3g
                    End If
                    form4.signe2.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        form4.chiffre3.Text = chiffre3g : form4.chiffre4.Text = chiffre1d
                    Else
                        form4.chiffre3.Text = chiffre1d : form4.chiffre4.Text = chiffre3g
                    End If
                    form4.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the lower neighbour matched. It pairs chiffre4h with the
            ' piece's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then form4.chiffre5.Text = chiffre4h : form4.chiffre6.Text = chiffre1b : form4.signe3.Text = "+"
                If operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        form4.chiffre5.Text = chiffre4h : form4.chiffre6.Text = chiffre1b
                    Else
                        form4.chiffre5.Text = chiffre1b : form4.chiffre6.Text = chiffre4h
                    End If
                    form4.signe3.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form4.chiffre5.Text = chiffre4h : form4.chiffre6.Text = chiffre1b
                    Else
                        form4.chiffre5.Text = chiffre1b : form4.chiffre6.Text = chiffre4h
                    End If
                    form4.signe3.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        form4.chiffre5.Text = chiffre4h : form4.chiffre6.Text = chiffre1b
                    Else
                        form4.chiffre5.Text = chiffre1b : form4.chiffre6.Text = chiffre4h
                    End If
                    form4.signe3.Text = ":"
                End If
            End If
            ' A row without a matching neighbour shows "/" in its operands and result, and its
            ' result box is disabled. When neither extra row matched, the total box is disabled
            ' too, leaving only row 1 to answer.
            If trd1 = 0 Then form4.chiffre3.Text = "/" : form4.chiffre4.Text = "/" : form4.resultat2.Text = "/" : form4.resultat2.Enabled = False
            If trh1 = 0 Then form4.chiffre5.Text = "/" : form4.chiffre6.Text = "/" : form4.resultat3.Text = "/" : form4.resultat3.Enabled = False
            If trd1 = 0 And trh1 = 0 Then form4.total.Text = "/" : form4.total.Enabled = False
            ' When chiffremultiple is 1, each operand label in a filled row gets the text
            ' nombrechiffre followed by " x"; a nombrechiffre of 3 shows "3 x". Rows left as "/"
            ' get no label.
            If chiffremultiple = 1 Then
                form4.m1.Text = nombrechiffre & " x"
                form4.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    form4.m3.Text = nombrechiffre & " x"
                    form4.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    form4.m5.Text = nombrechiffre & " x"
                    form4.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '****************************************************************************************************************
        '****************************************************************************************************************


        'quand je veux cherchz å droite un triangle vide je commence par la droite a=j
        If trg1 = 0 Then
            ' Runs only when no right-of snap happened. It mirrors the first search with the slot
            ' 30 left of the candidate, judged by the candidate's g key with colour 2 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' on parcours donc tous les triangles contenu dans Panel1
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                'on prend la couleur du triangle
                                couleur_triangle()
                                'on appelle la fonction qui renvoit le niveau de couleur dans 'couleur'
                                If triangle15_5.Top - ctrl.Top <= 10 And triangle15_5.Top - ctrl.Top >= -10 And triangle15_5.Left - (ctrl.Left - 30) <= 10 And triangle15_5.Left - (ctrl.Left - 30) >= -10 Then
                                    'je vérifie si le triangle que je déplace est de possition disponible
                                    If couleur = 2 Or couleur = 4 Then
                                        'si oui je vérifie si sa couleur correspond 
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' Example: the key "coul12_4g" goes through chiffrage, and
                                        ' the value comes back in chiffreg, which is kept as
                                        ' chiffre2g for row 1.
                                        chiffre2g = chiffreg
                                        'si c'est le cas je le place
                                        triangle15_5.Top = ctrl.Top
                                        ' A candidate at Left 100 places the piece at Left 70, at
                                        ' the candidate's Top.
                                        triangle15_5.Left = ctrl.Left - 30
                                        triangle15_5.Enabled = False
                                        '**********************************************************
                                        trg2 = 1
                                        ' gauche is a class-level flag that is set only on this
                                        ' left-of branch.
                                        gauche = 1
                                    Else
                                        ' Being near a candidate whose g colour is not 2 or 4
                                        ' rejects the drop and returns the piece to the position
                                        ' of triangle15_2.
                                        triangle15_5.Top = triangle15_2.Top
                                        triangle15_5.Left = triangle15_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' From the left-of slot, the next neighbour is exactly 30 further left at the same
            ' Top. It is judged by its d key (colour 3 or 4), and its value is kept as chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle15_5.Left - 30 = ctrl2.Left And triangle15_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A clash undoes the snap made just above and
                                            ' re-enables the piece.
                                            triangle15_5.Top = triangle15_2.Top
                                            triangle15_5.Left = triangle15_2.Left
                                            triangle15_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '*****************************************************************************
            If trg2 = 1 Then
                ' The lower neighbour test is the same as in the first branch: exactly 53 below at
                ' the same Left, h key with colour 1 or 4.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle15_5.Top + 53 = ctrl3.Top And triangle15_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle15_5.Top = triangle15_2.Top
                                            triangle15_5.Left = triangle15_2.Left
                                            triangle15_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'on remet enabled à true
            For h = 1 To 61
                ' The same overlap check against odd-suffixed placed pieces runs before this
                ' branch's form is shown.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_5.Top = ctrl4.Top And triangle15_5.Left = ctrl4.Left And ctrl4.Name <> "triangle15_5" Then
                                    triangle15_5.Enabled = True
                                    triangle15_5.Top = triangle15_2.Top
                                    triangle15_5.Left = triangle15_2.Left
                                    triangle15_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '*********
            If trg2 = 1 Then
                ' This branch's form pairs chiffre2g with chiffre1d in row 1, chiffre3d with
                ' chiffre1g in row 2, and chiffre4h with chiffre1b in row 3.
                Dim form4 As New calculseul
                form4.Show()
                If operation = 1 Then form4.chiffre1.Text = chiffre2g : form4.chiffre2.Text = chiffre1d : form4.signe1.Text = "+"
                If operation = 2 Then
                    ' Larger-first ordering again. With chiffre2g = 2 and chiffre1d = 4, the row
                    ' reads 4 - 2.
                    If chiffre2g > chiffre1d Then
                        form4.chiffre1.Text = chiffre2g : form4.chiffre2.Text = chiffre1d
                    Else
                        form4.chiffre1.Text = chiffre1d : form4.chiffre2.Text = chiffre2g
                    End If
                    form4.signe1.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    ' Same random choice of 1 or 2 deciding which operand of the product comes
                    ' first.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form4.chiffre1.Text = chiffre2g : form4.chiffre2.Text = chiffre1d
                    Else
                        form4.chiffre1.Text = chiffre1d : form4.chiffre2.Text = chiffre2g
                    End If
                    form4.signe1.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        form4.chiffre1.Text = chiffre2g : form4.chiffre2.Text = chiffre1d
                    Else
                        form4.chiffre1.Text = chiffre1d : form4.chiffre2.Text = chiffre2g
                    End If
                    form4.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    ' Row 2 here uses the piece's chiffre1g, because the neighbour lies to its
                    ' left.
                    If operation = 1 Then form4.chiffre3.Text = chiffre3d : form4.chiffre4.Text = chiffre1g : form4.signe2.Text = "+"
                    If operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form4.chiffre3.Text = chiffre3d : form4.chiffre4.Text = chiffre1g
                        Else
                            form4.chiffre3.Text = chiffre1g : form4.chiffre4.Text = chiffre3d
                        End If
                        form4.signe2.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            form4.chiffre3.Text = chiffre3d : form4.chiffre4.Text = chiffre1g
                        Else
                            form4.chiffre3.Text = chiffre1g : form4.chiffre4.Text = chiffre3d
                        End If
                        form4.signe2.Text = "x"
                    End If
                    If operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form4.chiffre3.Text = chiffre3d : form4.chiffre4.Text = chiffre1g
                        Else
                            form4.chiffre3.Text = chiffre1g : form4.chiffre4.Text = chiffre3d
                        End If
                        form4.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    ' Row 3 is built exactly as in the first branch.
                    If operation = 1 Then form4.chiffre5.Text = chiffre4h : form4.chiffre6.Text = chiffre1b : form4.signe3.Text = "+"
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            form4.chiffre5.Text = chiffre4h : form4.chiffre6.Text = chiffre1b
                        Else
                            form4.chiffre5.Text = chiffre1b : form4.chiffre6.Text = chiffre4h
                        End If
                        form4.signe3.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            form4.chiffre5.Text = chiffre4h : form4.chiffre6.Text = chiffre1b
                        Else
                            form4.chiffre5.Text = chiffre1b : form4.chiffre6.Text = chiffre4h
                        End If
                        form4.signe3.Text = "x"
                    End If
                    If operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            form4.chiffre5.Text = chiffre4h : form4.chiffre6.Text = chiffre1b
                        Else
                            form4.chiffre5.Text = chiffre1b : form4.chiffre6.Text = chiffre4h
                        End If
                        form4.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows get "/" and a disabled result box, and the total box is disabled
                ' when both extra rows are empty.
                If trd2 = 0 Then form4.chiffre3.Text = "/" : form4.chiffre4.Text = "/" : form4.resultat2.Text = "/" : form4.resultat2.Enabled = False
                If trh2 = 0 Then form4.chiffre5.Text = "/" : form4.chiffre6.Text = "/" : form4.resultat3.Text = "/" : form4.resultat3.Enabled = False
                If trd2 = 0 And trh2 = 0 Then form4.total.Text = "/" : form4.total.Enabled = False
                ' Labels are prefixed only for rows that are filled, as in the first branch.
                If chiffremultiple = 1 Then
                    form4.m1.Text = nombrechiffre & " x"
                    form4.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        form4.m3.Text = nombrechiffre & " x"
                        form4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        form4.m5.Text = nombrechiffre & " x"
                        form4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '***************************************************************************************************************************
        '***************************************************************************************************************************
        'maintenant à gauche--------------------------------------------------------
        'quand je veux chercher à gauche un triangle vide je commence par la droite a=j
        If trg1 = 0 And trg2 = 0 Then
            ' The third search runs only when neither side snap happened. Its slot lies 53 above
            ' the candidate at the same Left, with a tolerance of 10 on both axes, and the
            ' candidate's h key must be colour 1 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' on parcours donc tous les triangles contenu dans Panel1
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                'on prend la couleur du triangle
                                couleur_triangle()
                                'on appelle la fonction qui renvoit le niveau de couleur dans 'couleur' 
                                If triangle15_5.Top - ctrl.Top + 53 <= 10 And triangle15_5.Top - ctrl.Top + 53 >= -10 And triangle15_5.Left - ctrl.Left <= 10 And triangle15_5.Left - ctrl.Left >= -10 Then
                                    'je vérifie si le triangle que je déplace est de possition disponible
                                    If couleur = 1 Or couleur = 4 Then
                                        'si oui je vérifie si sa couleur correspond 
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h becomes row 1's value, paired later with the
                                        ' piece's chiffre1b.
                                        chiffre2h = chiffreh
                                        'si c'est le cas je le place
                                        triangle15_5.Top = ctrl.Top - 53
                                        triangle15_5.Left = ctrl.Left
                                        ' The piece is marked placed, and the scan continues
                                        ' against the new position.
                                        triangle15_5.Enabled = False
                                        '**********************************************************
                                        trg3 = 1
                                    Else
                                        ' A candidate below with the wrong h colour rejects the
                                        ' drop.
                                        triangle15_5.Top = triangle15_2.Top
                                        triangle15_5.Left = triangle15_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'avancer a gauche
            If trg3 = 1 Then
                ' From the slot above, a placed piece exactly 30 to the left at the same Top is
                ' judged by its d key, and its value is kept as chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle15_5.Left - 30 = ctrl2.Left And triangle15_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' A clash undoes the snap and re-enables the piece.
                                            triangle15_5.Top = triangle15_2.Top
                                            triangle15_5.Left = triangle15_2.Left
                                            triangle15_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '******************************************************************
            If trg3 = 1 Then
                ' A placed piece exactly 30 to the right at the same Top is judged by its g key,
                ' and its value is kept as chiffre3g. Both this search and the previous one set
                ' trd3.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle15_5.Left + 30 = ctrl3.Left And triangle15_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            ' A clash here also returns the piece and re-enables
                                            ' it.
                                            triangle15_5.Top = triangle15_2.Top
                                            triangle15_5.Left = triangle15_2.Left
                                            triangle15_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'on remet enabled à true
            For h = 1 To 61
                ' The overlap check against odd-suffixed placed pieces runs once more, before this
                ' branch's form is shown.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_5.Top = ctrl4.Top And triangle15_5.Left = ctrl4.Left And ctrl4.Name <> "triangle15_5" Then
                                    triangle15_5.Enabled = True
                                    triangle15_5.Top = triangle15_2.Top
                                    triangle15_5.Left = triangle15_2.Left
                                    triangle15_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '*************************************
            If trg3 = 1 Then
                ' This branch's form pairs chiffre2h with chiffre1b in row 1, and chiffre3d with
                ' chiffre1g in row 2.
                Dim form4 As New calculseul
                form4.Show()
                If operation = 1 Then form4.chiffre1.Text = chiffre2h : form4.chiffre2.Text = chiffre1b : form4.signe1.Text = "+"
                ' Larger value first for subtraction, as in the other branches.
                If operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        form4.chiffre1.Text = chiffre2h : form4.chiffre2.Text = chiffre1b
                    Else
                        form4.chiffre1.Text = chiffre1b : form4.chiffre2.Text = chiffre2h
                    End If
                    form4.signe1.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form4.chiffre1.Text = chiffre2h : form4.chiffre2.Text = chiffre1b
                    Else
                        form4.chiffre1.Text = chiffre1b : form4.chiffre2.Text = chiffre2h
                    End If
                    form4.signe1.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        form4.chiffre1.Text = chiffre2h : form4.chiffre2.Text = chiffre1b
                    Else
                        form4.chiffre1.Text = chiffre1b : form4.chiffre2.Text = chiffre2h
                    End If
                    form4.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    ' Row 2 is filled when trd3 was set by either side search above.
                    If operation = 1 Then form4.chiffre3.Text = chiffre3d : form4.chiffre4.Text = chiffre1g : form4.signe2.Text = "+"
                    If operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form4.chiffre3.Text = chiffre3d : form4.chiffre4.Text = chiffre1g
                        Else
                            form4.chiffre3.Text = chiffre1g : form4.chiffre4.Text = chiffre3d
                        End If
                        form4.signe2.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            form4.chiffre3.Text = chiffre3d : form4.chiffre4.Text = chiffre1g
                        Else
                            form4.chiffre3.Text = chiffre1g : form4.chiffre4.Text = chiffre3d
                        End If
                        form4.signe2.Text = "x"
                    End If
                    If operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form4.chiffre3.Text = chiffre3d : form4.chiffre4.Text = chiffre1g
                        Else
                            form4.chiffre3.Text = chiffre1g : form4.chiffre4.Text = chiffre3d
                        End If
                        form4.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then form4.chiffre5.Text = chiffre4h : form4.chiffre6.Text = chiffre1b : form4.signe3.Text = "+"
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            form4.chiffre5.Text = chiffre4h : form4.chiffre6.Text = chiffre1b
                        Else
                            form4.chiffre5.Text = chiffre1b : form4.chiffre6.Text = chiffre4h
                        End If
                        form4.signe3.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            form4.chiffre5.Text = chiffre4h : form4.chiffre6.Text = chiffre1b
                        Else
                            form4.chiffre5.Text = chiffre1b : form4.chiffre6.Text = chiffre4h
                        End If
                        form4.signe3.Text = "x"
                    End If
                    If operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            form4.chiffre5.Text = chiffre4h : form4.chiffre6.Text = chiffre1b
                        Else
                            form4.chiffre5.Text = chiffre1b : form4.chiffre6.Text = chiffre4h
                        End If
                        form4.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows show "/" and disable their result boxes. The total is disabled
                ' when both extra rows are empty.
                If trd3 = 0 Then form4.chiffre3.Text = "/" : form4.chiffre4.Text = "/" : form4.resultat2.Text = "/" : form4.resultat2.Enabled = False
                If trh3 = 0 Then form4.chiffre5.Text = "/" : form4.chiffre6.Text = "/" : form4.resultat3.Text = "/" : form4.resultat3.Enabled = False
                If trd3 = 0 And trh3 = 0 Then form4.total.Text = "/" : form4.total.Enabled = False
                ' When chiffremultiple is 1, label prefixes are applied to the filled rows only.
                If chiffremultiple = 1 Then
                    form4.m1.Text = nombrechiffre & " x"
                    form4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        form4.m3.Text = nombrechiffre & " x"
                        form4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        form4.m5.Text = nombrechiffre & " x"
                        form4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Any one of the three snaps counts as one placed piece. compteurtriangle is a class-level
        ' running total, and its new value is written into compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no snap at all, the piece returns to the position of triangle15_2. Drops rejected
        ' earlier have already returned the piece and exited before reaching this point, and
        ' Enabled is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle15_5.Top = triangle15_2.Top
            triangle15_5.Left = triangle15_2.Left
        End If
    End Sub

End Class
