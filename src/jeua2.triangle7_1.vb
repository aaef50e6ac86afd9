' Handles the release of a draggable triangle piece: a right click swaps it for triangle7_2, while
' a left-button release tries to snap it against pieces already fixed on Panel1. Three placements
' are tried in order: to the right of a fixed piece, to its left, then above it. Each is accepted
' only when the colour code of the touching side allows it, and after a snap the other sides are
' probed for more fixed neighbours. Per-drop flags and digits live in form-level fields reset on
' each release, and the helpers couleur_triangle and chiffrage are driven through couleur1 and
' chiffre. A successful drop fills a new calculseul window with one to three operand rows and
' advances the counter; otherwise the piece returns to triangle7_2's coordinates.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Every early Exit Sub below puts the piece back at triangle7_2's coordinates, except the
    ''' right-click one, which moves nothing. None of them opens a window or touches the counter, so
    ''' only a drop that passes every check reaches the window code and the counter.
    ''' </summary>
    Private Sub triangle7_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_1.MouseUpEvent
        ' A right release hides this piece and shows triangle7_2 above the other controls. It
        ' leaves before the flags are reset, so nothing from the previous drop is changed.
        If e.button = 2 Then  'faire disparaitre le triangle sélectionné avec le bouton droit de la souris
            triangle7_1.Visible = False
            triangle7_2.Visible = True
            triangle7_2.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared before any of the later exits, so even a rejected drop leaves it
        ' False. Button values other than 1 and 2 skip both branches and still run the snapping
        ' logic.
        If e.button = 1 Then
            _mouseDown = False ' variable pour bloquer le mouvement du triangle lors d'un double clic 
        End If
        '------------------------------------déclaration des variables--------------------------------------------------------------------------
        trg1 = 0
        ' All nine flags are form-level and are read further down to decide which operand rows to
        ' fill. Resetting them on every release keeps an earlier drop's matches out of this one.
        ' trg1, trg2 and trg3 record the primary snap of each mode; the trd and trh flags record
        ' the second and third neighbours found after it.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own side values, fixed at 3, 5 and 2. Each one is written into
        ' the calculation window opposite the neighbour digit that touches the matching side.
        chiffre1g = 3
        chiffre1d = 5
        chiffre1b = 2
        '--------------------------------------------------------------------------------------------------------------------------------------
        ' boucle pour parcourir tous les triangles déjà placé sur le socle 1 et chercher les triangles à proximité 
        '-------------------------------------------------------------------------------------------------------------------------------------
        For a = 1 To 61
            ' Mode one: the two outer loops build the names triangle1_2 through triangle61_6 with
            ' even suffixes 2, 4 and 6, which gives 183 names. Each name scans the whole
            ' Panel1.Controls collection, so a name with no matching control simply finds nothing.
            For b = 2 To 6 Step 2
                ' Example: a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as already fixed. A candidate's Top must also
                        ' be strictly less than socle1.Top minus triangle1_1's height, so a piece
                        ' whose Top is exactly that value is excluded.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", and a
                            ' length of 12 covers the whole remaining suffix. So "triangle12_4"
                            ' yields "12_4", couleur1 becomes "coul12_4d", and the trailing d
                            ' selects the candidate's right side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'déterminer la couleur du triangle
                            ' couleur1 must be assigned before this call, and couleur is tested
                            ' only after it returns.
                            couleur_triangle() 'appel de la procédure déterminant la couleur du triangle
                            '--------------garder seulement les triangles se trouvant avec une marge de + ou - 10 pixels (ou backcolor ayant la même couleur)---------------
                            If (triangle7_1.Top - ctrl.Top <= 10 And triangle7_1.Top - ctrl.Top >= -10) And (triangle7_1.Left - (ctrl.Left + 30) <= 10 And triangle7_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' A right side accepts couleur 2 or 4. Value 4 is accepted by the
                                ' left, right and top tests alike throughout this handler.
                                If couleur = 2 Or couleur = 4 Then 'le triangle s'ajoute uniquement si la couleur correspond à une addition
                                    ' chiffre gets the same "coul…d" key as couleur1, and chiffred
                                    ' is read right after chiffrage, so the key must be set before
                                    ' the call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage() 'appel de la procédure qui donne le chiffre du triangle
                                    'triangle 1 droit
                                    chiffre2d = chiffred 'récupérer la valeur du chiffre du triangle pour la somme total à la procédure calcul
                                    ' Exact coordinates are copied because the neighbour checks
                                    ' below compare positions with "=", with no tolerance.
                                    triangle7_1.Top = ctrl.Top 'le triangle rejoint sa place exacte grâce aux coordonnées du rectangle sous le triangle
                                    triangle7_1.Left = ctrl.Left + 30
                                    ' Disabling the piece gives it the same state the loops here
                                    ' use to recognise fixed pieces.
                                    triangle7_1.Enabled = False 'rend le triangle inerte
                                    ' trg1 = 1 selects mode one for all the code below and keeps
                                    ' modes two and three from running.
                                    trg1 = 1 ' addition accepté (procédure calcul déclenchée)
                                Else
                                    ' This branch runs when a piece within tolerance has a side
                                    ' colour that refuses the join. The piece has not been
                                    ' disabled yet on this path, so Enabled is left as it is.
                                    triangle7_1.Top = triangle7_2.Top 'le triangle retourne à sa place normal si la couleur ne correspond à une addition
                                    triangle7_1.Left = triangle7_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '-------------------------------------------------------------------------------------------------------------------------
        '-------------------------------------addition des triangles vers la gauche-----------------------------------------------
        '-------------------------------------------------------------------------------------------------------------------------
        If trg1 = 1 Then 'pour ne pas se déclencher les procédures inutile 
            ' Runs only after a mode-one snap. It looks for a fixed piece exactly 30 px further
            ' right at the same Top, whose left side ("g") must accept this piece's right side.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The colour key is built and couleur_triangle is called for every
                                ' disabled even-suffixed piece, before the position test filters
                                ' them.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This is an exact match: the neighbour must already sit in the
                                ' cell right next to the snapped position.
                                If triangle7_1.Left + 30 = ctrl2.Left And triangle7_1.Top = ctrl2.Top Then
                                    ' A left side accepts couleur 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        'triangle 1 gauche
                                        chiffre3g = chiffreg
                                        ' trd1 turns on the second operand row, which pairs
                                        ' chiffre3g with chiffre1d.
                                        trd1 = 1
                                    Else
                                        ' A refusing neighbour undoes the snap: the piece goes
                                        ' home and is re-enabled, because it was disabled when it
                                        ' snapped. trg1 stays 1, but the exit keeps the window and
                                        ' the counter from running.
                                        triangle7_1.Top = triangle7_2.Top
                                        triangle7_1.Left = triangle7_2.Left
                                        triangle7_1.Enabled = True
                                        Exit Sub
                                    End If
                                Else
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '------------------------------------------------------------------------------------------------------------------------
        '------------------------------------addition des triangles vers le haut---------------------------------------------
        '------------------------------------------------------------------------------------------------------------------------
        If trg1 = 1 Then 'pour ne pas se déclencher les procédures inutile 
            ' Looks below the snapped piece for a fixed piece whose Top is 53 px greater at the
            ' same Left. The key is that piece's top side ("h"), which accepts couleur 1 or 4.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: a piece snapped at Left 230, Top 100 needs a fixed
                                ' piece at Left 230, Top 153.
                                If triangle7_1.Top + 53 = ctrl3.Top And triangle7_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' triangle 1 haut'
                                        chiffre4h = chiffreh
                                        ' trh1 turns on the third operand row, which pairs
                                        ' chiffre4h with chiffre1b.
                                        trh1 = 1
                                    Else
                                        triangle7_1.Top = triangle7_2.Top
                                        triangle7_1.Left = triangle7_2.Left
                                        triangle7_1.Enabled = True
                                        Exit Sub
                                    End If
                                Else
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard, reached on every left release in mode one's path whether or not a snap
        ' happened. It scans odd-suffixed names (1, 3, 5); if a disabled one has exactly this
        ' piece's Top and Left, the piece goes home re-enabled before any window opens. The name
        ' test skips triangle7_1 itself, which has an odd suffix and is disabled after a snap.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle7_1.Top = ctrl4.Top And triangle7_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle7_1" Then
                                ' Enabled is set to True both before and after the move; the
                                ' result is the same as a single assignment.
                                triangle7_1.Enabled = True
                                triangle7_1.Top = triangle7_2.Top
                                triangle7_1.Left = triangle7_2.Left
                                triangle7_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '-----------------------------------------------------------------------------------------------------------------------------------
        '- procédure calcul pour gauche -
        ' cette procédure affiche tous les triangles et l'opération
        '------------------------------------------------------------------------------------------------------------------------------------
        If trg1 = 1 Then
            ' A new calculseul window is created for each successful drop. It is shown with Show
            ' before its fields are filled, so it opens non-modally and this handler carries on
            ' filling it.
            Dim nouveauform As New calculseul
            nouveauform.Show()
            ' operation picks the sign used by every row: 1 is "+", 2 is "-", 3 is "x" and 4 is
            ' ":". Any other value writes nothing into the first row's operand or sign boxes.
            If operation = 1 Then
                ' In mode one the first row pairs the left-hand fixed piece's right-side digit
                ' (chiffre2d) with this piece's chiffre1g.
                nouveauform.chiffre1.Text = chiffre2d
                nouveauform.chiffre2.Text = chiffre1g
                nouveauform.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the larger value is written first. On equal values the Else
                ' branch runs, and the row reads the same either way.
                If chiffre2d > chiffre1g Then
                    nouveauform.chiffre1.Text = chiffre2d
                    nouveauform.chiffre2.Text = chiffre1g
                Else
                    nouveauform.chiffre1.Text = chiffre1g
                    nouveauform.chiffre2.Text = chiffre2d
                End If
                nouveauform.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. (2 - 1 + 1) * Rnd() + 1 lies in [1, 3),
                ' so Int gives 1 or 2 with about even odds. Example: Rnd = 0.7 gives Int(2.4) = 2,
                ' which puts chiffre1g first; only the display order changes.
                Randomize()
                mul = Int((2 - 1 + 1) * Rnd() + 1)
                If mul = 1 Then
                    nouveauform.chiffre1.Text = chiffre2d
                    nouveauform.chiffre2.Text = chiffre1g
                Else
                    nouveauform.chiffre1.Text = chiffre1g
                    nouveauform.chiffre2.Text = chiffre2d
                End If
                nouveauform.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    nouveauform.chiffre1.Text = chiffre2d
                    nouveauform.chiffre2.Text = chiffre1g
                Else
                    nouveauform.chiffre1.Text = chiffre1g
                    nouveauform.chiffre2.Text = chiffre2d
                End If
                nouveauform.signe1.Text = ":"
            End If
            ' The second row is filled only when a right-hand neighbour was confirmed, and it
            ' follows the same sign and ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    nouveauform.chiffre3.Text = chiffre3g
                    nouveauform.chiffre4.Text = chiffre1d
                    nouveauform.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        nouveauform.chiffre3.Text = chiffre3g
                        nouveauform.chiffre4.Text = chiffre1d
                    Else
                        nouveauform.chiffre3.Text = chiffre1d
                        nouveauform.chiffre4.Text = chiffre3g
                    End If
                    nouveauform.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        nouveauform.chiffre3.Text = chiffre3g
                        nouveauform.chiffre4.Text = chiffre1d
                    Else
                        nouveauform.chiffre3.Text = chiffre1d
                        nouveauform.chiffre4.Text = chiffre3g
                    End If
                    nouveauform.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        nouveauform.chiffre3.Text = chiffre3g
                        nouveauform.chiffre4.Text = chiffre1d
                    Else
                        nouveauform.chiffre3.Text = chiffre1d
                        nouveauform.chiffre4.Text = chiffre3g
                    End If
                    nouveauform.signe2.Text = ":"
                Else
                End If
            End If
            ' The third row is filled only when a piece below was confirmed, pairing its top digit
            ' with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    nouveauform.chiffre5.Text = chiffre4h
                    nouveauform.chiffre6.Text = chiffre1b
                    nouveauform.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        nouveauform.chiffre5.Text = chiffre4h
                        nouveauform.chiffre6.Text = chiffre1b
                    Else
                        nouveauform.chiffre5.Text = chiffre1b
                        nouveauform.chiffre6.Text = chiffre4h
                    End If
                    nouveauform.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        nouveauform.chiffre5.Text = chiffre4h
                        nouveauform.chiffre6.Text = chiffre1b
                    Else
                        nouveauform.chiffre5.Text = chiffre1b
                        nouveauform.chiffre6.Text = chiffre4h
                    End If
                    nouveauform.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        nouveauform.chiffre5.Text = chiffre4h
                        nouveauform.chiffre6.Text = chiffre1b
                    Else
                        nouveauform.chiffre5.Text = chiffre1b
                        nouveauform.chiffre6.Text = chiffre4h
                    End If
                    nouveauform.signe3.Text = ":"
                End If
            End If
            '-----------------------------------------------------------------------------------------------------------------------
            ' procédure d'absence de triangles (cacher les textbox et les résultats)
            '-----------------------------------------------------------------------------------------------------------------------
            If trd1 = 0 Then
                nouveauform.chiffre3.Text = "/"
                nouveauform.chiffre4.Text = "/"
                nouveauform.resultat2.Text = "/"
                nouveauform.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                nouveauform.chiffre5.Text = "/"
                nouveauform.chiffre6.Text = "/"
                nouveauform.resultat3.Text = "/"
                nouveauform.resultat3.Enabled = False
            End If
            ' total gets "/" and is disabled when only the first row exists.
            If trd1 = 0 And trh1 = 0 Then
                nouveauform.total.Text = "/"
                nouveauform.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of an active row gets nombrechiffre
            ' followed by " x". m1 and m2 belong to the first row, which always exists at this
            ' point.
            If chiffremultiple = 1 Then ' permet l'afficher la variable chiffre x avec x pour la multiplication
                nouveauform.m1.Text = nombrechiffre & " x"
                nouveauform.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    nouveauform.m3.Text = nombrechiffre & " x"
                    nouveauform.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    nouveauform.m5.Text = nombrechiffre & " x"
                    nouveauform.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '---------------------------------------------------------------
        '--------------------procédure pour addition à droite------------------------
        '---------------------------------------------------------------
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a candidate at Left 200, Top 100 and a drop at Left
                                ' 165, Top 108 give offsets -5 and 8, so the piece snaps to Left
                                ' 170, Top 100.
                                If (triangle7_1.Top - ctrl.Top <= 10 And triangle7_1.Top - ctrl.Top >= -10) And (triangle7_1.Left - (ctrl.Left - 30) <= 10 And triangle7_1.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the right-hand fixed piece's left-side
                                        ' digit and becomes the first row's value paired with
                                        ' chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle7_1.Top = ctrl.Top
                                        triangle7_1.Left = ctrl.Left - 30
                                        triangle7_1.Enabled = False
                                        ' trg2 = 1 selects mode two for the neighbour checks and
                                        ' the window below, and it keeps mode three from running.
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle7_1.Top = triangle7_2.Top 'le triangle retourne à sa place normal si la couleur ne correspond à une addition
                                        triangle7_1.Left = triangle7_2.Left
                                        ' The piece is not disabled yet on this path, so only its
                                        ' position is restored.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '-------------------------------------------------------------------------------------------------------------------------
            '-------------------------------------addition des triangles vers la gauche-----------------------------------------------
            '-------------------------------------------------------------------------------------------------------------------------
            If trg2 = 1 Then
                ' After a mode-two snap, this looks for a fixed piece exactly 30 px further left
                ' whose right side ("d", colour 2 or 4) meets this piece's left side. Its digit
                ' goes into chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' This is an exact match, like mode one's neighbour checks; a
                                    ' piece that is even one pixel off is ignored.
                                    If triangle7_1.Left - 30 = ctrl2.Left And triangle7_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            'triangle 1 à droite
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle7_1.Top = triangle7_2.Top
                                            triangle7_1.Left = triangle7_2.Left
                                            ' The piece was disabled at the snap, so undoing it
                                            ' also re-enables the piece.
                                            triangle7_1.Enabled = True
                                            Exit Sub
                                        End If
                                    Else
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '------------------------------------------------------------------------------------------------------------------------
            '------------------------------------addition des triangles vers le haut---------------------------------------------
            '------------------------------------------------------------------------------------------------------------------------
            If trg2 = 1 Then 'pour ne pas se déclencher les procédures inutile 
                ' Same downward check as in mode one, but it writes into chiffre4h and trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' Example: a piece snapped at Left 170, Top 100 needs a fixed
                                    ' piece at Left 170, Top 153.
                                    If triangle7_1.Top + 53 = ctrl3.Top And triangle7_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle7_1.Top = triangle7_2.Top
                                            triangle7_1.Left = triangle7_2.Left
                                            triangle7_1.Enabled = True
                                            Exit Sub
                                        End If
                                    Else
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard as in mode one, repeated inside mode two's branch. It sends the
            ' piece home if it landed exactly on another fixed odd-suffixed piece.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_1.Top = ctrl4.Top And triangle7_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle7_1" Then
                                    triangle7_1.Enabled = True
                                    triangle7_1.Top = triangle7_2.Top
                                    triangle7_1.Left = triangle7_2.Left
                                    triangle7_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '-----------------------------------------------------------------------------------------------------------------------------------
            '- procédure calcul pour gauche -
            '------------------------------------------------------------------------------------------------------------------------------------
            If trg2 = 1 Then
                ' The mode-two window pairs chiffre2g with chiffre1d in the first row, chiffre3d
                ' with chiffre1g in the second, and chiffre4h with chiffre1b in the third.
                Dim nouveauform As New calculseul
                nouveauform.Show()
                If operation = 1 Then
                    nouveauform.chiffre1.Text = chiffre2g
                    nouveauform.chiffre2.Text = chiffre1d
                    nouveauform.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For "-" and ":" the larger value goes first, and equal values take the Else
                    ' branch.
                    If chiffre2g > chiffre1d Then
                        nouveauform.chiffre1.Text = chiffre2g
                        nouveauform.chiffre2.Text = chiffre1d
                    Else
                        nouveauform.chiffre1.Text = chiffre1d
                        nouveauform.chiffre2.Text = chiffre2g
                    End If
                    nouveauform.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Same coin toss as in mode one: the result is 1 or 2, and it only swaps which
                    ' operand is displayed first.
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        nouveauform.chiffre1.Text = chiffre2g
                        nouveauform.chiffre2.Text = chiffre1d
                    Else
                        nouveauform.chiffre1.Text = chiffre1d
                        nouveauform.chiffre2.Text = chiffre2g
                    End If
                    nouveauform.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        nouveauform.chiffre1.Text = chiffre2g
                        nouveauform.chiffre2.Text = chiffre1d
                    Else
                        nouveauform.chiffre1.Text = chiffre1d
                        nouveauform.chiffre2.Text = chiffre2g
                    End If
                    nouveauform.signe1.Text = ":"
                End If
                ' The second row appears only when a left-hand neighbour was confirmed.
                If trd2 = 1 Then
                    If operation = 1 Then
                        nouveauform.chiffre3.Text = chiffre3d
                        nouveauform.chiffre4.Text = chiffre1g
                        nouveauform.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouveauform.chiffre3.Text = chiffre3d
                            nouveauform.chiffre4.Text = chiffre1g
                        Else
                            nouveauform.chiffre3.Text = chiffre1g
                            nouveauform.chiffre4.Text = chiffre3d
                        End If
                        nouveauform.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            nouveauform.chiffre3.Text = chiffre3d
                            nouveauform.chiffre4.Text = chiffre1g
                        Else
                            nouveauform.chiffre3.Text = chiffre1g
                            nouveauform.chiffre4.Text = chiffre3d
                        End If
                        nouveauform.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouveauform.chiffre3.Text = chiffre3d
                            nouveauform.chiffre4.Text = chiffre1g
                        Else
                            nouveauform.chiffre3.Text = chiffre1g
                            nouveauform.chiffre4.Text = chiffre3d
                        End If
                        nouveauform.signe2.Text = ":"
                    Else
                    End If
                End If
                ' The third row appears only when a piece below was confirmed.
                If trh2 = 1 Then
                    If operation = 1 Then
                        nouveauform.chiffre5.Text = chiffre4h
                        nouveauform.chiffre6.Text = chiffre1b
                        nouveauform.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            nouveauform.chiffre5.Text = chiffre4h
                            nouveauform.chiffre6.Text = chiffre1b
                        Else
                            nouveauform.chiffre5.Text = chiffre1b
                            nouveauform.chiffre6.Text = chiffre4h
                        End If
                        nouveauform.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            nouveauform.chiffre5.Text = chiffre4h
                            nouveauform.chiffre6.Text = chiffre1b
                        Else
                            nouveauform.chiffre5.Text = chiffre1b
                            nouveauform.chiffre6.Text = chiffre4h
                        End If
                        nouveauform.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            nouveauform.chiffre5.Text = chiffre4h
                            nouveauform.chiffre6.Text = chiffre1b
                        Else
                            nouveauform.chiffre5.Text = chiffre1b
                            nouveauform.chiffre6.Text = chiffre4h
                        End If
                        nouveauform.signe3.Text = ":"
                    End If
                End If
                '-----------------------------------------------------------------------------------------------------------------------
                ' procédure d'absence de triangles (cacher les textbox et les résultats)
                '-----------------------------------------------------------------------------------------------------------------------
                If trd2 = 0 Then
                    nouveauform.chiffre3.Text = "/"
                    nouveauform.chiffre4.Text = "/"
                    nouveauform.resultat2.Text = "/"
                    nouveauform.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    nouveauform.chiffre5.Text = "/"
                    nouveauform.chiffre6.Text = "/"
                    nouveauform.resultat3.Text = "/"
                    nouveauform.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    nouveauform.total.Text = "/"
                    nouveauform.total.Enabled = False
                End If
                ' The operand labels m1 to m6 receive the same nombrechiffre prefix rule as in
                ' mode one, and only active rows get it.
                If chiffremultiple = 1 Then ' permet l'afficher la variable chiffre x avec x pour la multiplication
                    nouveauform.m1.Text = nombrechiffre & " x"
                    nouveauform.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        nouveauform.m3.Text = nombrechiffre & " x"
                        nouveauform.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        nouveauform.m5.Text = nombrechiffre & " x"
                        nouveauform.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '-------------------------------------------------------------------------
        '- pour alignement vers le haut -
        '------------------------------------------------------------------------
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: a candidate at Left 200, Top 300 and a drop at Left
                                ' 206, Top 240 give a Top offset of 240 - 300 + 53 = -7 and a Left
                                ' offset of 6, so the piece snaps to Left 200, Top 247.
                                If (triangle7_1.Top - ctrl.Top + 53 <= 10 And triangle7_1.Top - ctrl.Top + 53 >= -10) And (triangle7_1.Left - ctrl.Left <= 10 And triangle7_1.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h holds the lower piece's top digit and becomes
                                        ' the first row's value paired with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle7_1.Top = ctrl.Top - 53
                                        triangle7_1.Left = ctrl.Left
                                        triangle7_1.Enabled = False
                                        ' trg3 = 1 selects mode three for the side checks and the
                                        ' window below.
                                        trg3 = 1
                                    Else
                                        triangle7_1.Top = triangle7_2.Top 'le triangle retourne à sa place normal si la couleur ne correspond à une addition
                                        triangle7_1.Left = triangle7_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '-------------------------------------------------------------------------------------------------------------------------
            '-------------------------------------addition des triangles vers la droite-----------------------------------------------
            '-------------------------------------------------------------------------------------------------------------------------
            If trg3 = 1 Then
                ' After a mode-three snap, this looks for a fixed piece exactly 30 px to the left
                ' whose right side ("d", colour 2 or 4) accepts the join. A match fills chiffre3d
                ' and sets trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle7_1.Left - 30 = ctrl2.Left And triangle7_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle7_1.Top = triangle7_2.Top
                                            triangle7_1.Left = triangle7_2.Left
                                            triangle7_1.Enabled = True
                                            Exit Sub
                                        End If
                                    Else
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '------------------------------------------------------------------------------------------------------------------------
            '------------------------------------addition des triangles vers la gauche---------------------------------------------
            '------------------------------------------------------------------------------------------------------------------------
            If trg3 = 1 Then 'pour ne pas se déclencher les procédures inutile 
                ' Then it looks for a fixed piece exactly 30 px to the right, whose left side must
                ' give couleur 3 or 4. A refusal undoes the snap, as the other neighbour checks
                ' do.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle7_1.Left + 30 = ctrl3.Left And triangle7_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            ' triangle 1 gauche'
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle7_1.Top = triangle7_2.Top
                                            triangle7_1.Left = triangle7_2.Left
                                            triangle7_1.Enabled = True
                                            Exit Sub
                                        End If
                                    Else
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap guard repeated for mode three, checked against the position just snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_1.Top = ctrl4.Top And triangle7_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle7_1" Then
                                    triangle7_1.Enabled = True
                                    triangle7_1.Top = triangle7_2.Top
                                    triangle7_1.Left = triangle7_2.Left
                                    triangle7_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '-----------------------------------------------------------------------------------------------------------------------------------
            '- procédure calcul pour gauche -
            '------------------------------------------------------------------------------------------------------------------------------------
            If trg3 = 1 Then
                ' The mode-three window pairs chiffre2h with chiffre1b in the first row, and
                ' chiffre3d with chiffre1g in the second when trd3 is set.
                Dim nouveauform As New calculseul
                nouveauform.Show()
                If operation = 1 Then
                    nouveauform.chiffre1.Text = chiffre2h
                    nouveauform.chiffre2.Text = chiffre1b
                    nouveauform.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        nouveauform.chiffre1.Text = chiffre2h
                        nouveauform.chiffre2.Text = chiffre1b
                    Else
                        nouveauform.chiffre1.Text = chiffre1b
                        nouveauform.chiffre2.Text = chiffre2h
                    End If
                    nouveauform.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Same coin toss: it gives 1 or 2, and only the display order of the two
                    ' factors changes.
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        nouveauform.chiffre1.Text = chiffre2h
                        nouveauform.chiffre2.Text = chiffre1b
                    Else
                        nouveauform.chiffre1.Text = chiffre1b
                        nouveauform.chiffre2.Text = chiffre2h
                    End If
                    nouveauform.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        nouveauform.chiffre1.Text = chiffre2h
                        nouveauform.chiffre2.Text = chiffre1b
                    Else
                        nouveauform.chiffre1.Text = chiffre1b
                        nouveauform.chiffre2.Text = chiffre2h
                    End If
                    nouveauform.signe1.Text = ":"
                End If
                ' The second row's sign and ordering follow operation, as in the other modes.
                If trd3 = 1 Then
                    If operation = 1 Then
                        nouveauform.chiffre3.Text = chiffre3d
                        nouveauform.chiffre4.Text = chiffre1g
                        nouveauform.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouveauform.chiffre3.Text = chiffre3d
                            nouveauform.chiffre4.Text = chiffre1g
                        Else
                            nouveauform.chiffre3.Text = chiffre1g
                            nouveauform.chiffre4.Text = chiffre3d
                        End If
                        nouveauform.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            nouveauform.chiffre3.Text = chiffre3d
                            nouveauform.chiffre4.Text = chiffre1g
                        Else
                            nouveauform.chiffre3.Text = chiffre1g
                            nouveauform.chiffre4.Text = chiffre3d
                        End If
                        nouveauform.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouveauform.chiffre3.Text = chiffre3d
                            nouveauform.chiffre4.Text = chiffre1g
                        Else
                            nouveauform.chiffre3.Text = chiffre1g
                            nouveauform.chiffre4.Text = chiffre3d
                        End If
                        nouveauform.signe2.Text = ":"
                    Else
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        nouveauform.chiffre5.Text = chiffre4h
                        nouveauform.chiffre6.Text = chiffre1b
                        nouveauform.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            nouveauform.chiffre5.Text = chiffre4h
                            nouveauform.chiffre6.Text = chiffre1b
                        Else
                            nouveauform.chiffre5.Text = chiffre1b
                            nouveauform.chiffre6.Text = chiffre4h
                        End If
                        nouveauform.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            nouveauform.chiffre5.Text = chiffre4h
                            nouveauform.chiffre6.Text = chiffre1b
                        Else
                            nouveauform.chiffre5.Text = chiffre1b
                            nouveauform.chiffre6.Text = chiffre4h
                        End If
                        nouveauform.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            nouveauform.chiffre5.Text = chiffre4h
                            nouveauform.chiffre6.Text = chiffre1b
                        Else
                            nouveauform.chiffre5.Text = chiffre1b
                            nouveauform.chiffre6.Text = chiffre4h
                        End If
                        nouveauform.signe3.Text = ":"
                    End If
                End If
                '-----------------------------------------------------------------------------------------------------------------------
                ' procédure d'absence de triangles (cacher les textbox et les résultats)
                '-----------------------------------------------------------------------------------------------------------------------
                If trd3 = 0 Then
                    nouveauform.chiffre3.Text = "/"
                    nouveauform.chiffre4.Text = "/"
                    nouveauform.resultat2.Text = "/"
                    nouveauform.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    nouveauform.chiffre5.Text = "/"
                    nouveauform.chiffre6.Text = "/"
                    nouveauform.resultat3.Text = "/"
                    nouveauform.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    nouveauform.total.Text = "/"
                    nouveauform.total.Enabled = False
                End If
                ' The operand labels get the nombrechiffre prefix only for rows that are active in
                ' this mode.
                If chiffremultiple = 1 Then ' permet l'afficher la variable chiffre x avec x pour la multiplication
                    nouveauform.m1.Text = nombrechiffre & " x"
                    nouveauform.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        nouveauform.m3.Text = nombrechiffre & " x"
                        nouveauform.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        nouveauform.m5.Text = nombrechiffre & " x"
                        nouveauform.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
            '-----------------------------------------------------------------------------
            '--------compteur de triangle---------------------------
            '----------------------------------------------------
        End If
        ' Any rejection exits before this point. So the counter advances once per release that
        ' snapped in some mode and passed every neighbour and overlap check.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then ' le compteur s'incrémente uniquement si un triangle à été ajouté
            compteurtriangle = compteurtriangle + 1
            ' compteurtriangle is form-level, so the total carries over from one drop to the next,
            ' and compteur shows it.
            compteur.Text = compteurtriangle
        End If
        ' Nothing snapped in any mode, so the piece returns to triangle7_2's coordinates. Enabled
        ' is not changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle7_1.Top = triangle7_2.Top
            triangle7_1.Left = triangle7_2.Left
        End If
    End Sub
End Class
