' Handles releasing the mouse on the triangle12_3 piece. A right click swaps it for triangle12_4,
' and any other release tries to fit it beside pieces already placed on Panel1. Candidates are
' found by building names like "triangle7_4" and matching them against Panel1's controls. For each
' candidate, couleur1 is set before couleur_triangle and couleur is read after it, and chiffre is
' set before chiffrage and chiffred, chiffreg or chiffreh is read after it, so these shared fields
' must be assigned in that order. One of three primary searches snaps the piece within 10 pixels
' of a neighbour, and follow-up searches collect up to two more exact contacts; a wrong colour or
' an occupied spot returns the piece to triangle12_2's position. An accepted fit opens a
' calculseul form whose rows pair each neighbour's number with this piece's own, using the
' operator chosen by operation, and then increments compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The order of steps matters: flags and this piece's numbers are reset first, then at most one
    ''' of three primary searches snaps the piece, follow-up searches look for further exact
    ''' contacts, an overlap test can cancel everything, and only then is the calculation form
    ''' opened and the counter raised. Every rejection moves the piece back to triangle12_2's
    ''' coordinates and leaves with Exit Sub, so both the form and the counter are skipped.
    ''' </summary>
    Private Sub triangle12_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_3.MouseUpEvent
        'Relâchement du bouton de la souris
        If e.button = 2 Then
            ' A right click hides this piece and brings triangle12_4 to the front. The handler
            ' leaves here, so the snap tests below do not run.
            triangle12_3.Visible = False
            triangle12_4.Visible = True
            triangle12_4.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown; any other button besides the right one still
        ' reaches the snap tests with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags must start at 0 on every release because every later block branches on
        ' them: trg1, trg2 and trg3 record which primary search snapped the piece, while the trd
        ' and trh flags record which extra operand rows the form should fill.
        trg1 = 0 'triangle poussé à gauche 1ère fois, (donc au moins quelque chose a été modifié entre chaque triangle_3 (du milieu) et son socle)
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These three are this piece's own numbers, paired below with the facing side of a
        ' neighbour: chiffre1g with a piece on its left, chiffre1d with one on its right,
        ' chiffre1b with one below. They are shared fields, so they are set again here before any
        ' pairing reads them.
        chiffre1g = 9 'remettre les valeurs des chiffres d'opération lorsque triangle_3 du milieu est relâché
        chiffre1d = 1
        chiffre1b = 3

        'parcourir tous les triangles, si 2 triangles ont les mêmes coordonnées, tester le chiffre et agir en conséquence
        'triangle poussé à gauche 1ère fois
        'triangle de droite
        For a = 1 To 61 Step 1
            ' Only even suffixes 2, 4 and 6 are built here, for rows 1 to 61, giving 183 candidate
            ' names; for each name the whole Panel1 control list is scanned.
            For b = 2 To 6 Step 2
                ' CType gives the plain digits, so a = 7 and b = 4 build "triangle7_4".
                triangle = "triangle" + CType(a, String) + "_" + CType(b, String)
                For Each ctrl In Panel1.Controls
                    ' A candidate must be disabled, which this handler itself does to the piece
                    ' when it snaps. Its Top must also lie above socle1.Top minus one triangle1_1
                    ' height, so pieces on or close to the base row are ignored by this first
                    ' search.
                    If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'pour ne pas tester avec une triangle haut et le triangle_3 du milieu
                        ' "triangle" has eight characters, so Mid from position 9 returns the rest
                        ' of the name: "triangle7_4" gives "7_4", and couleur1 becomes "coul7_4d",
                        ' the candidate's right-hand side.
                        couleur1 = ("coul" + Mid(triangle, 9, 12) + "d")
                        ' The colour test below reads couleur, so couleur1 must be set before this
                        ' call; it runs for every matching name, even when that candidate turns
                        ' out not to be near the piece.
                        couleur_triangle() 'trouver la couleur du triangle visé
                        ' The window is plus or minus 10 pixels around the point 30 pixels right
                        ' of the candidate, at the same Top. Example: candidate at Left 100, Top
                        ' 200, piece dropped at Left 137, Top 195 gives 137 - 130 = 7 and 195 -
                        ' 200 = -5, both inside, so the piece snaps to Left 130, Top 200.
                        If (triangle12_3.Top - (ctrl.Top)) <= 10 And (triangle12_3.Top - (ctrl.Top)) >= -10 And (triangle12_3.Left - (ctrl.Left + 30)) <= 10 And (triangle12_3.Left - (ctrl.Left + 30)) >= -10 Then 'tester si le triangle_3 du milieu est "collé" au triangle en cours de test
                            ' Only colour values 2 or 4 are accepted on this facing side; any
                            ' other value while the piece sits in the window counts as a
                            ' rejection.
                            If couleur = 2 Or couleur = 4 Then 'Tester si un chiffre apparait
                                chiffre = ("coul") + Mid(triangle, 9, 12) + ("d")
                                ' chiffrage receives the same "coul...d" name through chiffre, and
                                ' chiffred is read straight after, so the assignment to chiffre
                                ' must come first.
                                chiffrage()

                                chiffre2d = chiffred 'récupérer chiffre
                                ' The scan keeps going after a snap, so a later candidate whose
                                ' window contains the new position would overwrite chiffre2d and
                                ' move the piece again.
                                triangle12_3.Top = ctrl.Top 'coller les 2 triangles ensembles
                                triangle12_3.Left = ctrl.Left + 30
                                ' Disabling the piece marks it as placed; every search loop in
                                ' this handler considers only disabled controls.
                                triangle12_3.Enabled = False
                                trg1 = 1
                            Else 'sinon
                                ' A close neighbour with the wrong facing colour sends the piece
                                ' back onto triangle12_2's coordinates and ends the handler, so
                                ' there is no form and no count.
                                triangle12_3.Top = triangle12_2.Top 'triangle_3 sur le socle
                                triangle12_3.Left = triangle12_2.Left
                                Exit Sub 'sortir de la routine si le triangle n'est pas bon
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'triangle de gauche
        If trg1 = 1 Then
            ' Follow-up searches run only after a snap and use exact equality, since the piece now
            ' sits on coordinates derived from its first neighbour.
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CType(c, String) + "_" + CType(d, String)
                    For Each ctrl2 In Panel1.Controls
                        ' Unlike the first search, no Top limit against socle1 applies here, so
                        ' pieces near the base also count as neighbours.
                        If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                            ' The candidate's left side ("...g") is read here, because it sits 30
                            ' pixels to the right of the piece.
                            couleur1 = ("coul") + Mid(triangle2, 9, 12) + ("g")
                            couleur_triangle()
                            ' Exact test: a piece at Left 130, Top 200 matches only a candidate at
                            ' Left 160, Top 200.
                            If triangle12_3.Left + 30 = ctrl2.Left And triangle12_3.Top = ctrl2.Top Then 'tester si les triangles sont collés
                                ' Accepted values on a left side are 1 or 4; the value 4 is
                                ' accepted on every side in this handler.
                                If couleur = 1 Or couleur = 4 Then 'Tester si couleur 1 ou 4, un chiffre apparait
                                    chiffre = ("coul") + Mid(triangle2, 9, 12) + ("g")
                                    chiffrage()
                                    ' Stored as the first operand of the form's second row, where
                                    ' it is paired with chiffre1d.
                                    chiffre3g = chiffreg
                                    trd1 = 1
                                Else 'sinon
                                    ' A mismatched second neighbour undoes the snap completely:
                                    ' the position goes back to triangle12_2, Enabled is restored,
                                    ' and the handler leaves with trg1 still 1 but with no form
                                    ' and no count.
                                    triangle12_3.Top = triangle12_2.Top 'triangle_3 sur le socle
                                    triangle12_3.Left = triangle12_2.Left
                                    triangle12_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'triangle du haut
        If trg1 = 1 Then
            ' Third neighbour: a placed piece directly below, 53 pixels lower at the same Left.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CType(f, String) + "_" + CType(g, String)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                            ' The candidate's "h" side is the one facing the piece in this
                            ' arrangement.
                            couleur1 = ("coul" + Mid(triangle3, 9, 12) + "h")
                            couleur_triangle()
                            ' Example: a piece at Top 200, Left 130 matches a candidate at Top
                            ' 253, Left 130.
                            If triangle12_3.Top + 53 = ctrl3.Top And triangle12_3.Left = ctrl3.Left Then 'tester si les triangles sont collés
                                ' Accepted values here are 3 or 4.
                                If couleur = 3 Or couleur = 4 Then 'Tester si couleur 3 ou 4, un chiffre apparait
                                    chiffre = ("coul") + Mid(triangle3, 9, 12) + ("h")
                                    chiffrage()
                                    ' Becomes the first operand of the third row, paired with
                                    ' chiffre1b.
                                    chiffre4h = chiffreh
                                    trh1 = 1
                                Else 'sinon
                                    ' Same full undo as for a mismatched right-hand neighbour.
                                    triangle12_3.Top = triangle12_2.Top 'triangle_3 sur le socle
                                    triangle12_3.Left = triangle12_2.Left
                                    triangle12_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'Si rien n'est collé au triangle_3 du milieu, remettre les triangle actifs
        For h = 1 To 61 Step 1
            ' Odd suffixes 1, 3 and 5 are checked here, which the snap searches above never build.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CType(h, String) + "_" + CType(i, String)
                For Each ctrl4 In Panel1.Controls
                    ' This check runs whether or not a snap happened, so it also applies to a
                    ' piece that was merely dropped.
                    If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                        ' A disabled odd-suffix control at exactly the same Top and Left means the
                        ' spot is already taken, so the piece is sent back before any form is
                        ' built, even after a successful snap. The name test is needed because h =
                        ' 12 with i = 3 builds "triangle12_3" itself, which after a snap is
                        ' disabled and always shares its own position.
                        If triangle12_3.Top = ctrl4.Top And triangle12_3.Left = ctrl4.Left And ctrl4.Name <> "triangle12_3" Then
                            triangle12_3.Enabled = True
                            triangle12_3.Top = triangle12_2.Top 'triangle_3 sur le socle
                            triangle12_3.Left = triangle12_2.Left
                            triangle12_3.Enabled = True
                            Exit Sub
                        End If
                    End If
                Next
            Next
        Next

        'déterminer quel calcul proposer. Triangle testé à gauche : trd1=3ème chiffre, trh1=5ème chiffre
        'si poussé à gauche 1ère fois, utiliser calculseul
        If trg1 = 1 Then
            ' A new calculseul form is created for each accepted drop and shown non-modally; Show
            ' returns at once, so its labels are filled below while it is already visible.
            Dim oper_choix As New calculseul
            oper_choix.Show()

            ' operation picks the sign for every row: 1 adds, 2 subtracts, 3 multiplies, 4
            ' divides. Any other value leaves the row's operands and sign untouched here.
            If operation = 1 Then 'définir le signe entre les 2 chiffres testés, plus grand, plus petit, inchangé...
                ' For addition the neighbour's number comes first: chiffre2d = 4 with chiffre1g =
                ' 9 shows 4 + 9.
                oper_choix.chiffre1.Text = chiffre2d
                oper_choix.chiffre2.Text = chiffre1g
                oper_choix.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is placed first, so chiffre2d = 4 with
                ' chiffre1g = 9 shows 9 - 4 and the difference is not negative; equal values take
                ' the Else branch with the same result.
                If chiffre2d > chiffre1g Then
                    oper_choix.chiffre1.Text = chiffre2d
                    oper_choix.chiffre2.Text = chiffre1g
                Else
                    oper_choix.chiffre1.Text = chiffre1g
                    oper_choix.chiffre2.Text = chiffre2d
                End If
                oper_choix.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2, choosing the operand order at random; Randomize reseeds the generator
                ' first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    oper_choix.chiffre1.Text = chiffre2d
                    oper_choix.chiffre2.Text = chiffre1g
                Else
                    oper_choix.chiffre1.Text = chiffre1g
                    oper_choix.chiffre2.Text = chiffre2d
                End If
                oper_choix.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, so 8 and 2 appear as 8 : 2; whether
                ' the quotient is whole is not checked here.
                If chiffre2d > chiffre1g Then
                    oper_choix.chiffre1.Text = chiffre2d
                    oper_choix.chiffre2.Text = chiffre1g
                Else
                    oper_choix.chiffre1.Text = chiffre1g
                    oper_choix.chiffre2.Text = chiffre2d
                End If
                oper_choix.signe1.Text = ":"
            End If

            ' The second row is filled only when a right-hand neighbour was accepted, pairing its
            ' left-side number with chiffre1d under the same rules as the first row.
            If trd1 = 1 Then 'récupérer les chiffres du côté concerné(3ème chiffre, 4)
                If operation = 1 Then
                    oper_choix.chiffre3.Text = chiffre3g
                    oper_choix.chiffre4.Text = chiffre1d
                    oper_choix.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Same larger-first rule: chiffre3g = 2 with chiffre1d = 1 shows 2 - 1.
                    If chiffre3g > chiffre1d Then
                        oper_choix.chiffre3.Text = chiffre3g
                        oper_choix.chiffre4.Text = chiffre1d
                    Else
                        oper_choix.chiffre3.Text = chiffre1d
                        oper_choix.chiffre4.Text = chiffre3g
                    End If
                    oper_choix.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication row draws its own random order, independently of the
                    ' first row.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        oper_choix.chiffre3.Text = chiffre3g
                        oper_choix.chiffre4.Text = chiffre1d
                    Else
                        oper_choix.chiffre3.Text = chiffre1d
                        oper_choix.chiffre4.Text = chiffre3g
                    End If
                    oper_choix.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        oper_choix.chiffre3.Text = chiffre3g
                        oper_choix.chiffre4.Text = chiffre1d
                    Else
                        oper_choix.chiffre3.Text = chiffre1d
                        oper_choix.chiffre4.Text = chiffre3g
                    End If
                    oper_choix.signe2.Text = ":"
                End If
            End If

            ' The third row uses the neighbour below, chiffre4h, against this piece's chiffre1b.
            If trh1 = 1 Then 'récupérer les chiffres du côté concerné (5ème chiffre, 6)
                If operation = 1 Then
                    oper_choix.chiffre5.Text = chiffre4h
                    oper_choix.chiffre6.Text = chiffre1b
                    oper_choix.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        oper_choix.chiffre5.Text = chiffre4h
                        oper_choix.chiffre6.Text = chiffre1b
                    Else
                        oper_choix.chiffre5.Text = chiffre1b
                        oper_choix.chiffre6.Text = chiffre4h
                    End If
                    oper_choix.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        oper_choix.chiffre5.Text = chiffre4h
                        oper_choix.chiffre6.Text = chiffre1b
                    Else
                        oper_choix.chiffre5.Text = chiffre1b
                        oper_choix.chiffre6.Text = chiffre4h
                    End If
                    oper_choix.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        oper_choix.chiffre5.Text = chiffre4h
                        oper_choix.chiffre6.Text = chiffre1b
                    Else
                        oper_choix.chiffre5.Text = chiffre1b
                        oper_choix.chiffre6.Text = chiffre4h
                    End If
                    oper_choix.signe3.Text = ":"
                End If
            End If


            ' A row without a neighbour shows "/" in its operands and result and has its result
            ' box disabled, so only rows with a partner can be answered.
            If trd1 = 0 Then 'si il n'y a rien à droite, pas visible ni accessible
                oper_choix.chiffre3.Text = "/"
                oper_choix.chiffre4.Text = "/"
                oper_choix.resultat2.Text = "/"
                oper_choix.resultat2.Enabled = False
            End If

            If trh1 = 0 Then 'si il n'y a rien en bas, pas visible ni accessible
                oper_choix.chiffre5.Text = "/"
                oper_choix.chiffre6.Text = "/"
                oper_choix.resultat3.Text = "/"
                oper_choix.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are missing; with at least one
            ' extra row it stays usable.
            If trd1 = 0 And trh1 = 0 Then 'si il n'y a rien, pas visible ni accessible
                oper_choix.total.Text = "/"
                oper_choix.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the operand labels of each filled row get nombrechiffre
            ' followed by " x", so 3 gives "3 x"; rows 1 and 2 always receive it, the others only
            ' for neighbours that were found.
            If chiffremultiple = 1 Then
                oper_choix.m1.Text = CType(nombrechiffre, String) + " x"
                oper_choix.m2.Text = CType(nombrechiffre, String) + " x"
                If trd1 = 1 Then
                    oper_choix.m3.Text = CType(nombrechiffre, String) + " x"
                    oper_choix.m4.Text = CType(nombrechiffre, String) + " x"
                End If
                If trh1 = 1 Then
                    oper_choix.m5.Text = CType(nombrechiffre, String) + " x"
                    oper_choix.m6.Text = CType(nombrechiffre, String) + " x"
                End If
            End If
        End If

        'triangle de droite
        If trg1 = 0 Then 'si triangle de droite non poussé 1ère fois, parcourir tous les triangles
            ' Second primary search, entered only when the first one did not snap: the piece is
            ' looked for 30 pixels to the left of a placed candidate.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CType(a, String) + "_" + CType(b, String)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' In this arrangement the candidate's left side faces the piece, so
                            ' "...g" is read.
                            couleur1 = ("coul") + Mid(triangle, 9, 12) + ("g")
                            couleur_triangle()
                            ' The window is plus or minus 10 around the point 30 pixels left of
                            ' the candidate. Example: candidate at Left 200, Top 100 and piece at
                            ' Left 175, Top 104 gives 175 - 170 = 5 and 4, so the piece snaps to
                            ' Left 170, Top 100.
                            If triangle12_3.Top - ctrl.Top <= 10 And triangle12_3.Top - ctrl.Top >= -10 And (triangle12_3.Left - (ctrl.Left - 30)) <= 10 And (triangle12_3.Left - (ctrl.Left - 30)) >= -10 Then
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = ("coul") + Mid(triangle, 9, 12) + ("g")
                                    chiffrage()
                                    chiffre2g = chiffreg
                                    triangle12_3.Top = ctrl.Top
                                    triangle12_3.Left = ctrl.Left - 30
                                    triangle12_3.Enabled = False
                                    trg2 = 1 'triangle poussé à droite 1ère fois (donc au moins quelque chose a été modifié entre chaque triangle_3 (du milieu) et son socle)
                                    ' gauche is set only in this branch and is not reset anywhere
                                    ' in this handler, so it keeps its value from any earlier
                                    ' drop.
                                    gauche = 1
                                Else
                                    triangle12_3.Top = triangle12_2.Top 'triangle_3 sur le socle
                                    triangle12_3.Left = triangle12_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The follow-ups mirror the first path with the sides swapped: the extra sideways row
            ' comes from a piece 30 pixels to the left.
            If trg2 = 1 Then
                'tester avec triangle de droite
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CType(c, String) + "_" + CType(d, String)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                                couleur1 = ("coul") + Mid(triangle2, 9, 12) + ("d")
                                couleur_triangle()
                                ' Exact match: a piece at Left 170 pairs only with a candidate at
                                ' Left 140 on the same Top.
                                If (triangle12_3.Left - 30) = ctrl2.Left And triangle12_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul") + Mid(triangle2, 9, 12) + ("d")
                                        chiffrage()
                                        ' Stored in chiffre3d and paired with chiffre1g in the
                                        ' second row.
                                        chiffre3d = chiffred
                                        trd2 = 1
                                    Else
                                        triangle12_3.Top = triangle12_2.Top 'triangle_3 sur le socle
                                        triangle12_3.Left = triangle12_2.Left
                                        triangle12_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The neighbour below is checked exactly as in the first path and fills the same
            ' chiffre4h.
            If trg2 = 1 Then
                'tester avec le triangle du haut
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CType(f, String) + "_" + CType(g, String)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                                couleur1 = ("coul") + Mid(triangle3, 9, 12) + ("h")
                                couleur_triangle()
                                If (triangle12_3.Top + 53) = ctrl3.Top And triangle12_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul") + Mid(triangle3, 9, 12) + ("h")
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh2 = 1
                                    Else
                                        triangle12_3.Top = triangle12_2.Top 'triangle_3 sur le socle
                                        triangle12_3.Left = triangle12_2.Left
                                        triangle12_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'Tester triangle 4 "proches" du triangle_3 du centre et l'activer s'il faut (condition pour ne pas l'activer erronément = le triangle 4 est un triangle qui cache un triangle_3 du centre désactivé )
            For h = 1 To 61 Step 1
                ' The occupancy check runs again here because this path may have moved the piece
                ' to a new position.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CType(h, String) + "_" + CType(i, String)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                            If triangle12_3.Top = ctrl4.Top And triangle12_3.Left = ctrl4.Left And ctrl4.Name <> "triangle12_3" Then
                                triangle12_3.Enabled = True
                                triangle12_3.Top = triangle12_2.Top 'triangle_3 sur le socle
                                triangle12_3.Left = triangle12_2.Left
                                triangle12_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    Next
                Next
            Next

            'déterminer quel calcul proposer. Triangle testé à droite : trd2=3ème chiffre, trh2=5ème chiffre
            If trg2 = 1 Then
                ' In this path the first row pairs the right-hand neighbour's chiffre2g with
                ' chiffre1d.
                Dim oper_choix As New calculseul
                oper_choix.Show()

                If operation = 1 Then
                    oper_choix.chiffre1.Text = chiffre2g 'chiffre1=1 chiffre2=2
                    oper_choix.chiffre2.Text = chiffre1d
                    oper_choix.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        oper_choix.chiffre1.Text = chiffre2g
                        oper_choix.chiffre2.Text = chiffre1d
                    Else
                        oper_choix.chiffre1.Text = chiffre1d
                        oper_choix.chiffre2.Text = chiffre2g
                    End If
                    oper_choix.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order for multiplication, as in the first path.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        oper_choix.chiffre1.Text = chiffre2g
                        oper_choix.chiffre2.Text = chiffre1d
                    Else
                        oper_choix.chiffre1.Text = chiffre1d
                        oper_choix.chiffre2.Text = chiffre2g
                    End If
                    oper_choix.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        oper_choix.chiffre1.Text = chiffre2g
                        oper_choix.chiffre2.Text = chiffre1d
                    Else
                        oper_choix.chiffre1.Text = chiffre1d
                        oper_choix.chiffre2.Text = chiffre2g
                    End If
                    oper_choix.signe1.Text = ":"
                End If

                ' The second row comes from the left-hand neighbour, pairing chiffre3d with
                ' chiffre1g.
                If trd2 = 1 Then 'récupérer les chiffres du côté concerné(3ème chiffre, 4)
                    If operation = 1 Then
                        oper_choix.chiffre3.Text = chiffre3d
                        oper_choix.chiffre4.Text = chiffre1g
                        oper_choix.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            oper_choix.chiffre3.Text = chiffre3d
                            oper_choix.chiffre4.Text = chiffre1g
                        Else
                            oper_choix.chiffre3.Text = chiffre1g
                            oper_choix.chiffre4.Text = chiffre3d
                        End If
                        oper_choix.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            oper_choix.chiffre3.Text = chiffre3d
                            oper_choix.chiffre4.Text = chiffre1g
                        Else
                            oper_choix.chiffre3.Text = chiffre1g
                            oper_choix.chiffre4.Text = chiffre3d
                        End If
                        oper_choix.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            oper_choix.chiffre3.Text = chiffre3d
                            oper_choix.chiffre4.Text = chiffre1g
                        Else
                            oper_choix.chiffre3.Text = chiffre1g
                            oper_choix.chiffre4.Text = chiffre3d
                        End If
                        oper_choix.signe2.Text = ":"
                    End If
                End If

                ' The third row comes from the neighbour below, as in the first path.
                If trh2 = 1 Then 'récupérer les chiffres du côté concerné (5ème chiffre, 6)
                    If operation = 1 Then
                        oper_choix.chiffre5.Text = chiffre4h
                        oper_choix.chiffre6.Text = chiffre1b
                        oper_choix.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            oper_choix.chiffre5.Text = chiffre4h
                            oper_choix.chiffre6.Text = chiffre1b
                        Else
                            oper_choix.chiffre5.Text = chiffre1b
                            oper_choix.chiffre6.Text = chiffre4h
                        End If
                        oper_choix.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            oper_choix.chiffre5.Text = chiffre4h
                            oper_choix.chiffre6.Text = chiffre1b
                        Else
                            oper_choix.chiffre5.Text = chiffre1b
                            oper_choix.chiffre6.Text = chiffre4h
                        End If
                        oper_choix.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            oper_choix.chiffre5.Text = chiffre4h
                            oper_choix.chiffre6.Text = chiffre1b
                        Else
                            oper_choix.chiffre5.Text = chiffre1b
                            oper_choix.chiffre6.Text = chiffre4h
                        End If
                        oper_choix.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked and disabled by the same rules as in the first path.
                If trd2 = 0 Then 'si il n'y a rien à gauche, pas visible ni accessible
                    oper_choix.chiffre3.Text = "/"
                    oper_choix.chiffre4.Text = "/"
                    oper_choix.resultat2.Text = "/"
                    oper_choix.resultat2.Enabled = False
                End If

                If trh2 = 0 Then 'si il n'y a rien en bas, pas visible ni accessible
                    oper_choix.chiffre5.Text = "/"
                    oper_choix.chiffre6.Text = "/"
                    oper_choix.resultat3.Text = "/"
                    oper_choix.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then 'si il n'y a rien, pas visible ni accessible
                    oper_choix.total.Text = "/"
                    oper_choix.total.Enabled = False
                End If

                ' Multiplier prefixes are written only for the rows that exist.
                If chiffremultiple = 1 Then
                    oper_choix.m1.Text = CType(nombrechiffre, String) + " x"
                    oper_choix.m2.Text = CType(nombrechiffre, String) + " x"
                    If trd2 = 1 Then
                        oper_choix.m3.Text = CType(nombrechiffre, String) + " x"
                        oper_choix.m4.Text = CType(nombrechiffre, String) + " x"
                    End If
                    If trh2 = 1 Then
                        oper_choix.m5.Text = CType(nombrechiffre, String) + " x"
                        oper_choix.m6.Text = CType(nombrechiffre, String) + " x"
                    End If
                End If
            End If

        End If

        'si trg1=0 et trg2=0 = triangle du haut
        If trg1 = 0 And trg2 = 0 Then
            ' Third primary search, only when neither sideways search snapped: the piece is looked
            ' for 53 pixels above a placed candidate, at about the same Left.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CType(a, String) + "_" + CType(b, String)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' In this arrangement the candidate's "h" side faces the piece.
                            couleur1 = ("coul") + Mid(triangle, 9, 12) + ("h")
                            couleur_triangle()
                            ' Adding 53 shifts the target upward. Example: candidate at Top 300,
                            ' Left 120 and piece dropped at Top 250, Left 126 gives 250 - 300 + 53
                            ' = 3 and 6, so the piece snaps to Top 247, Left 120.
                            If (triangle12_3.Top - ctrl.Top) + 53 <= 10 And (triangle12_3.Top - ctrl.Top) + 53 >= -10 And (triangle12_3.Left - ctrl.Left) <= 10 And (triangle12_3.Left - ctrl.Left) >= -10 Then
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = ("coul") + Mid(triangle, 9, 12) + ("h")
                                    chiffrage()
                                    chiffre2h = chiffreh
                                    ' Top is set 53 pixels above the candidate, the same vertical
                                    ' spacing the other paths use for a neighbour below.
                                    triangle12_3.Top = ctrl.Top - 53
                                    triangle12_3.Left = ctrl.Left
                                    triangle12_3.Enabled = False
                                    trg3 = 1 'triangle poussé en haut 1ère fois (donc au moins quelque chose a été modifié entre chaque triangle_3 (du milieu) et son socle)
                                Else
                                    triangle12_3.Top = triangle12_2.Top 'triangle_3 sur le socle
                                    triangle12_3.Left = triangle12_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a vertical snap, sideways neighbours are looked for at an exact distance of 30
            ' pixels.
            If trg3 = 1 Then
                'tester avec le triangle de droite
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CType(c, String) + "_" + CType(d, String)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                                couleur1 = ("coul") + Mid(triangle2, 9, 12) + ("d")
                                couleur_triangle()
                                If (triangle12_3.Left - 30) = ctrl2.Left And triangle12_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul") + Mid(triangle2, 9, 12) + ("d")
                                        chiffrage()
                                        ' A match on the left fills chiffre3d and sets trd3.
                                        chiffre3d = chiffred
                                        trd3 = 1
                                    Else
                                        triangle12_3.Top = triangle12_2.Top 'triangle_3 sur le socle
                                        triangle12_3.Left = triangle12_2.Left
                                        triangle12_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' A piece 30 pixels to the right is read on its left side ("...g") and stores
            ' chiffre3g.
            If trg3 = 1 Then
                'tester avec le triangle de gauche
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CType(f, String) + "_" + CType(g, String)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                                couleur1 = ("coul") + Mid(triangle3, 9, 12) + ("g")
                                couleur_triangle()
                                If (triangle12_3.Left + 30) = ctrl3.Left And triangle12_3.Top = ctrl3.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul") + Mid(triangle3, 9, 12) + ("g")
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd3 = 1
                                    Else
                                        triangle12_3.Top = triangle12_2.Top 'triangle_3 sur le socle
                                        triangle12_3.Left = triangle12_2.Left
                                        triangle12_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            'Tester triangle 4 "proches" du triangle_3 du centre et l'activer s'il faut (condition pour ne pas l'activer erronément = le triangle 4 est un triangle qui cache un triangle_3 du centre désactivé )
            For h = 1 To 61 Step 1
                ' The occupancy check is repeated for the position reached in this path.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CType(h, String) + "_" + CType(i, String)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                            If triangle12_3.Top = ctrl4.Top And triangle12_3.Left = ctrl4.Left And ctrl4.Name <> "triangle12_3" Then
                                triangle12_3.Enabled = True
                                triangle12_3.Top = triangle12_2.Top 'triangle_3 sur le socle
                                triangle12_3.Left = triangle12_2.Left
                                triangle12_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    Next
                Next
            Next

            'déterminer quel calcul proposer. Triangle testé à droite : trd3=3ème chiffre, trh3=5ème chiffre
            If trg3 = 1 Then
                ' The first row pairs the lower neighbour's chiffre2h with chiffre1b.
                Dim oper_choix As New calculseul
                oper_choix.Show()

                If operation = 1 Then
                    oper_choix.chiffre1.Text = chiffre2h 'chiffre1=1 chiffre2=2
                    oper_choix.chiffre2.Text = chiffre1b
                    oper_choix.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        oper_choix.chiffre1.Text = chiffre2h
                        oper_choix.chiffre2.Text = chiffre1b
                    Else
                        oper_choix.chiffre1.Text = chiffre1b
                        oper_choix.chiffre2.Text = chiffre2h
                    End If
                    oper_choix.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        oper_choix.chiffre1.Text = chiffre2h
                        oper_choix.chiffre2.Text = chiffre1b
                    Else
                        oper_choix.chiffre1.Text = chiffre1b
                        oper_choix.chiffre2.Text = chiffre2h
                    End If
                    oper_choix.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        oper_choix.chiffre1.Text = chiffre2h
                        oper_choix.chiffre2.Text = chiffre1b
                    Else
                        oper_choix.chiffre1.Text = chiffre1b
                        oper_choix.chiffre2.Text = chiffre2h
                    End If
                    oper_choix.signe1.Text = ":"
                End If

                ' The second row is filled when trd3 was set by either sideways follow-up.
                If trd3 = 1 Then 'récupérer les chiffres du côté concerné(3ème chiffre, 4)
                    If operation = 1 Then
                        oper_choix.chiffre3.Text = chiffre3d
                        oper_choix.chiffre4.Text = chiffre1g
                        oper_choix.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            oper_choix.chiffre3.Text = chiffre3d
                            oper_choix.chiffre4.Text = chiffre1g
                        Else
                            oper_choix.chiffre3.Text = chiffre1g
                            oper_choix.chiffre4.Text = chiffre3d
                        End If
                        oper_choix.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            oper_choix.chiffre3.Text = chiffre3d
                            oper_choix.chiffre4.Text = chiffre1g
                        Else
                            oper_choix.chiffre3.Text = chiffre1g
                            oper_choix.chiffre4.Text = chiffre3d
                        End If
                        oper_choix.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            oper_choix.chiffre3.Text = chiffre3d
                            oper_choix.chiffre4.Text = chiffre1g
                        Else
                            oper_choix.chiffre3.Text = chiffre1g
                            oper_choix.chiffre4.Text = chiffre3d
                        End If
                        oper_choix.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then 'récupérer les chiffres du côté concerné (5ème chiffre, 6)
                    If operation = 1 Then
                        oper_choix.chiffre5.Text = chiffre4h
                        oper_choix.chiffre6.Text = chiffre1b
                        oper_choix.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            oper_choix.chiffre5.Text = chiffre4h
                            oper_choix.chiffre6.Text = chiffre1b
                        Else
                            oper_choix.chiffre5.Text = chiffre1b
                            oper_choix.chiffre6.Text = chiffre4h
                        End If
                        oper_choix.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            oper_choix.chiffre5.Text = chiffre4h
                            oper_choix.chiffre6.Text = chiffre1b
                        Else
                            oper_choix.chiffre5.Text = chiffre1b
                            oper_choix.chiffre6.Text = chiffre4h
                        End If
                        oper_choix.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            oper_choix.chiffre5.Text = chiffre4h
                            oper_choix.chiffre6.Text = chiffre1b
                        Else
                            oper_choix.chiffre5.Text = chiffre1b
                            oper_choix.chiffre6.Text = chiffre4h
                        End If
                        oper_choix.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked and disabled by the same rules as before.
                If trd3 = 0 Then 'si il n'y a rien à gauche, pas visible ni accessible
                    oper_choix.chiffre3.Text = "/"
                    oper_choix.chiffre4.Text = "/"
                    oper_choix.resultat2.Text = "/"
                    oper_choix.resultat2.Enabled = False
                End If

                If trh3 = 0 Then 'si il n'y a rien en bas, pas visible ni accessible
                    oper_choix.chiffre5.Text = "/"
                    oper_choix.chiffre6.Text = "/"
                    oper_choix.resultat3.Text = "/"
                    oper_choix.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then 'si il n'y a rien, pas visible ni accessible
                    oper_choix.total.Text = "/"
                    oper_choix.total.Enabled = False
                End If

                ' Multiplier prefixes are written only for the rows that exist.
                If chiffremultiple = 1 Then
                    oper_choix.m1.Text = CType(nombrechiffre, String) + " x"
                    oper_choix.m2.Text = CType(nombrechiffre, String) + " x"
                    If trd3 = 1 Then
                        oper_choix.m3.Text = CType(nombrechiffre, String) + " x"
                        oper_choix.m4.Text = CType(nombrechiffre, String) + " x"
                    End If
                    If trh3 = 1 Then
                        oper_choix.m5.Text = CType(nombrechiffre, String) + " x"
                        oper_choix.m6.Text = CType(nombrechiffre, String) + " x"
                    End If
                End If
            End If
        End If

        ' The counter rises once per accepted drop; every rejection has already left through Exit
        ' Sub, so reaching this point with a flag set means a form was shown.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CType(compteurtriangle, String)
        End If

        ' No primary search snapped, so the piece goes back to triangle12_2's coordinates; its
        ' Enabled state is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle12_3.Top = triangle12_2.Top 'triangle_3 sur le socle
            triangle12_3.Left = triangle12_2.Left
        End If

    End Sub
End Class
