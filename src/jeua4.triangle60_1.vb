' Handles the release of the draggable piece triangle60_1 on Panel1. When the drop lands within 10
' pixels of a slot next to an already placed piece, the piece snaps there, its touching neighbours
' are checked against colour codes, and a calculseul window is filled with up to three operand
' pairs. Three placement cases are tried in turn: anchor on its left, then on its right, then
' below. Each case runs a tolerance scan, exact-position neighbour scans, an overlap check and
' then fills the window. couleur1/couleur, chiffre and the chiffred/chiffreg/chiffreh values pass
' data to couleur_triangle and chiffrage. Any rejection sends the piece back to triangle60_2's
' position and leaves before compteurtriangle moves.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    'Code choisissant le triangle à poser au moment où l'enfant lâche le triangle et faisant subir les différents test et modification de l'affichage
    Private Sub triangle60_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_1.MouseUpEvent 'Lorsque l'enfant lâche le triangle
        ' One window per case. Each is created only inside its own trg1/trg2/trg3 branch, so a
        ' drop that matches no case opens no window.
        Dim calculseul1, calculseul2, calculseul3 As calculseul
        ' The right button swaps to triangle60_2 and brings it to the front. The handler leaves
        ' here, so none of the placement checks below run.
        If e.button = 2 Then
            triangle60_1.Visible = False
            triangle60_2.Visible = True
            triangle60_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A release with any other button except the right
        ' one still goes through every placement check below.
        If e.button = 1 Then
            _mouseDown = False 'Empéche le triangle de bouger
        End If
        'On initialise les 9 variables à 0, ces variables servent à définir si un triangle est en train d'être utilisé pour un calcul ou non.
        trg1 = 0
        ' These flags are not declared in this handler. Resetting all nine here means each drop
        ' decides afresh which case and which extra pairs apply, before any scan reads them.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        'On associe les 3 triangles à un chiffre, le programme attend de shunter ces 3 triangles
        chiffre1g = 2
        ' These are the fixed partner operands for this piece, set on every drop. 2 pairs with a
        ' left anchor's number, 7 with a right neighbour's and 5 with a vertical neighbour's. For
        ' example, a subtraction with chiffre3g = 4 shows "7 - 4".
        chiffre1d = 7
        chiffre1b = 5
        'Les 3 blocs suivants consistent à mettre à 1 la variable trg1 si le triangle à gauche est disponible (la variable reste à 0 autrement)
        For a = 1 To 61
            For b = 2 To 6 Step 2 'à cause du 0 décalé
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled piece counts as already placed. The Top test keeps only
                        ' pieces lying more than one triangle height above socle1. For example,
                        ' with socle1.Top = 400 and a height of 50, ctrl.Top must be under 350.
                        ' Pieces resting lower cannot serve as an anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" is eight characters long, so Mid from position 9 keeps
                            ' everything after it. For triangle12_4 this gives "coul12_4d". The
                            ' same key is built again as chiffre if the colour is accepted.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, with couleur1 set just before
                            ' it. The set of accepted couleur values then decides whether this
                            ' placement is allowed.
                            couleur_triangle()
                            ' Target slot is 30 pixels right of the anchor at the same Top, with
                            ' ±10 pixels of slack on both axes. For example, with an anchor at
                            ' Left 100, Top 200, a drop at Left 137, Top 195 differs by 7 and -5,
                            ' so it is in range.
                            If triangle60_1.Top - ctrl.Top <= 10 And triangle60_1.Top - ctrl.Top >= -10 And triangle60_1.Left - (ctrl.Left + 30) <= 10 And triangle60_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 1 to 4 are accepted for a left anchor. Any other code
                                ' takes the Else path, which rejects the whole drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffred is read right after chiffrage runs with the "d" key
                                    ' in chiffre. It is kept as the first operand of the first
                                    ' pair.
                                    chiffre2d = chiffred
                                    ' Snaps the piece exactly onto the slot. In the example above
                                    ' it ends at Left 130, Top 200, so the later neighbour and
                                    ' overlap scans can use exact equality.
                                    triangle60_1.Top = ctrl.Top
                                    triangle60_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same way the
                                    ' anchors are recognised. Every rejection after this point has
                                    ' to switch it back on.
                                    triangle60_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection before any neighbour scan. The piece goes back to
                                    ' triangle60_2's position and the handler ends, so no window
                                    ' opens and the counter stays unchanged.
                                    triangle60_1.Top = triangle60_2.Top
                                    triangle60_1.Left = triangle60_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next
        'Si trg1=1, nous savons que le triangle est posé à gauche, il reste donc à parcourir tous les points possibles sur l'axe de droite
        If trg1 = 1 Then
            ' Runs only after a snap. It looks for a placed piece exactly 30 pixels to the right
            ' at the same Top. No tolerance is needed because triangle60_1 now sits on exact slot
            ' coordinates.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' The "g" suffix keys the neighbour's side that touches this
                                ' piece's right edge. The same key is used for chiffrage if the
                                ' colour fits.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle60_1.Left + 30 = ctrl2.Left And triangle60_1.Top = ctrl2.Top Then
                                    ' A right-hand neighbour must carry code 3 or 4. Any other
                                    ' code undoes the whole placement, even though trg1 is already
                                    ' 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg is read back from chiffrage and becomes the
                                        ' first operand of the second pair, which pairs it with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled at the snap, so this branch
                                        ' re-enables it as well as moving it home. Otherwise it
                                        ' would stay locked at triangle60_2's position.
                                        triangle60_1.Top = triangle60_2.Top
                                        triangle60_1.Left = triangle60_2.Left
                                        triangle60_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'On procède de même pour les triangles situés au dessus, c'est à dire que l'on va modifier trh1.
        If trg1 = 1 Then
            ' Looks for a placed piece with the same Left whose Top is exactly 53 pixels greater
            ' than this piece's. That is the vertical step between rows.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle60_1.Top + 53 = ctrl3.Top And triangle60_1.Left = ctrl3.Left Then
                                    ' Codes 2 or 4 are accepted for this vertical neighbour. Any
                                    ' other value undoes the placement and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds the third pair with chiffre1b. The same
                                        ' field is reused by case 2, and only one case ever
                                        ' reaches its fill-in per drop.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle60_1.Top = triangle60_2.Top
                                        triangle60_1.Left = triangle60_2.Left
                                        triangle60_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        'A ce stade du programme, nous connaissons tous les triangles posés adjacents l'un avec l'autre
        'Dans le cas où aucun triangle soit posé adjacent à celui-ci, alors la condition suivante lui ait appliqué.
        'Ainsi nous rétablissons le triangle solo sans mettre à 1 les variables trg1,trd1,etc.
        'Il reste donc que les triangles actuellements posés de manière adjacentes soient instanciés.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle60_1 matches its own name pattern and, once snapped, is
                            ' disabled and sits on its own position. Without the name exclusion,
                            ' every successful snap would cancel itself.
                            If triangle60_1.Top = ctrl4.Top And triangle60_1.Left = ctrl4.Left And ctrl4.Name <> "triangle60_1" Then
                                ' Re-enables the piece, since it may have been disabled by the
                                ' snap, and returns it to triangle60_2's position. Nothing further
                                ' runs.
                                triangle60_1.Enabled = True
                                triangle60_1.Top = triangle60_2.Top
                                triangle60_1.Left = triangle60_2.Left
                                triangle60_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'Une fois nos variables renseignées nous pouvons instancier les 3 triangles appartenant.
        'On va les mettre dans l'ordre évolutif vertical décroissant (si à l'instanciation, nous obtenons un calcul à 2 chiffres en ligne, on les décale vers le haut)
        'Pour la ligne 1
        'Distincion Case à 1 chiffre ou à 2 chiffres suivant si le shunt a été effectuer en 2 ou en 3 chiffres pour cela on utilise les variables
        'La valeur de trd1 dépend de si l'enfant à utilisé deux triangles à gauche ou non.
        'La valeur de trh1 dépend de si l'enfant à utilisé un triangle au dessus ou non.
        'On donne à notre calcul global ayant des variables comme sous calculs CALCUL 1, CALCUL 2, CALCUL 3
        If trg1 = 1 Then
            ' Shown non-modally, so the child can keep placing pieces while the window is open.
            ' Each successful drop in this case opens a fresh window.
            calculseul1 = New calculseul()
            calculseul1.Show()
            ' operation picks the sign and the operand order. 1 is "+", 2 is "-", 3 is "x" and 4
            ' is ":". Values outside 1 to 4 leave chiffre1, chiffre2 and signe1 untouched.
            If operation = 1 Then
                'Calcul en ligne
                'Chiffres du haut
                '1 er calcul 
                calculseul1.chiffre1.Text = chiffre2d
                ' For addition the anchor's number is always written first and the fixed partner
                ' second.
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                'Chiffre du haut
                '1 er calcul 
                If chiffre2d > chiffre1g Then
                    ' Subtraction writes the larger value first so the difference is never
                    ' negative. On equal values the Else branch runs, which gives the same
                    ' display.
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                'Calcul effectué pour la multiplication
                'Chiffre du haut 
                '1 er calcul 
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 × Rnd + 1 lies in [1, 3) and Int gives 1 or
                ' 2. This chooses at random which operand of the product is written first.
                mul = Int((3 - 1) * Rnd() + 1)
                If mul = 1 Then 'Obligatoire car chiffre2d et chiffre1g n'ont pas la même valeur
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                'Chiffre du haut 
                If chiffre2d > chiffre1g Then
                    ' Division also puts the larger value first, as in subtraction. The result
                    ' shown is a quotient of the larger by the smaller.
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' The second pair is filled only when a right-hand neighbour passed its colour test.
            ' Otherwise its slots get "/" further down.
            If trd1 = 1 Then
                'Chiffre du haut
                '1 er calcul 
                If operation = 1 Then 'addition
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first, using the fixed partner 7. For example, chiffre3g = 4 gives "7
                    ' - 4", and chiffre3g = 9 gives "9 - 7".
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If

                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    'Chiffre du haut
                    '1 er calcul 
                    Randomize()
                    ' Same 1-or-2 draw as the first pair, made independently. The two pairs of one
                    ' window can therefore come out in different orders.
                    mul = Int((3 - 1) * Rnd() + 1)
                    If mul = 1 Then 'Obligatoire car chiffre3g et chiffre1d n'ont pas la même valeur
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    'Chiffre du haut
                    '1 er calcul 
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If

                    calculseul1.signe2.Text = ":"
                End If
            End If

            ' The third pair exists only when a vertical neighbour was accepted. It pairs that
            ' neighbour's number with the fixed 5.
            If trh1 = 1 Then
                'Chiffre du haut
                '1 er calcul 
                If operation = 1 Then 'addition
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre4h = 3 shows "5 - 3" and chiffre4h = 8 shows "8 - 5",
                    ' keeping the result non-negative.
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    'Chiffre du haut
                    '1 er calcul 
                    Randomize()
                    ' Independent draw for the third pair's order in a product.
                    mul = Int((3 - 1) * Rnd() + 1)
                    If mul = 1 Then 'Obligatoire car chiffre1b et chiffre4h n'ont pas la même valeur
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    'Chiffre du haut
                    '1 er calcul 
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            'Cas à deux chiffre
            If trd1 = 0 Then
                ' An unused pair is shown as "/" with its result box disabled, so the window never
                ' asks for an answer to a missing calculation.
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra pairs are missing. With just one
            ' extra pair, total stays open alongside the first and the remaining pair.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            'Cas multiplication on ajoute x

            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each operand label gets nombrechiffre as a prefix.
                ' For example, nombrechiffre = 10 shows "10 x" beside the operand. Labels m3 to m6
                ' get it only for pairs that exist.
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        'Reproduction de cette méthode pour tous les cas possibles
        'Lorsque l'enfant pose un triangle isolé et que tous les triangles adjacents sont également occupés
        If trg1 = 0 Then
            ' Case 2 is reached only when no left-side anchor matched. The drop is tested against
            ' a slot 30 pixels left of a placed piece, so the anchor ends up on the right.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's "g" side touches this piece, and only codes 3
                                ' or 4 are accepted for it, unlike the 1 to 4 allowed in case 1.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Mirror of case 1. For example, with an anchor at Left 160, Top
                                ' 200, a drop at Left 124, Top 206 gives 124 − 130 = −6 and 6, so
                                ' it is in range and snaps to Left 130.
                                If triangle60_1.Top - ctrl.Top <= 10 And triangle60_1.Top - ctrl.Top >= -10 And triangle60_1.Left - (ctrl.Left - 30) <= 10 And triangle60_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle60_1.Top = ctrl.Top
                                        triangle60_1.Left = ctrl.Left - 30
                                        triangle60_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this case and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle60_1.Top = triangle60_2.Top
                                        triangle60_1.Left = triangle60_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            If trg2 = 1 Then
                ' Looks for another placed piece exactly 30 pixels further left, at the same Top,
                ' to form the second pair.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle60_1.Left - 30 = ctrl2.Left And triangle60_1.Top = ctrl2.Top Then
                                        ' That left neighbour's "d" side accepts codes 1 to 4. Any
                                        ' other value undoes the snap, re-enables the piece and
                                        ' ends the handler.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is read from chiffrage and is paired with
                                            ' chiffre1g (2) in this window's second pair.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle60_1.Top = triangle60_2.Top
                                            triangle60_1.Left = triangle60_2.Left
                                            triangle60_1.Enabled = True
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
                ' Same vertical test as case 1: a placed piece with equal Left and a Top 53 pixels
                ' greater, accepted only with code 2 or 4.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle60_1.Top + 53 = ctrl3.Top And triangle60_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle60_1.Top = triangle60_2.Top
                                            triangle60_1.Left = triangle60_2.Left
                                            triangle60_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Same overlap cancellation as in case 1, applied after case 2's snap and before its
            ' window is created.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_1.Top = ctrl4.Top And triangle60_1.Left = ctrl4.Left And ctrl4.Name <> "triangle60_1" Then
                                    triangle60_1.Enabled = True
                                    triangle60_1.Top = triangle60_2.Top
                                    triangle60_1.Left = triangle60_2.Left
                                    triangle60_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then
                ' A separate window for case 2. Its first pair uses the anchor's chiffre2g with
                ' the fixed partner chiffre1d (7).
                calculseul2 = New calculseul()
                calculseul2.Show()
                If operation = 1 Then
                    'Calcul en ligne
                    'Chiffres du haut
                    '1 er calcul 
                    calculseul2.chiffre1.Text = chiffre2g
                    ' Addition writes the anchor's number first, then 7.
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    'Chiffre du haut
                    '1 er calcul 
                    If chiffre2g > chiffre1d Then
                        ' Larger first. For example, chiffre2g = 3 shows "7 - 3".
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    'Calcul effectué pour la multiplication
                    'Chiffre du haut 
                    '1 er calcul 
                    Randomize()
                    ' Random 1-or-2 draw, as in case 1, to set the written order of the product.
                    mul = Int((3 - 1) * Rnd() + 1)
                    If mul = 1 Then 'Obligatoire car chiffre2g et chiffre1d n'ont pas la même valeur
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    'Chiffre du haut 
                    If chiffre2g > chiffre1d Then
                        ' Division puts the larger value first, so ":" always divides the larger
                        ' operand by the smaller.
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    'Chiffre du haut
                    '1 er calcul 
                    If operation = 1 Then 'addition
                        ' Second pair for case 2: the far-left neighbour's number with chiffre1g
                        ' (2).
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' For example, chiffre3d = 6 shows "6 - 2". A value of 1 shows "2 - 1".
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If

                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        'Chiffre du haut
                        '1 er calcul 
                        Randomize()
                        ' Independent order draw for the second product.
                        mul = Int((3 - 1) * Rnd() + 1)
                        If mul = 1 Then 'Obligatoire car chiffre3d et chiffre1g n'ont pas la même valeur
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        'Chiffre du haut
                        '1 er calcul 
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If

                        calculseul2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    'Chiffre du haut
                    '1 er calcul 
                    If operation = 1 Then 'addition
                        ' Third pair, from the vertical neighbour, again paired with chiffre1b
                        ' (5).
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        'Chiffre du haut
                        '1 er calcul 
                        Randomize()
                        ' Independent order draw for the third product.
                        mul = Int((3 - 1) * Rnd() + 1)
                        If mul = 1 Then 'Obligatoire car chiffre1b et chiffre4h n'ont pas la même valeur
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        'Chiffre du haut
                        '1 er calcul 
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If

                ' Missing pairs become "/" with their result boxes disabled, using case 2's own
                ' flags.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If

                ' Total is disabled only when case 2 found neither extra neighbour.
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                'Cas multiplication on ajoute x

                If chiffremultiple = 1 Then
                    ' Adds the nombrechiffre prefix to case 2's labels, limited to pairs that
                    ' exist.
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'Lorsque l'enfant pose un triangle solo et qu'un autre triangle solo est en train d'être utilisé
        'On procède de même pour tous les cas qui apparaissent
        If trg1 = 0 And trg2 = 0 Then
            ' Case 3 is reached only when neither horizontal anchor matched. The piece is tested
            ' against a slot 53 pixels above a placed piece at the same Left.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top − ctrl.Top + 53 measures the distance from ctrl.Top − 53.
                                ' For example, with an anchor at Top 300, Left 120, a drop at Top
                                ' 250, Left 125 gives 3 and 5, so it snaps to Top 247, Left 120.
                                If triangle60_1.Top - ctrl.Top + 53 <= 10 And triangle60_1.Top - ctrl.Top + 53 >= -10 And triangle60_1.Left - ctrl.Left <= 10 And triangle60_1.Left - ctrl.Left >= -10 Then
                                    ' The anchor's "h" side must carry code 2 or 4. Otherwise the
                                    ' piece returns home and the handler ends.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h becomes the first operand of case 3's first
                                        ' pair, paired with chiffre1b (5).
                                        chiffre2h = chiffreh
                                        triangle60_1.Top = ctrl.Top - 53
                                        triangle60_1.Left = ctrl.Left
                                        triangle60_1.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle60_1.Top = triangle60_2.Top
                                        triangle60_1.Left = triangle60_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            If trg3 = 1 Then
                ' After the snap, looks for a placed piece exactly 30 pixels to the left. Its "d"
                ' side accepts codes 1 to 4.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle60_1.Left - 30 = ctrl2.Left And triangle60_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' A match here stores chiffre3d and sets trd3.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle60_1.Top = triangle60_2.Top
                                            triangle60_1.Left = triangle60_2.Left
                                            triangle60_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg3 = 1 Then
                ' Also looks 30 pixels to the right, testing that piece's "g" side for codes 3 or
                ' 4. A match there sets the same trd3 flag and stores chiffre3g.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle60_1.Left + 30 = ctrl3.Left And triangle60_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle60_1.Top = triangle60_2.Top
                                            triangle60_1.Left = triangle60_2.Left
                                            triangle60_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap cancellation for case 3, run after both side scans and before any window
            ' opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_1.Top = ctrl4.Top And triangle60_1.Left = ctrl4.Left And ctrl4.Name <> "triangle60_1" Then
                                    triangle60_1.Enabled = True
                                    triangle60_1.Top = triangle60_2.Top
                                    triangle60_1.Left = triangle60_2.Left
                                    triangle60_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                ' A window for case 3. Its first pair combines the lower anchor's number with 5.
                calculseul3 = New calculseul()
                calculseul3.Show()
                If operation = 1 Then
                    'Calcul en ligne
                    'Chiffres du haut
                    '1 er calcul 
                    calculseul3.chiffre1.Text = chiffre2h
                    ' Addition writes the anchor's number first, then 5.
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    'Chiffre du haut
                    '1 er calcul 
                    If chiffre2h > chiffre1b Then
                        ' Larger first. For example, chiffre2h = 9 shows "9 - 5".
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    'Calcul effectué pour la multiplication
                    'Chiffre du haut 
                    '1 er calcul 
                    Randomize()
                    ' Random 1-or-2 draw for the product's order.
                    mul = Int((3 - 1) * Rnd() + 1)
                    If mul = 1 Then 'Obligatoire car chiffre2h et chiffre1b n'ont pas la même valeur
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    'Chiffre du haut 
                    If chiffre2h > chiffre1b Then
                        ' Division puts the larger value first, as in the other cases.
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    'Chiffre du haut
                    '1 er calcul 
                    If operation = 1 Then 'addition
                        ' Second pair for case 3 is taken from chiffre3d with chiffre1g (2)
                        ' whenever trd3 is 1.
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If

                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        'Chiffre du haut
                        '1 er calcul 
                        Randomize()
                        ' Independent order draw for the second product.
                        mul = Int((3 - 1) * Rnd() + 1)
                        If mul = 1 Then 'Obligatoire car chiffre3d et chiffre1g n'ont pas la même valeur
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        'Chiffre du haut
                        '1 er calcul 
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If

                        calculseul3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    'Chiffre du haut
                    '1 er calcul 
                    If operation = 1 Then 'addition
                        ' Third pair with the fixed partner 5, shown when trh3 is 1.
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        'Chiffre du haut
                        '1 er calcul 
                        Randomize()
                        mul = Int((3 - 1) * Rnd() + 1)
                        If mul = 1 Then 'Obligatoire car chiffre1b et chiffre4h n'ont pas la même valeur
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        'Chiffre du haut
                        '1 er calcul 
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If

                ' "/" placeholders and disabled result boxes for case 3's missing pairs.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If

                ' Total is disabled when case 3 has only its first pair.
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                'Cas multiplication on ajoute x

                If chiffremultiple = 1 Then
                    ' nombrechiffre prefix for case 3's labels, limited to the pairs shown.
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'Gestion du compteur
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Counts a drop once, whichever case placed it. Every rejection path left the handler
            ' earlier, so only completed placements reach this point.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
        'Aucun triangle posé
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' When no anchor was in range, the triangle goes back to triangle60_2's position.
            triangle60_1.Top = triangle60_2.Top
            ' Runs when no case matched. The piece was never disabled in that situation, so only
            ' its position needs restoring.
            triangle60_1.Left = triangle60_2.Left
        End If

    End Sub

End Class
