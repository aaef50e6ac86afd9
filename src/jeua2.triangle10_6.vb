' Handles the release of the draggable tile triangle10_6 on Panel1. It tries to snap the tile
' beside an already placed (disabled) tile whose facing side has a compatible colour code, then
' opens a calculseul form that pairs the tile's own numbers with its neighbours' numbers. Three
' layouts are tried in order: a placed tile to the left, then to the right, then above, and trg1,
' trg2 and trg3 record which layout succeeded. Colours and numbers pass through shared fields:
' couleur1 and chiffre are set before couleur_triangle() and chiffrage() are called, and couleur,
' chiffreg, chiffred and chiffreb are read after those calls. Every colour clash or overlap sends
' the tile back to triangle10_1's position and leaves without touching the counter.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' The result is a placement, not a return value. Each layout first finds a placed tile within
    ''' 10 pixels of an expected offset and snaps to it. Exact-coordinate searches then look for two
    ''' more neighbours, an overlap scan follows, and finally a form is filled. Because any Exit Sub
    ''' in the middle skips the form and the counter, the order of these blocks matters: a later
    ''' colour clash undoes an earlier snap.
    ''' </summary>
    Private Sub triangle10_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_6.MouseUpEvent

        ' Button 2 hides this tile and shows triangle10_1 in its place; the placement checks below
        ' do not run.
        If e.button = 2 Then
            ' A right-button release swaps this tile for triangle10_1. BringToFront puts that tile
            ' above the other controls. Leaving here skips placement, so no flag, form or counter
            ' is touched.
            triangle10_6.Visible = False
            triangle10_1.Visible = True
            triangle10_1.BringToFront()
            Exit Sub
        End If

        ' A left-button release clears the shared _mouseDown flag. Releases with a button other
        ' than 1 or 2 still run the placement checks below but leave the flag as it is.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The flags are suffixed 1, 2 and 3 for the three layouts. Within a layout, g marks the
        ' first snap, d the second neighbour and h the third. Each is set to 1 only when a match
        ' is found, and the display and counter blocks read them, so values from an earlier
        ' release must be cleared first.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this tile's own numbers on its g, d and h sides. Each is paired with the
        ' number on a neighbour's facing side in the displayed operations; for example, chiffre1g
        ' = 3 is paired with a left neighbour's d number.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1h = 7

        ' Déclare les 7 boucles pour tester chaque couleur possible
        ' 4 boucles pour le triangle actif (les 4 couleurs possible)
        ' 3 boucles pour le gauche (3 couleurs possible)
        ' 2 boucles pour le droit (2 couleurs possibles)
        ' On imagine que l'on a 3 triangles 1 triangle actif (triangle10_6), 1 triangle gauche (triangle10_9), 1 triangle droit (triangle10_10)

        ' cette boucles teste les triangle actif: couleurs coul10_6+g, coul10_6+d, coul10_6+haut et coul10_6+b
        ' la boucle est divisée en 7 sous-boucles car les actions à réalisées dépendent de l'incrémentation d'a,

        'triangle gauche (triangle10_9)- on teste si c'est le triangle actif qui lui est superposé.

        For a = 1 To 61
            ' Only odd suffixes 1, 3 and 5 are searched as neighbours here. With a running from 1
            ' to 61, this gives 183 candidate names, and each name is compared against every
            ' control in Panel1.
            For b = 1 To 5 Step 2

                ' A name that no control carries simply matches nothing, so gaps in the numbering
                ' are harmless.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count, since the code disables a tile once it is
                        ' snapped. This search also runs only while the dropped tile's Top is
                        ' above socle1's Top minus one tile height; a lower drop skips layout 1's
                        ' first search entirely.
                        If ctrl.Enabled = False And triangle10_6.Top < socle1.Top - triangle1_1.Height Then
                            ' on teste le triangle inactif pour connaître sa couleur
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"

                            ' Mid starting at character 9 skips the eight letters of "triangle",
                            ' so triangle3_1 gives couleur1 = "coul3_1d", the d side of that tile.
                            ' couleur_triangle() is called with this name, and couleur is tested
                            ' just after. The call happens before the position test, so it runs
                            ' for every placed tile, not only for adjacent ones.
                            couleur_triangle()
                            ' This is a tolerance of ±10 pixels around a spot 30 to the right of
                            ' the placed tile, on the same row. Example: a placed tile at Left
                            ' 100, Top 200 and a drop at Left 135, Top 195 give differences 5 and
                            ' −5, so this branch is taken.
                            If triangle10_6.Top - ctrl.Top <= 10 And triangle10_6.Top - ctrl.Top >= -10 And triangle10_6.Left - (ctrl.Left + 30) <= 10 And triangle10_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' A placed tile's d side accepts colour codes 2 or 4. Any other
                                ' code on an aligned tile aborts the whole release.
                                If couleur = 2 Or couleur = 4 Then

                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffre names the same side as couleur1, so chiffrage()
                                    ' yields that side's number in chiffred. It is copied into
                                    ' chiffre2d because chiffred is overwritten by later calls.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile snaps to the exact slot: in the example above it
                                    ' moves to Top 200, Left 130. The neighbour searches that
                                    ' follow rely on exact equality, so this snap must come first.
                                    triangle10_6.Top = ctrl.Top
                                    triangle10_6.Left = ctrl.Left + 30

                                    ' Disabling marks the tile as placed. This makes the overlap
                                    ' scan exclude it by name, and releases of other tiles can
                                    ' then find it as a neighbour.
                                    triangle10_6.Enabled = False

                                    ' trg1 = 1 selects layout 1 for the following searches, blocks
                                    ' layouts 2 and 3, and later increments the counter.
                                    trg1 = 1

                                Else
                                    ' sinon mettre le triangle 6 à la place du triangle 1
                                    triangle10_6.Top = triangle10_1.Top
                                    ' A colour clash sends the tile back to triangle10_1's spot,
                                    ' and the method leaves with trg1 still 0, so no form opens.
                                    triangle10_6.Left = triangle10_1.Left
                                    Exit Sub

                                End If
                            End If

                        End If

                    End If
                Next ctrl
            Next b
        Next a

        ' 3 triangles superposé donc 3 boucles, un triangle actif forcément le triangle adjacent forcément et le triangle supérieur simple uniquement.

        ' triangle droit
        If trg1 = 1 Then
            ' The second neighbour in layout 1 is a placed tile directly to the right. No
            ' tolerance is used here, because the tile's coordinates were just snapped.
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The right neighbour's g side faces this tile's d side, so its g
                                ' colour is read.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                ' The neighbour must sit exactly 30 to the right on the same row.
                                ' Example: a tile snapped to Left 130, Top 200 matches a placed
                                ' tile at Left 160, Top 200.
                                If triangle10_6.Left + 30 = ctrl2.Left And triangle10_6.Top = ctrl2.Top Then
                                    ' A g side accepts colour codes 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' The neighbour's g number is kept in chiffre3g for row 2
                                        ' of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A clash here undoes the snap made above: the tile
                                        ' returns to triangle10_1's spot, and Enabled is restored
                                        ' so the tile can be dragged again.
                                        triangle10_6.Top = triangle10_1.Top
                                        triangle10_6.Left = triangle10_1.Left
                                        triangle10_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next ctrl2

                Next d

            Next c
        End If

        If trg1 = 1 Then

            ' ?tape 3 du calcul de la supperposition:TRIANGLE SUPERIEUR
            For f = 1 To 61
                ' The third neighbour in layout 1 is a placed tile directly above, searched among
                ' odd suffixes only.
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                ' The upper tile's b side faces this tile's top, so its b colour
                                ' is read.
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()

                                ' Rows are 53 pixels apart. A tile snapped at Top 253, Left 130
                                ' matches a placed tile at Top 200, Left 130.
                                If triangle10_6.Top - 53 = ctrl3.Top And triangle10_6.Left = ctrl3.Left Then
                                    ' A b side accepts colour codes 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' The upper neighbour's b number goes to chiffre4b for row
                                        ' 3, paired with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' A clash above also undoes the snap and re-enables the
                                        ' tile before leaving.
                                        triangle10_6.Top = triangle10_1.Top
                                        triangle10_6.Left = triangle10_1.Left
                                        triangle10_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next ctrl3

                Next g

            Next f
        End If
        ' cette boucles teste les triangle inactif: couleurs coul10_xx+g, coul10_xx+d, coul10_xx+haut et coul10_xx+b
        ' la boucle est divisée en 3 sous-boucles car les actions à réalisées dépendent de l'incrémentation (g par exemple)

        For h = 1 To 61
            ' Even suffixes 2, 4 and 6 are scanned for a tile that occupies exactly the same slot.
            ' triangle10_6 itself carries an even suffix and may now be disabled, which is why its
            ' own name is excluded.
            For i = 2 To 6 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' An identical Top and Left means the snapped slot is already taken by
                            ' another placed tile. This scan runs even when trg1 is 0, comparing
                            ' against the unmoved drop position.
                            If triangle10_6.Top = ctrl4.Top And triangle10_6.Left = ctrl4.Left And ctrl4.Name <> "triangle10_6" Then

                                ' The tile goes back to triangle10_1's spot, re-enabled, and the
                                ' method leaves before any form or counter update, even if
                                ' neighbour flags were already set.
                                triangle10_6.Enabled = True
                                triangle10_6.Top = triangle10_1.Top
                                triangle10_6.Left = triangle10_1.Left
                                triangle10_6.Enabled = True
                                Exit Sub
                            End If


                        End If

                    End If

                Next ctrl4
            Next i
        Next h


        ' Layout 1 matched, so a form is built from the pairs found: row 1 always applies, and
        ' rows 2 and 3 apply only when trd1 or trh1 is set.
        If trg1 = 1 Then

            ' les chiffres doivent etre affiche du plus grand eu moins grand. par exemple 7-4 et 8-6
            ' au niveau des chiffres il faut définir que chaque chiffre à sa place respective de gauche à droite.

            ' cas des triangles 1 disposé horizontalement (ou verticalement)

            Dim F1 As calculseul ' pour une disposition en ligne
            ' on se demande si on affiche les chiffres dans le sens croissant ou decroissant

            F1 = New calculseul
            ' A new calculseul form is created and shown for each successful placement. Its fields
            ' are filled after Show.
            F1.Show()

            ' The shared operation value picks the sign and the operand order: 1 is +, 2 is −, 3
            ' is x and 4 is :. Any other value leaves this row's fields as the new form has them.
            If operation = 1 Then
                F1.chiffre1.Text = CStr(chiffre2d)
                F1.chiffre2.Text = CStr(chiffre1g)
                F1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. Example: chiffre2d = 4 against
                ' chiffre1g = 3 shows "4 − 3". Equal values take the Else branch, which shows the
                ' same digits.
                If chiffre2d > chiffre1g Then
                    F1.chiffre1.Text = CStr(chiffre2d)
                    F1.chiffre2.Text = CStr(chiffre1g)

                Else
                    F1.chiffre1.Text = CStr(chiffre1g)
                    F1.chiffre2.Text = CStr(chiffre2d)

                End If
                F1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. The
                ' multiplication operands therefore appear in either order with equal chance, and
                ' Randomize reseeds first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    F1.chiffre1.Text = CStr(chiffre2d)
                    F1.chiffre2.Text = CStr(chiffre1g)
                Else
                    F1.chiffre1.Text = CStr(chiffre1g)
                    F1.chiffre2.Text = CStr(chiffre2d)

                End If
                F1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also shows the larger number first. Example: 3 and 7 show as "7 : 3".
                If chiffre2d > chiffre1g Then
                    F1.chiffre1.Text = CStr(chiffre2d)
                    F1.chiffre2.Text = CStr(chiffre1g)

                Else
                    F1.chiffre1.Text = CStr(chiffre1g)
                    F1.chiffre2.Text = CStr(chiffre2d)

                End If
                F1.signe1.Text = ":"

            End If


            ' Row 2 is filled only when a right neighbour was found.
            If trd1 = 1 Then
                If operation = 1 Then
                    ' The right neighbour's g number is paired with this tile's d number,
                    ' chiffre1d = 2.
                    F1.chiffre3.Text = CStr(chiffre3g)
                    F1.chiffre4.Text = CStr(chiffre1d)
                    F1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        F1.chiffre3.Text = CStr(chiffre3g)
                        F1.chiffre4.Text = CStr(chiffre1d)

                    Else
                        F1.chiffre3.Text = CStr(chiffre1d)
                        F1.chiffre4.Text = CStr(chiffre3g)

                    End If
                    F1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        F1.chiffre3.Text = CStr(chiffre3g)
                        F1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        F1.chiffre3.Text = CStr(chiffre1d)
                        F1.chiffre4.Text = CStr(chiffre3g)

                    End If
                    F1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        F1.chiffre3.Text = CStr(chiffre3g)
                        F1.chiffre4.Text = CStr(chiffre1d)

                    Else
                        F1.chiffre3.Text = CStr(chiffre1d)
                        F1.chiffre4.Text = CStr(chiffre3g)

                    End If
                    F1.signe2.Text = ":"

                End If
            End If

            ' Row 3 is filled only when an upper neighbour was found.
            If trh1 = 1 Then
                If operation = 1 Then
                    ' The upper neighbour's b number is paired with this tile's h number,
                    ' chiffre1h = 7.
                    F1.chiffre5.Text = CStr(chiffre4b)
                    F1.chiffre6.Text = CStr(chiffre1h)
                    F1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        F1.chiffre5.Text = CStr(chiffre4b)
                        F1.chiffre6.Text = CStr(chiffre1h)

                    Else
                        F1.chiffre5.Text = CStr(chiffre1h)
                        F1.chiffre6.Text = CStr(chiffre4b)

                    End If
                    F1.signe3.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        F1.chiffre5.Text = CStr(chiffre4b)
                        F1.chiffre6.Text = CStr(chiffre1h)
                    Else
                        F1.chiffre5.Text = CStr(chiffre1h)
                        F1.chiffre6.Text = CStr(chiffre4b)

                    End If
                    F1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        F1.chiffre5.Text = CStr(chiffre4b)
                        F1.chiffre6.Text = CStr(chiffre1h)

                    Else
                        F1.chiffre5.Text = CStr(chiffre1h)
                        F1.chiffre6.Text = CStr(chiffre4b)

                    End If
                    F1.signe3.Text = ":"

                End If
            End If


            ' With no right neighbour, row 2 shows "/" and its result box is disabled so nothing
            ' can be typed there.
            If trd1 = 0 Then
                F1.chiffre3.Text = "/"
                F1.chiffre4.Text = "/"
                F1.resultat2.Text = "/"
                F1.resultat2.Enabled = False
            End If
            ' With no upper neighbour, row 3 is blanked out the same way.
            If trh1 = 0 Then
                F1.chiffre5.Text = "/"
                F1.chiffre6.Text = "/"
                F1.resultat3.Text = "/"
                F1.resultat3.Enabled = False
            End If
            ' The total is disabled only when row 1 is the sole operation, since there is nothing
            ' to sum.
            If trd1 = 0 And trh1 = 0 Then
                F1.total.Text = "/"
                F1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand is prefixed with nombrechiffre and "
            ' x". m1 and m2 are labelled whenever this block runs, while m3 to m6 follow their row
            ' flags.
            If chiffremultiple = 1 Then
                F1.m1.Text = CStr(nombrechiffre) + " x"
                F1.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    F1.m3.Text = CStr(nombrechiffre) + " x"
                    F1.m4.Text = CStr(nombrechiffre) + " x"
                End If
                If trh1 = 1 Then
                    F1.m5.Text = CStr(nombrechiffre) + " x"
                    F1.m6.Text = CStr(nombrechiffre) + " x"
                End If

            End If

        End If


        ' tester dans la boucle si les trois couleurs sont associé à une couleur du triangle 6

        If trg1 = 0 Then

            ' Layout 2 runs only when layout 1 found nothing. The tile was not moved, so the
            ' original drop position is tested here.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle10_6.Top < socle1.Top - triangle1_1.Height Then
                                ' on teste le triangle inactif pour connaître sa couleur
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                ' Here the tile is expected to the left of a placed tile, so that
                                ' tile's g side is read.
                                couleur_triangle()
                                ' This is a tolerance of ±10 pixels around a spot 30 to the left
                                ' of the placed tile. Example: a placed tile at Left 100, Top 200
                                ' and a drop at Left 64, Top 204 give differences −6 and 4, so the
                                ' tile snaps to Left 70.
                                If triangle10_6.Top - ctrl.Top <= 10 And triangle10_6.Top - ctrl.Top >= -10 And triangle10_6.Left - (ctrl.Left - 30) <= 10 And triangle10_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A g side accepts colour codes 1 or 4, the same rule as in
                                    ' layout 1's right-neighbour search.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' The number read is paired later with this tile's d
                                        ' number, chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle10_6.Top = ctrl.Top
                                        ' This snap mirrors layout 1's, 30 pixels on the other
                                        ' side.
                                        triangle10_6.Left = ctrl.Left - 30

                                        triangle10_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only here, and this method never
                                        ' resets it.
                                        gauche = 1
                                    Else
                                        ' A clash sends the tile home before any flag is set, so
                                        ' no form opens.
                                        triangle10_6.Top = triangle10_1.Top
                                        triangle10_6.Left = triangle10_1.Left
                                        Exit Sub
                                    End If
                                    ' end if alignement et couleur
                                End If
                            End If

                        End If
                    Next ctrl

                Next b
            Next a

            ' The second neighbour in layout 2 is a placed tile directly to the left.
            If trg2 = 1 Then

                ' droite
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' The left neighbour's d side faces this tile's g side.
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' The neighbour must sit exactly 30 to the left on the same
                                    ' row. Example: the tile at Left 70 matches a placed tile at
                                    ' Left 40.
                                    If triangle10_6.Left - 30 = ctrl2.Left And triangle10_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' The left neighbour's d number goes to chiffre3d for
                                            ' row 2, paired with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle10_6.Top = triangle10_1.Top
                                            triangle10_6.Left = triangle10_1.Left
                                            triangle10_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next ctrl2

                    Next d

                Next c
            End If

            ' triangle du haut
            If trg2 = 1 Then

                ' The third neighbour in layout 2 is the tile directly above, found with the same
                ' 53-pixel rule as in layout 1.
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    ' An exact match is required: the tile's Top minus 53 in the
                                    ' same column.
                                    If triangle10_6.Top - 53 = ctrl3.Top And triangle10_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            ' The same chiffre4b field serves layout 1 and layout
                                            ' 2, and only one of them is displayed per release.
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle10_6.Top = triangle10_1.Top
                                            triangle10_6.Left = triangle10_1.Left
                                            triangle10_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next ctrl3


                    Next g

                Next f
            End If


            ' triangle actif quelle que soit sa position, regarder si il y  a un triangle inactif superposé
            For h = 1 To 61
                ' The overlap scan is repeated for layout 2, after any snap it made, with the same
                ' exclusion of triangle10_6's own name.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle10_6.Top = ctrl4.Top And triangle10_6.Left = ctrl4.Left And ctrl4.Name <> "triangle10_6" Then

                                    triangle10_6.Enabled = True
                                    triangle10_6.Top = triangle10_1.Top
                                    triangle10_6.Left = triangle10_1.Left
                                    triangle10_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next ctrl4
                Next i
            Next h


            ' affichage du calcul
            If trg2 = 1 Then

                'calcul seul est utilise pour afficher les chiffres dans l'ordre décroissant si necessaire et on ecrit le signe operateur egalement
                ' pour pouvoir faire le calcul qui suit

                Dim F2 As calculseul

                ' Layout 2's form follows the same row, sign and blanking rules as layout 1's.
                ' Only the operand pairs differ.
                F2 = New calculseul
                F2.Show()

                If operation = 1 Then
                    ' Row 1 pairs the right-hand tile's g number with this tile's d number.
                    F2.chiffre1.Text = CStr(chiffre2g)
                    F2.chiffre2.Text = CStr(chiffre1d)
                    F2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        F2.chiffre1.Text = CStr(chiffre2g)
                        F2.chiffre2.Text = CStr(chiffre1d)

                    Else
                        F2.chiffre1.Text = CStr(chiffre1d)
                        F2.chiffre2.Text = CStr(chiffre2g)

                    End If
                    F2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        F2.chiffre1.Text = CStr(chiffre2g)
                        F2.chiffre2.Text = CStr(chiffre1d)
                    Else
                        F2.chiffre1.Text = CStr(chiffre1d)
                        F2.chiffre2.Text = CStr(chiffre2g)

                    End If
                    F2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        F2.chiffre1.Text = CStr(chiffre2g)
                        F2.chiffre2.Text = CStr(chiffre1d)

                    Else
                        F2.chiffre1.Text = CStr(chiffre1d)
                        F2.chiffre2.Text = CStr(chiffre2g)

                    End If
                    F2.signe1.Text = ":"

                End If


                If trd2 = 1 Then
                    If operation = 1 Then
                        ' Row 2 pairs the left neighbour's d number with this tile's g number.
                        F2.chiffre3.Text = CStr(chiffre3d)
                        F2.chiffre4.Text = CStr(chiffre1g)
                        F2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            F2.chiffre3.Text = CStr(chiffre3d)
                            F2.chiffre4.Text = CStr(chiffre1g)

                        Else
                            F2.chiffre3.Text = CStr(chiffre1g)
                            F2.chiffre4.Text = CStr(chiffre3d)

                        End If
                        F2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            F2.chiffre3.Text = CStr(chiffre3d)
                            F2.chiffre4.Text = CStr(chiffre1g)
                        Else
                            F2.chiffre3.Text = CStr(chiffre1g)
                            F2.chiffre4.Text = CStr(chiffre3d)

                        End If
                        F2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            F2.chiffre3.Text = CStr(chiffre3d)
                            F2.chiffre4.Text = CStr(chiffre1g)

                        Else
                            F2.chiffre3.Text = CStr(chiffre1g)
                            F2.chiffre4.Text = CStr(chiffre3d)

                        End If
                        F2.signe2.Text = ":"

                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        ' Row 3 pairs the upper tile's b number with this tile's h number.
                        F2.chiffre5.Text = CStr(chiffre4b)
                        F2.chiffre6.Text = CStr(chiffre1h)
                        F2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            F2.chiffre5.Text = CStr(chiffre4b)
                            F2.chiffre6.Text = CStr(chiffre1h)

                        Else
                            F2.chiffre5.Text = CStr(chiffre1h)
                            F2.chiffre6.Text = CStr(chiffre4b)

                        End If
                        F2.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            F2.chiffre5.Text = CStr(chiffre4b)
                            F2.chiffre6.Text = CStr(chiffre1h)
                        Else
                            F2.chiffre5.Text = CStr(chiffre1h)
                            F2.chiffre6.Text = CStr(chiffre4b)

                        End If
                        F2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            F2.chiffre5.Text = CStr(chiffre4b)
                            F2.chiffre6.Text = CStr(chiffre1h)

                        Else
                            F2.chiffre5.Text = CStr(chiffre1h)
                            F2.chiffre6.Text = CStr(chiffre4b)

                        End If
                        F2.signe3.Text = ":"

                    End If
                End If

                ' Rows without a neighbour are blanked with "/" and their result boxes disabled.
                If trd2 = 0 Then
                    F2.chiffre3.Text = "/"
                    F2.chiffre4.Text = "/"
                    F2.resultat2.Text = "/"
                    F2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    F2.chiffre5.Text = "/"
                    F2.chiffre6.Text = "/"
                    F2.resultat3.Text = "/"
                    F2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    F2.total.Text = "/"
                    F2.total.Enabled = False
                End If


                ' The multiplier labels follow the same rules as in layout 1.
                If chiffremultiple = 1 Then
                    F2.m1.Text = CStr(nombrechiffre) + " x"
                    F2.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        F2.m3.Text = CStr(nombrechiffre) + " x"
                        F2.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh2 = 1 Then
                        F2.m5.Text = CStr(nombrechiffre) + " x"
                        F2.m6.Text = CStr(nombrechiffre) + " x"
                    End If

                End If
            End If
        End If

        ' Layout 3 runs only when neither side match succeeded. In this layout the tile sits below
        ' a placed tile.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle10_6.Top < socle1.Top - triangle1_1.Height Then
                                ' on teste le triangle inactif pour connaître sa couleur
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                ' The b side of the tile above is read.
                                couleur_triangle()
                                ' The test is ±10 pixels around a spot 53 below the placed tile,
                                ' in the same column. Example: a placed tile at Top 200, Left 100
                                ' and a drop at Top 258, Left 97 give 258 − 200 − 53 = 5 and −3,
                                ' so the tile snaps to Top 253, Left 100.
                                If triangle10_6.Top - ctrl.Top - 53 <= 10 And triangle10_6.Top - ctrl.Top - 53 >= -10 And triangle10_6.Left - ctrl.Left <= 10 And triangle10_6.Left - ctrl.Left >= -10 Then
                                    ' A b side accepts colour codes 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        ' The number read here is paired with chiffre1h in row 1.
                                        chiffre2b = chiffreb
                                        ' The snap puts the tile exactly one row of 53 pixels
                                        ' lower.
                                        triangle10_6.Top = ctrl.Top + 53
                                        triangle10_6.Left = ctrl.Left

                                        triangle10_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A clash sends the tile home before trg3 is set, so no
                                        ' form opens.
                                        triangle10_6.Top = triangle10_1.Top
                                        triangle10_6.Left = triangle10_1.Left
                                        Exit Sub
                                    End If
                                    ' end if alignement et couleur
                                End If
                            End If

                        End If
                    Next ctrl
                Next b
            Next a

            ' triangle droit
            If trg3 = 1 Then
                ' This search compares against a placed tile exactly 30 to the left on the same
                ' row and reads its d side.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Example: the tile at Left 100 matches a placed tile at Left
                                    ' 70 with the same Top.
                                    If triangle10_6.Left - 30 = ctrl2.Left And triangle10_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' chiffre3d is shared with layout 2 and is paired with
                                            ' chiffre1g in row 2.
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle10_6.Top = triangle10_1.Top
                                            triangle10_6.Left = triangle10_1.Left
                                            triangle10_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next ctrl2

                    Next d

                Next c

            End If

            If trg3 = 1 Then

                ' triangle du haut
                For f = 1 To 61
                    ' This search compares against a placed tile exactly 30 to the right on the
                    ' same row and reads its g side.
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' Example: the tile at Left 100 matches a placed tile at Left
                                    ' 130 with the same Top.
                                    If triangle10_6.Left + 30 = ctrl3.Left And triangle10_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            ' The right tile's g number goes to chiffre4g for row
                                            ' 3, paired with chiffre1d.
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            ' A clash here undoes the layout 3 snap and re-enables
                                            ' the tile.
                                            triangle10_6.Top = triangle10_1.Top
                                            triangle10_6.Left = triangle10_1.Left
                                            triangle10_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next ctrl3


                    Next g

                Next f
            End If
            ' triangle actif quelle que soit sa position, regarder si il y  a un triangle inactif superposé
            For h = 1 To 61
                ' Overlap is checked once more after layout 3's snap; a taken slot sends the tile
                ' home.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle10_6.Top = ctrl4.Top And triangle10_6.Left = ctrl4.Left And ctrl4.Name <> "triangle10_6" Then

                                    triangle10_6.Enabled = True
                                    triangle10_6.Top = triangle10_1.Top
                                    triangle10_6.Left = triangle10_1.Left
                                    triangle10_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next ctrl4
                Next i
            Next h
            ' affichage du calcul


            If trg3 = 1 Then

                Dim F3 As calculseul

                ' Layout 3's form uses the same sign, ordering and blanking rules as the other two
                ' layouts.
                F3 = New calculseul
                F3.Show()

                If operation = 1 Then
                    ' Row 1 pairs the upper tile's b number with this tile's h number.
                    F3.chiffre1.Text = CStr(chiffre2b)
                    F3.chiffre2.Text = CStr(chiffre1h)
                    F3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        F3.chiffre1.Text = CStr(chiffre2b)
                        F3.chiffre2.Text = CStr(chiffre1h)

                    Else
                        F3.chiffre1.Text = CStr(chiffre1h)
                        F3.chiffre2.Text = CStr(chiffre2b)

                    End If
                    F3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        F3.chiffre1.Text = CStr(chiffre2b)
                        F3.chiffre2.Text = CStr(chiffre1h)
                    Else
                        F3.chiffre1.Text = CStr(chiffre1h)
                        F3.chiffre2.Text = CStr(chiffre2b)

                    End If
                    F3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        F3.chiffre1.Text = CStr(chiffre2b)
                        F3.chiffre2.Text = CStr(chiffre1h)

                    Else
                        F3.chiffre1.Text = CStr(chiffre1h)
                        F3.chiffre2.Text = CStr(chiffre2b)

                    End If
                    F3.signe1.Text = ":"

                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        ' Row 2 pairs the left tile's d number with this tile's g number.
                        F3.chiffre3.Text = CStr(chiffre3d)
                        F3.chiffre4.Text = CStr(chiffre1g)
                        F3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            F3.chiffre3.Text = CStr(chiffre3d)
                            F3.chiffre4.Text = CStr(chiffre1g)

                        Else
                            F3.chiffre3.Text = CStr(chiffre1g)
                            F3.chiffre4.Text = CStr(chiffre3d)

                        End If
                        F3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            F3.chiffre3.Text = CStr(chiffre3d)
                            F3.chiffre4.Text = CStr(chiffre1g)
                        Else
                            F3.chiffre3.Text = CStr(chiffre1g)
                            F3.chiffre4.Text = CStr(chiffre3d)

                        End If
                        F3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            F3.chiffre3.Text = CStr(chiffre3d)
                            F3.chiffre4.Text = CStr(chiffre1g)

                        Else
                            F3.chiffre3.Text = CStr(chiffre1g)
                            F3.chiffre4.Text = CStr(chiffre3d)

                        End If
                        F3.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        ' Row 3 pairs the right tile's g number with this tile's d number.
                        F3.chiffre5.Text = CStr(chiffre4g)
                        F3.chiffre6.Text = CStr(chiffre1d)
                        F3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            F3.chiffre5.Text = CStr(chiffre4g)
                            F3.chiffre6.Text = CStr(chiffre1d)

                        Else
                            F3.chiffre5.Text = CStr(chiffre1d)
                            F3.chiffre6.Text = CStr(chiffre4g)

                        End If
                        F3.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            F3.chiffre5.Text = CStr(chiffre4g)
                            F3.chiffre6.Text = CStr(chiffre1d)
                        Else
                            F3.chiffre5.Text = CStr(chiffre1d)
                            F3.chiffre6.Text = CStr(chiffre4g)

                        End If
                        F3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            F3.chiffre5.Text = CStr(chiffre4g)
                            F3.chiffre6.Text = CStr(chiffre1d)

                        Else
                            F3.chiffre5.Text = CStr(chiffre1d)
                            F3.chiffre6.Text = CStr(chiffre4g)

                        End If
                        F3.signe3.Text = ":"

                    End If
                End If
                ' on test s'il y a des terres associés à des chiffres
                If trd3 = 0 Then
                    ' Missing neighbours blank their rows, and the total is disabled when only row
                    ' 1 remains.
                    F3.chiffre3.Text = "/"
                    F3.chiffre4.Text = "/"
                    F3.resultat2.Text = "/"
                    F3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    F3.chiffre5.Text = "/"
                    F3.chiffre6.Text = "/"
                    F3.resultat3.Text = "/"
                    F3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    F3.total.Text = "/"
                    F3.total.Enabled = False
                End If


                ' The multiplier labels follow the same rule again, with m5 and m6 tied to trh3.
                If chiffremultiple = 1 Then
                    F3.m1.Text = CStr(nombrechiffre) + " x"
                    F3.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        F3.m3.Text = CStr(nombrechiffre) + " x"
                        F3.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh3 = 1 Then
                        F3.m5.Text = CStr(nombrechiffre) + " x"
                        F3.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If

            End If
        End If


        ' si la superposition ne donne rien on remet le triangle 6 dans sa position initiale et on le repasse au dessus
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            ' No layout matched, so the tile returns to triangle10_1's position. It stays enabled,
            ' since only a snap disables it.
            triangle10_6.Top = triangle10_1.Top
            triangle10_6.Left = triangle10_1.Left
        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' The counter rises by one per successful placement, however many neighbours were
            ' paired. Releases that left early through Exit Sub never reach this point.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CStr(compteurtriangle)
        End If

    End Sub

End Class
