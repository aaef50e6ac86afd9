' Decides where the triangle15_4 piece lands when a mouse button is released over it, and opens an
' arithmetic exercise for the edges it shares with triangles already placed on Panel1. Three
' snapping attempts run in a fixed order: to the right of a placed odd-numbered triangle, then to
' its left, then below it. Each later attempt runs only if the earlier ones did not snap, so at
' most one calculseul window opens per release. Values move through shared fields: the code sets
' couleur1 or chiffre, calls couleur_triangle or chiffrage, then reads couleur or chiffreg,
' chiffred or chiffreb. The fields operation, chiffremultiple and nombrechiffre decide how the
' exercise window is filled.
Imports System.Math
Imports System.Console
Imports System.Media


Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A release that ends with the piece placed raises the compteur count by one. A release that
    ''' places nothing puts the piece back on triangle15_1's position. Each rejection path leaves
    ''' through Exit Sub before any window opens or the counter changes.
    ''' </summary>
    Private Sub triangle15_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_4.MouseUpEvent
        ' There is one window variable per snapping attempt; only the one for the attempt that
        ' succeeds is created and shown.
        Dim calc, calc2, calc3 As calculseul

        ' Execution leaves at the end of this block, so a right-button release runs none of the
        ' placement checks below.
        If e.button = 2 Then 'Clic droit => Affichage des réponses
            triangle15_4.Visible = False
            triangle15_5.Visible = True
            triangle15_5.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. Any other button that is not the right one still
        ' runs the placement checks below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags record what matched in this release. trg1, trg2 and trg3 mark which of
        ' the three snapping attempts succeeded, and the trd and trh flags with the same digit
        ' mark extra neighbours found for that attempt. The branches below test them against 0 and
        ' 1, so all nine start at 0 here.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are triangle15_4's own side values. chiffre1g is paired with the triangle 30 units
        ' to its left, chiffre1d with the one 30 units to its right, and chiffre1h with the one 53
        ' units above it. In the third attempt, chiffre1h is paired with the triangle the piece is
        ' snapped under.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1h = 4

        'Checkage de toutes les possiblitiés en triangulaire pour trg1 - Détermine le nombre de gros carreaux et les dizaines
        For a = 1 To 61
            ' First attempt. The scan covers triangle1_1 to triangle61_5, but only names whose
            ' second number is 1, 3 or 5. It looks for one that is placed and whose right-hand
            ' slot lies within 10 units of the piece in both directions.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Every control in Panel1 is compared by name, so a generated name with no
                ' matching control simply finds nothing.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' In these scans, Enabled = False is what marks a triangle as placed. The
                        ' height test lets a snap happen only when the piece is higher than one
                        ' triangle height above socle1. The colour code is fetched before the
                        ' distance test because the branch inside reads couleur. Mid(triangle, 9,
                        ' 12) drops the eight letters of "triangle", so triangle7_3 gives "7_3"
                        ' and couleur1 becomes "coul7_3d".
                        If ctrl.Enabled = False And triangle15_4.Top < socle1.Top - triangle1_1.Height Then : couleur1 = "coul" & Mid(triangle, 9, 12) & "d" : couleur_triangle()
                            ' Example: a placed triangle at Left 100, Top 200 has its slot at Left
                            ' 130. A piece released at Left 135, Top 195 gives differences of 5
                            ' and -5, both inside ±10, so it qualifies.
                            If triangle15_4.Top - ctrl.Top <= 10 And triangle15_4.Top - ctrl.Top >= -10 And triangle15_4.Left - (ctrl.Left + 30) <= 10 And triangle15_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The touched side must carry colour 3 or 4. chiffrage turns the
                                ' same "d" name into chiffred, which is kept as chiffre2d for row
                                ' 1 of the exercise. The piece is then moved to the exact slot,
                                ' because the neighbour checks below compare positions with exact
                                ' equality. Disabling it marks it as placed.
                                If couleur = 3 Or couleur = 4 Then : chiffre = "coul" & Mid(triangle, 9, 12) & "d" : chiffrage() : chiffre2d = chiffred : triangle15_4.Top = ctrl.Top : triangle15_4.Left = ctrl.Left + 30 : triangle15_4.Enabled = False : trg1 = 1
                                Else
                                    ' A triangle in range with any other colour sends the piece
                                    ' back to triangle15_1's position and ends the handler, even
                                    ' if a triangle later in the scan would have matched. The
                                    ' piece was never disabled on this path, so it stays
                                    ' draggable.
                                    triangle15_4.Top = triangle15_1.Top
                                    triangle15_4.Left = triangle15_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The right-neighbour check runs only after a snap, because it tests exact positions taken
        ' from the snapped piece. A placed triangle exactly 30 units to the right on the same Top
        ' must offer colour 1 or 4 on its "g" side. Its value goes to chiffre3g and sets trd1.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then : couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" : couleur_triangle()
                                If triangle15_4.Left + 30 = ctrl2.Left And triangle15_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then : chiffre = "coul" & Mid(triangle2, 9, 12) & "g" : chiffrage() : chiffre3g = chiffreg : trd1 = 1
                                    Else
                                        ' The snap above had already disabled the piece, so
                                        ' Enabled is restored together with the start position.
                                        triangle15_4.Top = triangle15_1.Top
                                        triangle15_4.Left = triangle15_1.Left
                                        triangle15_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'Checkage de toutes les possiblitiés en triangulaire pour trh1 - Détermine le nombre de gros carreaux et les dizaines
        If trg1 = 1 Then
            ' Top neighbour: a placed triangle exactly 53 units higher at the same Left must have
            ' colour 2 or 4 on its "b" side. Its value goes to chiffre4b and sets trh1.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then : couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" : couleur_triangle()
                                If triangle15_4.Top - 53 = ctrl3.Top And triangle15_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then : chiffre = "coul" & Mid(triangle3, 9, 12) & "b" : chiffrage() : chiffre4b = chiffreb : trh1 = 1
                                    Else
                                        triangle15_4.Top = triangle15_1.Top
                                        triangle15_4.Left = triangle15_1.Left
                                        triangle15_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check over placed triangles whose second number is 2, 4 or 6. If one sits at
        ' exactly the piece's position, the piece returns to the start. This runs whether or not
        ' the first attempt snapped. It exits before any window or counter change, even when
        ' neighbour flags were already set. The name test skips triangle15_4 itself, which falls
        ' in this range and is disabled after a snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle15_4.Top = ctrl4.Top And triangle15_4.Left = ctrl4.Left And ctrl4.Name <> "triangle15_4" Then
                                triangle15_4.Enabled = True
                                triangle15_4.Top = triangle15_1.Top
                                triangle15_4.Left = triangle15_1.Left
                                triangle15_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Builds the exercise for the first attempt. Row 1 (chiffre1, signe1, chiffre2) pairs the
        ' left neighbour's chiffre2d with chiffre1g. Rows 2 and 3 are filled only for neighbours
        ' that were found.
        If trg1 = 1 Then
            calc = New calculseul
            calc.Show()

            ' operation picks the sign and the operand order. 1 (addition) keeps the neighbour's
            ' value first. 2 (subtraction) and 4 (division) put the value that compares greater
            ' first. 3 (multiplication) picks the order at random. Any other value leaves the
            ' row's operands and sign unset here.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' Example: chiffre2d = 7 with chiffre1g = 5 shows 7 - 5, while chiffre2d = 3 shows
                ' 5 - 3. Equal values fall to Else, which shows the same pair either way.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If

                calc.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Rnd() lies in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3) and Int gives 1 or 2. Example: Rnd = 0.62 gives 2.24, which
                ' becomes 2 and puts chiffre1g first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If


                calc.signe1.Text = "x"

            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If

                calc.signe1.Text = ":"

            End If

            ' Row 2 pairs the right neighbour's chiffre3g with chiffre1d and uses the same
            ' ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If

                    calc.signe2.Text = "-"

                ElseIf operation = 3 Then

                    ' mul is drawn again for each row, so the order of every multiplication row is
                    ' chosen on its own.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If

                    calc.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If

                    calc.signe2.Text = ":"

                End If
            End If

            ' Row 3 pairs the top neighbour's chiffre4b with chiffre1h under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If


                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If


                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If

                    calc.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows "/" and has its result box disabled, so only real
            ' shared edges can be answered. When rows 2 and 3 are both missing, total is disabled
            ' too, leaving row 1 alone.
            If trd1 = 0 Then : calc.chiffre3.Text = "/" : calc.chiffre4.Text = "/" : calc.resultat2.Text = "/" : calc.resultat2.Enabled = False : End If
            If trh1 = 0 Then : calc.chiffre5.Text = "/" : calc.chiffre6.Text = "/" : calc.resultat3.Text = "/" : calc.resultat3.Enabled = False : End If
            If trd1 = 0 And trh1 = 0 Then : calc.total.Text = "/" : calc.total.Enabled = False : End If

            ' When chiffremultiple is 1, every operand label of a filled row gets nombrechiffre
            ' followed by " x". For example, nombrechiffre = 10 gives "10 x". Rows marked "/" are
            ' not given these labels.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second attempt, reached only when the first did not snap. The slot is 30 units to the
        ' left of a placed odd-numbered triangle, and that triangle's "g" side must carry colour 1
        ' or 4. Its value goes to chiffre2g, and gauche is set to 1 on this path.
        If trg1 = 0 Then 'Checkage de toutes les possiblitiés en triangulaire pour trg2 - Détermine le nombre de gros carreaux et les dizaines
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle15_4.Top < socle1.Top - triangle1_1.Height Then : couleur1 = "coul" & Mid(triangle, 9, 12) & "g" : couleur_triangle()
                                ' Example: a placed triangle at Left 100 has its slot at Left 70.
                                ' A piece at Left 64 gives 64 - 70 = -6, which is inside ±10, so
                                ' it snaps to Left 70.
                                If triangle15_4.Top - ctrl.Top <= 10 And triangle15_4.Top - ctrl.Top >= -10 And triangle15_4.Left - (ctrl.Left - 30) <= 10 And triangle15_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then : chiffre = "coul" & Mid(triangle, 9, 12) & "g" : chiffrage() : chiffre2g = chiffreg : triangle15_4.Top = ctrl.Top : triangle15_4.Left = ctrl.Left - 30 : triangle15_4.Enabled = False : trg2 = 1 : gauche = 1
                                    Else
                                        ' The piece was not disabled before this point, so only
                                        ' its position is reset.
                                        triangle15_4.Top = triangle15_1.Top
                                        triangle15_4.Left = triangle15_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Neighbour further left: a placed triangle exactly 30 units left of the snapped piece
            ' must offer colour 3 or 4 on its "d" side. Its value goes to chiffre3d. Here trd2
            ' marks a left neighbour, whereas trd1 in the first attempt marked a right one.
            If trg2 = 1 Then
                For c = 1 To 61 'Checkage de toutes les possiblitiés en triangulaire pour trd2 - Détermine le nombre de gros carreaux et les dizaines
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then : couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" : couleur_triangle()
                                    If triangle15_4.Left - 30 = ctrl2.Left And triangle15_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then : chiffre = "coul" & Mid(triangle2, 9, 12) & "d" : chiffrage() : chiffre3d = chiffred : trd2 = 1
                                        Else
                                            triangle15_4.Top = triangle15_1.Top
                                            triangle15_4.Left = triangle15_1.Left
                                            triangle15_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The top-neighbour test matches the first attempt's: same 53-unit offset, same
            ' colours and the same chiffre4b field.
            If trg2 = 1 Then 'Checkage de toutes les possiblitiés en triangulaire pour trh2 - Détermine le nombre de gros carreaux et les dizaines
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then : couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" : couleur_triangle()
                                    If triangle15_4.Top - 53 = ctrl3.Top And triangle15_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then : chiffre = "coul" & Mid(triangle3, 9, 12) & "b" : chiffrage() : chiffre4b = chiffreb : trh2 = 1
                                        Else
                                            triangle15_4.Top = triangle15_1.Top
                                            triangle15_4.Left = triangle15_1.Left
                                            triangle15_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap rejection runs again inside this branch, with the same exit before any
            ' window opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_4.Top = ctrl4.Top And triangle15_4.Left = ctrl4.Left And ctrl4.Name <> "triangle15_4" Then
                                    triangle15_4.Enabled = True
                                    triangle15_4.Top = triangle15_1.Top
                                    triangle15_4.Left = triangle15_1.Left
                                    triangle15_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs chiffre2g, from the triangle the piece sits left of, with chiffre1d. Row
            ' 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                calc2 = New calculseul
                calc2.Show()

                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Example: chiffre2g = 8 and chiffre1d = 4 give 8 - 4 under operation 2 and 8
                    ' : 4 under operation 4.
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If

                    calc2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If

                    calc2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If

                    calc2.signe1.Text = ":"

                End If

                ' Row 2 is filled only when a left neighbour was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If

                        calc2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If

                        calc2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If

                        calc2.signe2.Text = ":"

                    End If
                End If

                ' Row 3 is filled only when a top neighbour was found.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4b
                        calc2.chiffre6.Text = chiffre1h
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If

                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If

                        calc2.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If

                        calc2.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour are blanked with "/" exactly as in the first attempt,
                ' here keyed on trd2 and trh2.
                If trd2 = 0 Then : calc2.chiffre3.Text = "/" : calc2.chiffre4.Text = "/" : calc2.resultat2.Text = "/" : calc2.resultat2.Enabled = False : End If
                If trh2 = 0 Then : calc2.chiffre5.Text = "/" : calc2.chiffre6.Text = "/" : calc2.resultat3.Text = "/" : calc2.resultat3.Enabled = False : End If
                If trd2 = 0 And trh2 = 0 Then : calc2.total.Text = "/" : calc2.total.Enabled = False : End If


                ' The labels follow the same rule as the first attempt; rows 2 and 3 are labelled
                ' only when trd2 or trh2 is set.
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If


        ' Third attempt, reached only when neither side attempt snapped. The slot is 53 units
        ' below a placed odd-numbered triangle at the same Left. The triangle above must carry
        ' colour 2 or 4 on its "b" side, and its value goes to chiffre2b.
        If trg1 = 0 And trg2 = 0 Then 'Checkage de toutes les possiblitiés en triangulaire pour trg3 - Détermine le nombre de gros carreaux et les dizaines
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle15_4.Top < socle1.Top - triangle1_1.Height Then : couleur1 = "coul" & Mid(triangle, 9, 12) & "b" : couleur_triangle()
                                ' Example: a placed triangle at Top 100 and a piece at Top 160
                                ' give 160 - 100 - 53 = 7. That is inside ±10, so the piece snaps
                                ' to Top 153 at the triangle's Left.
                                If triangle15_4.Top - ctrl.Top - 53 <= 10 And triangle15_4.Top - ctrl.Top - 53 >= -10 And triangle15_4.Left - ctrl.Left <= 10 And triangle15_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then : chiffre = "coul" & Mid(triangle, 9, 12) & "b" : chiffrage() : chiffre2b = chiffreb : triangle15_4.Top = ctrl.Top + 53 : triangle15_4.Left = ctrl.Left : triangle15_4.Enabled = False : trg3 = 1
                                    Else
                                        triangle15_4.Top = triangle15_1.Top
                                        triangle15_4.Left = triangle15_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left neighbour of the snapped piece: exactly 30 units left on the same Top, with
            ' colour 3 or 4 on its "d" side. Its value goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then : couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" : couleur_triangle()
                                    If triangle15_4.Left - 30 = ctrl2.Left And triangle15_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then : chiffre = "coul" & Mid(triangle2, 9, 12) & "d" : chiffrage() : chiffre3d = chiffred : trd3 = 1
                                        Else
                                            triangle15_4.Top = triangle15_1.Top
                                            triangle15_4.Left = triangle15_1.Left
                                            triangle15_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' In this attempt trh3 marks a neighbour exactly 30 units to the right, not one above.
            ' That neighbour needs colour 1 or 4 on its "g" side, and its value goes to chiffre4g.
            ' No top check is made because the piece is already snapped under a triangle.
            If trg3 = 1 Then 'Checkage de toutes les possiblitiés en triangulaire pour trh3 - Détermine le nombre de gros carreaux et les dizaines
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then : couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" : couleur_triangle()
                                    If triangle15_4.Left + 30 = ctrl3.Left And triangle15_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then : chiffre = "coul" & Mid(triangle3, 9, 12) & "g" : chiffrage() : chiffre4g = chiffreg : trh3 = 1
                                        Else
                                            triangle15_4.Top = triangle15_1.Top
                                            triangle15_4.Left = triangle15_1.Left
                                            triangle15_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap rejection is repeated here so a snap below a triangle cannot land on a
            ' placed even-numbered one.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_4.Top = ctrl4.Top And triangle15_4.Left = ctrl4.Left And ctrl4.Name <> "triangle15_4" Then
                                    triangle15_4.Enabled = True
                                    triangle15_4.Top = triangle15_1.Top
                                    triangle15_4.Left = triangle15_1.Left
                                    triangle15_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs chiffre2b, from the triangle above, with chiffre1h. Row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                calc3 = New calculseul
                calc3.Show()

                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2b
                    calc3.chiffre2.Text = chiffre1h
                    calc3.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If

                    calc3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If

                    calc3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If

                    calc3.signe1.Text = ":"

                End If

                ' Row 2 is filled only when a left neighbour was found.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If

                        calc3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If

                        calc3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If

                        calc3.signe2.Text = ":"

                    End If
                End If

                ' Row 3 is filled only when a right neighbour was found.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4g
                        calc3.chiffre6.Text = chiffre1d
                        calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If

                        calc3.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If

                        calc3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If

                        calc3.signe3.Text = ":"
                    End If
                End If


                ' Rows without a neighbour are blanked with "/" as in the other attempts, keyed on
                ' trd3 and trh3.
                If trd3 = 0 Then : calc3.chiffre3.Text = "/" : calc3.chiffre4.Text = "/" : calc3.resultat2.Text = "/" : calc3.resultat2.Enabled = False : End If
                If trh3 = 0 Then : calc3.chiffre5.Text = "/" : calc3.chiffre6.Text = "/" : calc3.resultat3.Text = "/" : calc3.resultat3.Enabled = False : End If
                If trd3 = 0 And trh3 = 0 Then : calc3.total.Text = "/" : calc3.total.Enabled = False : End If

                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Nothing snapped. This covers a release where no placed triangle was within range and a
        ' release outside the height band. The piece returns to triangle15_1's position and stays
        ' enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then : triangle15_4.Top = triangle15_1.Top : triangle15_4.Left = triangle15_1.Left : End If

        ' The count rises once per successful placement. Rejected releases exited earlier and
        ' never reach this point, and at most one attempt flag can be 1 here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
