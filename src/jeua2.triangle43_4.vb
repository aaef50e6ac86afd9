' Handles the release of the draggable triangle piece triangle43_4 on the jeua2 form: it tries to
' snap the piece against triangles already placed on Panel1, checks colour compatibility, and
' shows a calculseul window with one to three arithmetic rows. A right-click only swaps this piece
' for triangle43_5. Otherwise up to three passes run in order. The first tries the piece to the
' right of a placed piece, the second to its left, and the third below it, and each later pass
' runs only if the earlier ones failed to snap. Each pass then looks for further touching
' neighbours, rejects a drop that lands exactly on a placed even-indexed piece, and fills the rows
' from the side values of the touching pairs. The work runs through shared form fields:
' couleur1/couleur around couleur_triangle, chiffre/chiffreg/chiffred/chiffreb around chiffrage,
' and the trg/trd/trh flags, operation, chiffremultiple and compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    'DEBUT METTRE MOUSEUP DANS CHAQUE DECOMPOSITION
    Private Sub triangle43_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_4.MouseUpEvent
        ' A release with the middle button falls through to the placement checks below without
        ' clearing _mouseDown, because that field is cleared only for the left button.
        If e.button = vbRightButton Then
            ' Only the visibility of the two pieces changes here. None of the checks below run after
            ' this swap.
            triangle43_4.Visible = False
            triangle43_5.Visible = True
            ' Bringing the newly shown piece to the front keeps it drawn above any overlapping
            ' controls on the panel.
            triangle43_5.BringToFront()
            Exit Sub
        End If
        If e.button = vbLeftButton Then
            ' Clearing the shared pressed flag here ends the drag state before any placement logic
            ' runs, so the early Exit Sub paths below leave it cleared too.
            _mouseDown = False
        End If

        'INITIALISATION DES TRIANGLES

        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own side values (left 4, right 3, top 3). Each one becomes the
        ' operand paired with the value read from the touching side of a neighbour, e.g. chiffre1g
        ' meets the right side of a piece on its left.
        chiffre1g = 4
        chiffre1d = 3
        chiffre1h = 3

        'RECHERCHE TRIANGLE DROIT SEUL MAIS QUI PEUT FORMER AVEC UNE PAIRE UNE DECOMPOSITION
        For a = 1 To 61
            ' First pass: the piece is tried just right of a placed piece. Only odd-indexed names
            ' (_1, _3, _5) are built, 61 × 3 = 183 names, and each name is matched by scanning
            ' every control in Panel1. Even-indexed names are handled by the overlap check further
            ' down.
            For b = 1 To 5 Step 2
                ' For a = 12, b = 3 this builds "triangle12_3". A name with no matching control
                ' simply never satisfies the test inside the scan.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A disabled control is treated as a piece already placed, which matches
                        ' how this handler disables triangle43_4 once it snaps. The height guard
                        ' demands the piece be dropped above the base: with socle1.Top = 500 and
                        ' triangle1_1.Height = 53, Top must be below 447.
                        If ctrl.Enabled = False And triangle43_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 skips the eight letters of "triangle", and a
                            ' length of 12 takes the whole remaining suffix. "triangle12_3"
                            ' therefore gives "coul12_3d", naming the right ("d") side of that
                            ' neighbour.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set just before this call and couleur is tested just
                            ' after it, so the colour lookup is exchanged through these shared
                            ' fields and couleur1 must be assigned first every time.
                            couleur_triangle()

                            ' This is a ±10 pixel tolerance around the spot 30 pixels right of the
                            ' neighbour. With the neighbour at Left 100, Top 200 and the piece at
                            ' Left 135, Top 205: 135 − 130 = 5 and 205 − 200 = 5, so both fall
                            ' within range and the piece snaps.
                            If triangle43_4.Top - ctrl.Top <= 10 And triangle43_4.Top - ctrl.Top >= -10 And triangle43_4.Left - (ctrl.Left + 30) <= 10 And triangle43_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Against a neighbour's right side only colour codes 2 or 4 are
                                ' accepted. Any other code sends the piece back and stops the
                                ' handler.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' Same shared-field pattern as the colour lookup: chiffre
                                    ' names the side and chiffred is read back as that side's
                                    ' value, kept in chiffre2d for the first calcul row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle43_4.Top = ctrl.Top
                                    ' Snapping to exact coordinates matters because the later
                                    ' neighbour searches compare positions with strict equality,
                                    ' not with the tolerance.
                                    triangle43_4.Left = ctrl.Left + 30

                                    ' Disabling marks the piece as placed. Later the piece is
                                    ' re-enabled by every failure path that runs after this point.
                                    triangle43_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a wrong colour the piece returns to triangle43_1's Top
                                    ' and Left and the handler ends with no calcul window and no
                                    ' counter change.
                                    triangle43_4.Top = triangle43_1.Top
                                    triangle43_4.Left = triangle43_1.Left
                                    Exit Sub
                                    ' si mauvaise couleur
                                End If

                            End If
                        End If

                    End If
                Next
            Next

        Next
        ' RECHERCHE TRIANGLE GAUCHE SEUL MAIS QUI PEUT FORMER AVEC UNE PAIRE UNE DECOMPOSITION
        If trg1 = 1 Then
            ' A second neighbour is searched only after a snap. With the piece now at exact
            ' coordinates, equality is enough.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' The neighbour must sit exactly 30 pixels to the right at the
                                ' same Top. With the piece at Left 130, that neighbour is at Left
                                ' 160.
                                If triangle43_4.Left + 30 = ctrl2.Left And triangle43_4.Top = ctrl2.Top Then

                                    ' A neighbour's left ("g") side accepts any of the four colour
                                    ' codes 1 to 4.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's left value pairs with this piece's right
                                        ' value (chiffre1d) in calcul row 2.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' Because the piece was disabled when it snapped, this
                                        ' failure must re-enable it. trg1 stays 1, but Exit Sub
                                        ' skips the calcul window and the counter.
                                        triangle43_4.Top = triangle43_1.Top
                                        triangle43_4.Left = triangle43_1.Left
                                        triangle43_4.Enabled = True
                                        Exit Sub
                                        ' si mauvaise couleur
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next

            Next
        End If
        'RECHERCHE TRIANGLE HAUT SEUL MAIS QUI PEUT FORMER AVEC UNE PAIRE UNE DECOMPOSITION
        If trg1 = 1 Then
            ' Third neighbour: a piece directly above. One row of triangles is 53 pixels tall, so
            ' with the piece at Top 200 the neighbour must be at Top 147 with the same Left.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle43_4.Top - 53 = ctrl3.Top And triangle43_4.Left = ctrl3.Left Then

                                    ' A neighbour's bottom ("b") side accepts colour codes 1 or 4
                                    ' only.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' The value of the bottom side above pairs with this
                                        ' piece's top value (chiffre1h) in calcul row 3.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle43_4.Top = triangle43_1.Top
                                        triangle43_4.Left = triangle43_1.Left
                                        triangle43_4.Enabled = True
                                        Exit Sub
                                        ' si mauvaise couleur
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next

            Next
        End If

        ' RECHERCHE TRIANGLE DOUBLE
        For h = 1 To 61
            ' This overlap check covers the even-indexed names (_2, _4, _6). If a placed even
            ' piece has exactly the same Top and Left, the drop is undone. It runs whether or not
            ' the first pass snapped, and before any calcul window appears.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' si côté triangle adjacent car mis en disponible
                            If triangle43_4.Top = ctrl4.Top And triangle43_4.Left = ctrl4.Left And ctrl4.Name <> "triangle43_4" Then
                                triangle43_4.Enabled = True
                                triangle43_4.Top = triangle43_1.Top   'on revient à sa position initiale
                                triangle43_4.Left = triangle43_1.Left
                                triangle43_4.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next

            Next
        Next
        ' MISE EN PLACE DES DECALQUES CALCUL/////////////////////////////////////////
        If trg1 = 1 Then
            ' One calculseul window opens per successful first-pass drop. It is shown first and
            ' its labels are filled afterwards.
            Dim calcul As New calculseul
            calcul.Show()
            ' operation picks the sign and operand order for every row. A value outside 1 to 4
            ' leaves the row's labels untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. With chiffre2d = 2 and chiffre1g =
                ' 4, 2 > 4 is false, so the row reads 4 - 2.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' The random generator is reseeded before each draw used for multiplication order.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int yields 1 or
                ' 2. The two operand orders are equally likely.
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
                ' Division also puts the larger operand first. With 3 and 4 the row reads 4 : 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour was found. It pairs that
            ' neighbour's left value with this piece's right value.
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

            ' Row 3 is filled only when the neighbour above was found. It pairs its bottom value
            ' with this piece's top value.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"
                End If

            End If
            'decalque de resultat vide
            If trd1 = 0 Then
                ' A row with no neighbour is filled with "/" and its result box is disabled, so
                ' only real pairs can be answered.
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
            If trd1 = 0 And trh1 = 0 Then
                ' With just row 1 active, the total box is blanked and disabled as well.
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each active row's operands get the prefix
                ' nombrechiffre followed by " x". Inactive rows keep their "/" text without a
                ' prefix.
                calcul.m1.Text = nombrechiffre & " " & "x"
                calcul.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " " & "x"
                    calcul.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " " & "x"
                    calcul.m6.Text = nombrechiffre & " " & "x"
                End If
            End If

        End If

        '///////////////////////////SI TRIANGLE GAUCHE IMPOSSIBLE PASSE AU DROIT POUR DECOMPOSITION/////////////////////////

        If trg1 = 0 Then

            '////////////////////////////////////

            For a = 1 To 61
                ' Second pass, reached only when the first pass did not snap: the piece is tried
                ' just left of a placed piece.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle43_4.Top < socle1.Top - triangle1_1.Height Then

                                ' The neighbour now touches with its left ("g") side, e.g.
                                ' "triangle7_1" gives "coul7_1g".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 pixels left of the neighbour, with the
                                ' same ±10 tolerance. A neighbour at Left 100 gives a target of
                                ' 70, so a piece at Left 62 (difference −8) snaps.
                                If triangle43_4.Top - ctrl.Top <= 10 And triangle43_4.Top - ctrl.Top >= -10 And triangle43_4.Left - (ctrl.Left - 30) <= 10 And triangle43_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A left side accepts colour codes 1 to 4. The value read
                                    ' pairs with this piece's right value (chiffre1d) in row 1.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle43_4.Top = ctrl.Top
                                        ' The piece snaps exactly 30 pixels left of the neighbour
                                        ' so the equality tests that follow can match.
                                        triangle43_4.Left = ctrl.Left - 30
                                        triangle43_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path. It is a shared field
                                        ' and is not reset at the top of the handler.
                                        gauche = 1 '///////////////////////////////POUR VOIR SI TRIANGLE DONT COULEUR(trg1)
                                    Else
                                        triangle43_4.Top = triangle43_1.Top
                                        triangle43_4.Left = triangle43_1.Left
                                        ' Failure here returns the piece to triangle43_1's spot
                                        ' without re-enabling it, and nothing is shown.
                                        Exit Sub
                                        ' si mauvaise couleur
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next

            Next

            ' RECHERCHE EN PASSANT PAR LES GAUCHES AU LIEU DES DROITS
            ' RECHERCHE TRIANGLE DROIT SEUL MAIS QUI PEUT FORMER AVEC UNE PAIRE UNE DECOMPOSITION

            If trg2 = 1 Then
                ' A second neighbour further left is searched only after the second pass has
                ' snapped the piece.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The neighbour must sit exactly 30 pixels left of the piece's
                                    ' new position at the same Top.
                                    If triangle43_4.Left - 30 = ctrl2.Left And triangle43_4.Top = ctrl2.Top Then
                                        ' A right ("d") side accepts codes 2 or 4 only. Its value
                                        ' pairs with this piece's left value (chiffre1g) in row 2.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle43_4.Top = triangle43_1.Top
                                            triangle43_4.Left = triangle43_1.Left
                                            triangle43_4.Enabled = True
                                            ' A wrong colour re-enables and returns the piece.
                                            ' trg2 stays 1, but the handler exits before the
                                            ' calcul window and the counter.
                                            Exit Sub
                                            ' si mauvaise couleur
                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next

                Next
            End If
            'RECHERCHE TRIANGLE HAUT SEUL MAIS QUI PEUT FORMER AVEC L'AUTRE DROIT UNE DECOMPOSITION
            If trg2 = 1 Then
                ' The neighbour above is searched in the same way as in the first pass, 53 pixels
                ' higher at the same Left.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle43_4.Top - 53 = ctrl3.Top And triangle43_4.Left = ctrl3.Left Then
                                        ' Codes 1 or 4 only. The value goes to chiffre4b, the same
                                        ' field the first pass uses, because only one pass fills
                                        ' rows per drop.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle43_4.Top = triangle43_1.Top
                                            triangle43_4.Left = triangle43_1.Left
                                            triangle43_4.Enabled = True
                                            Exit Sub
                                            ' si mauvaise couleur

                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next

                Next
            End If
            ' RECHERCHE TRIANGLE DOUBLE CAR NI DROIT NI GAUCHE
            For h = 1 To 61
                ' This overlap check is the same as in the first pass and is reached only when the
                ' first pass did not snap. It undoes a drop that lands exactly on a placed
                ' even-indexed piece.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' si côté triangle adjacent car mis en disponible
                                If triangle43_4.Top = ctrl4.Top And triangle43_4.Left = ctrl4.Left And ctrl4.Name <> "triangle43_4" Then
                                    triangle43_4.Enabled = True
                                    triangle43_4.Top = triangle43_1.Top   'on revient à sa position initiale
                                    triangle43_4.Left = triangle43_1.Left
                                    triangle43_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                Next
            Next

            '' MISE EN PLACE DES DECALQUES CALCUL/////////////////////////////////////////
            If trg2 = 1 Then
                ' The calcul rows for the second pass are row 1 = neighbour's left side with this
                ' piece's right, row 2 = left neighbour's right side with this piece's left, and
                ' row 3 = piece above with this piece's top.
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first. With chiffre2g = 5 and chiffre1d = 3, the row reads 5 - 3.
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
                ' Row 2 is filled only when trd2 is 1. Its operand order rules match those of row
                ' 1.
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

                ' Row 3 here uses the same fields and ordering as the first pass's row 3.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = ":"
                    End If

                End If
                'decalque de resultat vide
                If trd2 = 0 Then
                    ' Rows without a neighbour are blanked and their result boxes disabled, as in
                    ' the first pass.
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
                    ' When only row 1 is active, the total box is blanked and disabled.
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    ' These are the same multiplier prefixes as in the first pass, applied to row
                    ' 1 and to each other active row.
                    calcul.m1.Text = nombrechiffre & " " & "x"
                    calcul.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " " & "x"
                        calcul.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " " & "x"
                        calcul.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If

            End If

        End If

        ';///////////////////////////SI TRIANGLE GAUCHE ET DROIT IMPOSSIBLE PASSE AU/////////////////////////

        If trg1 = 0 And trg2 = 0 Then

            ' Third pass, reached only when neither horizontal placement snapped: the piece is
            ' tried directly below a placed piece.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            ' The base guard again rejects drops at or below socle1.Top minus one
                            ' triangle height.
                            If ctrl.Enabled = False And triangle43_4.Top < socle1.Top - triangle1_1.Height Then

                                ' The piece's top meets the neighbour's bottom ("b") side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is 53 pixels below the neighbour with ±10 tolerance.
                                ' A neighbour at Top 200 and a piece at Top 258 give 258 − 200 −
                                ' 53 = 5, and a Left difference within 10 also matches.
                                If triangle43_4.Top - ctrl.Top - 53 <= 10 And triangle43_4.Top - ctrl.Top - 53 >= -10 And triangle43_4.Left - ctrl.Left <= 10 And triangle43_4.Left - ctrl.Left >= -10 Then
                                    ' Codes 1 or 4 only. The value read pairs with this piece's
                                    ' top value (chiffre1h) in row 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap aligns Left exactly and puts Top exactly one
                                        ' row height below, ready for the equality tests that
                                        ' follow.
                                        triangle43_4.Top = ctrl.Top + 53
                                        triangle43_4.Left = ctrl.Left
                                        triangle43_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle43_4.Top = triangle43_1.Top
                                        triangle43_4.Left = triangle43_1.Left
                                        ' A wrong colour for the bottom side returns the piece and
                                        ' stops without any calcul window.
                                        Exit Sub
                                        ' sinon couleur triangle place haut doit etre bleu
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next

            Next
            '//////////////////////////////en 2 TRIANGLE DROIT SEUL/////////////////////////////////
            '/// RECHERCHE TRIANGLE DROIT SEUL MAIS QUI PEUT FORMER AVEC UNE PAIRE UNE DECOMPOSITION
            If trg3 = 1 Then
                ' With the piece below another, its left and right neighbours are looked for next.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The left neighbour sits exactly 30 pixels to the left. Its
                                    ' right side (codes 2 or 4) pairs with this piece's left value
                                    ' in row 2.
                                    If triangle43_4.Left - 30 = ctrl2.Left And triangle43_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle43_4.Top = triangle43_1.Top
                                            triangle43_4.Left = triangle43_1.Left
                                            triangle43_4.Enabled = True
                                            Exit Sub
                                            ' si mauvaise couleur
                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next

                Next
            End If

            '// TRIANGLE GAUCHE SEUL MAIS QUI PEUT FORMER AVEC UNE PAIRE UNE DECOMPOSITION

            If trg3 = 1 Then
                ' The right neighbour sits exactly 30 pixels to the right. Its result is recorded
                ' in trh3 and fills row 3, not a row for the top side.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle43_4.Left + 30 = ctrl3.Left And triangle43_4.Top = ctrl3.Top Then
                                        ' A left side accepts codes 1 to 4. Its value pairs with
                                        ' this piece's right value (chiffre1d).
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle43_4.Top = triangle43_1.Top
                                            triangle43_4.Left = triangle43_1.Left
                                            triangle43_4.Enabled = True
                                            Exit Sub
                                            ' si mauvaise couleur
                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next

                Next
            End If
            '''''///////////////////// RECHERCHE TRIANGLE DOUBLE
            For h = 1 To 61
                ' This overlap check runs once more for the third pass, before the calcul window,
                ' and undoes an exact landing on a placed even-indexed piece.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' si côté triangle adjacent car mis en disponible
                                If triangle43_4.Top = ctrl4.Top And triangle43_4.Left = ctrl4.Left And ctrl4.Name <> "triangle43_4" Then
                                    triangle43_4.Enabled = True
                                    triangle43_4.Top = triangle43_1.Top   'on revient à sa position initiale
                                    triangle43_4.Left = triangle43_1.Left
                                    triangle43_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                Next
            Next

            '' MISE EN PLACE DES DECALQUES CALCUL/////////////////////////////////////////
            If trg3 = 1 Then
                ' The calcul rows for the third pass are row 1 = piece above with this piece's
                ' top, row 2 = left neighbour with this piece's left, and row 3 = right neighbour
                ' with this piece's right.
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first. With chiffre2b = 2 and chiffre1h = 3, the row reads 3 - 2.
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' Row 2 is filled from the left neighbour only when trd3 is 1.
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

                ' Row 3 is filled from the right neighbour only when trh3 is 1, pairing chiffre4g
                ' with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = ":"
                    End If

                End If

                'decalque de resultat vide
                If trd3 = 0 Then
                    ' Missing rows are blanked and their result boxes disabled, as in the other
                    ' passes.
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
                    ' If only the piece above was found, the total box is blanked and disabled
                    ' too.
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    ' These multiplier prefixes follow the same rule as in the earlier passes.
                    calcul.m1.Text = nombrechiffre & " " & "x"
                    calcul.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " " & "x"
                        calcul.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " " & "x"
                        calcul.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If


        End If
        'SI DANS CES CONDITIONS PAS DE DECOMPOSITION REPLACEMENT/INITIAL
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No pass snapped the piece, either because no placed piece was within tolerance or
            ' because of the base guard. The piece goes back to triangle43_1's Top and Left.
            triangle43_4.Top = triangle43_1.Top
            triangle43_4.Left = triangle43_1.Left
        End If
        'IL Y A ETAPE POSSIBLE DONC COMPTEUR+1
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter advances once per drop that snapped in any pass and was not undone.
            ' Undone drops left through Exit Sub earlier and never reach this line.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
