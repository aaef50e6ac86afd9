' Handles the mouse release on the draggable triangle triangle47_2. It decides whether the
' triangle docks against a triangle already placed in Panel1 and, if it does, opens a calculseul
' form filled with one arithmetic row per pair of touching sides. A right-button release swaps it
' for triangle47_3 and stops. Otherwise three docking attempts run in a fixed order: to the right
' of a placed triangle, then to its left, then below it. After a dock, further scans look for
' neighbours on the remaining sides, and any colour mismatch sends the triangle back to
' triangle47_1's position. The work depends on form-level state shared with couleur_triangle and
' chiffrage: the handler writes couleur1 or chiffre, calls the helper, then reads couleur or
' chiffred, chiffreg or chiffreb.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

 
    ''' <summary>
    ''' The handler's result is the new position and Enabled state of triangle47_2, at most one new
    ''' calculseul form, and an updated counter. Every scan treats a disabled control named
    ''' "triangleN_M" as a placed triangle. Docking disables triangle47_2 itself, so afterwards it
    ''' carries that same marker.
    ''' </summary>
    Private Sub triangle47_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_2.MouseUpEvent
        ' FIN DU DÉPLACEMENT DE  CHAQUE TRIANGLE APRÈS ACTION DE LA SOURIS
        If e.button = 2 Then
            ' triangle47_3 appears wherever it already sits, because its position is not set here.
            ' Nothing is counted, docked or opened on this path.
            triangle47_2.Visible = False
            triangle47_3.Visible = True
            triangle47_3.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears the drag flag. Everything after this line runs for any
        ' button but the right one.
        If e.button = 1 Then _mouseDown = False
        ' These nine flags are not declared in this method, so they still hold the outcome of the
        ' previous release until cleared. Without this reset, an earlier dock could open a
        ' calculseul form or bump the counter again. The trg flags record the first dock of each
        ' scenario; the trd and trh flags record the extra neighbours found after it.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' VISUALISATION N°1 DU CALCUL SEUL

        ' si le triangle revient sur son socle initial, alors calcul seul calculseul.show() et visualisation des résultats s'il y a accrochage sur les socles prévus
        chiffre1g = 7
        chiffre1d = 3
        chiffre1h = 2
        ' Scenario 1 tries to dock triangle47_2 just to the right of a placed triangle. Candidate
        ' names run from triangle1_1 to triangle61_5 with only the odd suffixes 1, 3 and 5, which
        ' is 183 names. For example, a = 12 and b = 3 build "triangle12_3".
        For a = 1 To 61 Step 1

            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each name is matched by walking every control in Panel1, so a name with no such
                ' control is silently skipped. Each scan costs 183 full passes over the panel.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed. The height test also requires
                        ' the drop to sit at least one triangle height above socle1. With
                        ' socle1.Top = 500 and triangle1_1.Height = 50, a Top of 449 qualifies but
                        ' 450 does not.
                        If ctrl.Enabled = False And triangle47_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starting at character 9 skips the eight letters of "triangle",
                            ' and a length of 12 keeps the rest of any name built here.
                            ' "triangle12_3" therefore gives "coul12_3d". The final letter selects
                            ' which side of the neighbour is examined: d, g or b.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"     ' pour trouver la couleur du triangle 
                            ' couleur is read straight after this call, so the colour test below
                            ' depends on couleur_triangle having set it from couleur1.
                            couleur_triangle()                   ' pour connaître le chiffre figurant sur le triangle

                            ' Docking uses a tolerance of -10 to 10 pixels on both axes around the
                            ' slot 30 px to the right of the neighbour. With the neighbour at Left
                            ' 100, Top 200, a drop at Left 135, Top 195 gives offsets 5 and -5 and
                            ' docks. A drop at Left 141 gives an offset of 11 and is ignored.
                            If triangle47_2.Top - ctrl.Top <= 10 And triangle47_2.Top - ctrl.Top >= -10 And triangle47_2.Left - (ctrl.Left + 30) <= 10 And triangle47_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' A neighbour's d side is accepted only with colour 1 or 4. The
                                ' same pair governs d sides in every scenario below, 2 or 4
                                ' governs g sides, and any value from 1 to 4 is accepted on b
                                ' sides.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre gets the same key as couleur1. chiffred is read on
                                    ' the next line, so chiffrage must leave the digit for this
                                    ' key there.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"    ' pour trouver le chiffre du triangle couleur 1
                                    chiffrage()
                                    chiffre2d = chiffred 'CHIFFRE A RECUPERER
                                    ' Snapping to the exact slot matters, because the neighbour
                                    ' scans below compare positions with = rather than a
                                    ' tolerance. They only find triangles lying exactly on the 30
                                    ' px / 53 px offsets from this snapped position.
                                    triangle47_2.Top = ctrl.Top
                                    triangle47_2.Left = ctrl.Left + 30
                                    ' Disabling marks triangle47_2 as placed. Every failure branch
                                    ' below that runs after this point sets Enabled back to True
                                    ' before sending it home.
                                    triangle47_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch returns the triangle to triangle47_1's
                                    ' spot and ends the handler. No form opens, the counter is not
                                    ' incremented, and the later scenarios are not tried.
                                    triangle47_2.Top = triangle47_1.Top
                                    triangle47_2.Left = triangle47_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' The right-hand neighbour check runs only after a dock and uses the snapped position. A
        ' disabled odd-suffixed control found here supplies its g side, which is paired with
        ' chiffre1d in row 2.
        If trg1 = 1 Then
            ' SOCLE 2 GAUCH DE LA REPONSE
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This is exact alignment. With triangle47_2 at Left 130, Top 200,
                                ' the neighbour must be at exactly Left 160, Top 200.
                                If triangle47_2.Left + 30 = ctrl2.Left And triangle47_2.Top = ctrl2.Top Then
                                    ' A g side needs colour 2 or 4. A mismatch undoes the whole
                                    ' dock: the position goes back home and Enabled is restored,
                                    ' because the dock above disabled it.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg ' CHIFFRE A RECUPERER
                                        ' trd1 only marks row 2 as present; nothing is moved.
                                        trd1 = 1
                                        

                                    Else
                                        triangle47_2.Top = triangle47_1.Top
                                        triangle47_2.Left = triangle47_1.Left
                                        triangle47_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' The upper neighbour check is independent of whether a right neighbour was found. A
        ' disabled control at the same Left whose Top is exactly 53 px smaller supplies its b side
        ' for row 3.
        If trg1 = 1 Then
            ' SOCLE UNITE 2 HAUT DE LA REPONSE 
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' With triangle47_2 snapped to Top 253, the neighbour must be at
                                ' Top 200 and share the same Left.
                                If triangle47_2.Top - 53 = ctrl3.Top And triangle47_2.Left = ctrl3.Left Then
                                    ' Every colour from 1 to 4 passes here. Any other code sends
                                    ' the triangle home just like the other failures.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' Scenario 2 also writes chiffre4b. Scenario 2 only runs
                                        ' when trg1 is 0, so in a given release row 3 always reads
                                        ' the value written by the scenario that docked.
                                        chiffre4b = chiffreb ' CHIFFRE A RECUPERER
                                        trh1 = 1
                                    Else
                                        triangle47_2.Top = triangle47_1.Top
                                        triangle47_2.Left = triangle47_1.Left
                                        triangle47_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If


        ' permettre de réinitialiser le triangle lorsque le triangle quitte le socle réponse pour aller coller un socle adverse

        For h = 1 To 61 Step 1
            ' This overlap check scans the even-suffixed names 2, 4 and 6, the family triangle47_2
            ' belongs to, and it runs whether or not a dock happened. A disabled one at exactly
            ' the same Top and Left means the slot is taken, so the triangle goes home and the
            ' handler ends before any form opens or the counter changes.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle47_2 itself. After docking it is
                            ' disabled and sits at its own position, so without this test it would
                            ' always match itself.
                            If triangle47_2.Top = ctrl4.Top And triangle47_2.Left = ctrl4.Left And ctrl4.Name <> "triangle47_2" Then
                                triangle47_2.Enabled = True
                                triangle47_2.Top = triangle47_1.Top
                                triangle47_2.Left = triangle47_1.Left
                                triangle47_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' on passe à la fiche calculseul 1
        If trg1 = 1 Then
            ' A fresh calculseul instance is created for each successful dock, so every accepted
            ' drop opens its own form.
            Dim calculseul01 As New calculseul

            ' The form is shown before its fields are filled. The assignments that follow still
            ' update the visible form.
            calculseul01.Show()

            ' Row 1 pairs the neighbour's digit chiffre2d with chiffre1g, and operation selects
            ' the sign. Any value other than 1 to 4 leaves chiffre1, chiffre2 and signe1 as
            ' calculseul initialises them.
            If (operation = 1) Then   'addition
                calculseul01.chiffre1.Text = chiffre2d
                calculseul01.chiffre2.Text = chiffre1g
                calculseul01.signe1.Text = "+"


            ElseIf (operation = 2) Then   ' soustraction
                ' For "-" the larger value goes first. chiffre2d = 9 with chiffre1g = 7 gives 9 -
                ' 7, while chiffre2d = 4 gives 7 - 4. Equal values take the Else branch, so
                ' chiffre1g comes first.
                If (chiffre2d > chiffre1g) Then
                    calculseul01.chiffre1.Text = chiffre2d
                    calculseul01.chiffre2.Text = chiffre1g
                Else
                    calculseul01.chiffre1.Text = chiffre1g
                    calculseul01.chiffre2.Text = chiffre2d
                End If
                calculseul01.signe1.Text = "-"

            ElseIf (operation = 3) Then   ' multiplication
                ' Randomize reseeds from the system timer before each draw.
                Randomize()
                ' Rnd lies in [0,1), so Rnd*2+1 lies in [1,3) and Int yields 1 or 2, a coin toss
                ' for operand order. For example, Rnd = 0.73 gives 2.46, so mul = 2 and chiffre1g
                ' is shown first.
                mul = Int((Rnd() * 2) + 1)
                If mul = 1 Then
                    calculseul01.chiffre1.Text = chiffre2d
                    calculseul01.chiffre2.Text = chiffre1g
                Else
                    calculseul01.chiffre1.Text = chiffre1g
                    calculseul01.chiffre2.Text = chiffre2d
                End If
                calculseul01.signe1.Text = "x"

            ElseIf (operation = 4) Then  ' division
                ' Division uses the same larger-first rule as subtraction, so with 7 and 3 the row
                ' reads 7 : 3 whichever side holds the 7.
                If chiffre2d > chiffre1g Then
                    calculseul01.chiffre1.Text = chiffre2d
                    calculseul01.chiffre2.Text = chiffre1g
                Else
                    calculseul01.chiffre1.Text = chiffre1g
                    calculseul01.chiffre2.Text = chiffre2d
                End If
                calculseul01.signe1.Text = ":"
            End If
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' 2ème chiffre ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            If trd1 = 1 Then
                ' Row 2 is filled only when the right-hand neighbour was found. It pairs chiffre3g
                ' with chiffre1d under the same per-operation ordering as row 1.
                If (operation = 1) Then   'addition
                    calculseul01.chiffre3.Text = chiffre3g
                    calculseul01.chiffre4.Text = chiffre1d
                    calculseul01.signe2.Text = "+"


                ElseIf (operation = 2) Then   ' soustraction
                    If (chiffre3g > chiffre1d) Then
                        calculseul01.chiffre3.Text = chiffre3g
                        calculseul01.chiffre4.Text = chiffre1d

                    Else
                        calculseul01.chiffre3.Text = chiffre1d
                        calculseul01.chiffre4.Text = chiffre3g

                    End If
                    calculseul01.signe2.Text = "-"

                ElseIf (operation = 3) Then   ' multiplication
                    Randomize()
                    mul = Int((Rnd() * 2) + 1)
                    If mul = 1 Then
                        calculseul01.chiffre3.Text = chiffre3g
                        calculseul01.chiffre4.Text = chiffre1d

                    Else
                        calculseul01.chiffre3.Text = chiffre1d
                        calculseul01.chiffre4.Text = chiffre3g
                    End If
                    calculseul01.signe2.Text = "x"

                ElseIf (operation = 4) Then  ' division

                    If chiffre3g > chiffre1d Then
                        calculseul01.chiffre3.Text = chiffre3g
                        calculseul01.chiffre4.Text = chiffre1d

                    Else
                        calculseul01.chiffre3.Text = chiffre1d
                        calculseul01.chiffre4.Text = chiffre3g

                    End If
                    calculseul01.signe2.Text = ":"

                End If
            End If
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' 3ème chiffre '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            If trh1 = 1 Then
                ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h.
                If (operation = 1) Then   'addition
                    calculseul01.chiffre5.Text = chiffre4b
                    calculseul01.chiffre6.Text = chiffre1h
                    calculseul01.signe3.Text = "+"

                ElseIf (operation = 2) Then   ' soustraction
                    If (chiffre4b > chiffre1h) Then
                        calculseul01.chiffre5.Text = chiffre4b
                        calculseul01.chiffre6.Text = chiffre1h

                    Else
                        calculseul01.chiffre5.Text = chiffre1h
                        calculseul01.chiffre6.Text = chiffre4b

                    End If
                    calculseul01.signe3.Text = "-"

                ElseIf (operation = 3) Then   ' multiplication
                    Randomize()
                    mul = Int((Rnd() * 2) + 1)
                    If mul = 1 Then
                        calculseul01.chiffre5.Text = chiffre4b
                        calculseul01.chiffre6.Text = chiffre1h

                    Else
                        calculseul01.chiffre5.Text = chiffre1h
                        calculseul01.chiffre6.Text = chiffre4b
                    End If
                    calculseul01.signe3.Text = "x"

                ElseIf (operation = 4) Then  ' division

                    If chiffre4b > chiffre1h Then
                        calculseul01.chiffre5.Text = chiffre4b
                        calculseul01.chiffre6.Text = chiffre1h


                    Else
                        calculseul01.chiffre5.Text = chiffre1h
                        calculseul01.chiffre6.Text = chiffre4b
                    End If
                    calculseul01.signe3.Text = ":"

                End If
            End If
            '''''''''''''''''''''''''''''''''''''''''''''''''' vider ce qui n'existe plus '''''''''''''''''''''''''''''''''''''''''''''''''''''''
            If trd1 = 0 Then
                ' A missing row gets "/" in its operands and answer box, and the answer box is
                ' disabled, so only rows with a real neighbour can be answered.
                calculseul01.chiffre3.Text = ("/")
                calculseul01.chiffre4.Text = ("/")
                calculseul01.resultat2.Text = ("/")
                calculseul01.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul01.chiffre5.Text = ("/")
                calculseul01.chiffre6.Text = ("/")
                calculseul01.resultat3.Text = ("/")
                calculseul01.resultat3.Enabled = False
            End If

            ' When neither extra neighbour exists, only row 1 is in use, so total also shows "/"
            ' and is disabled. With at least one extra row, total is left as calculseul provides
            ' it.
            If trd1 = 0 And trh1 = 0 Then
                calculseul01.total.Text = ("/")
                calculseul01.total.Enabled = False
            End If

            ' suppression du signe + et suppression des nombres
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each present operand gets a multiplier prefix;
                ' nombrechiffre = 3 gives "3 x". m1 and m2 are always set, m3 to m6 only for rows
                ' that exist.
                calculseul01.m1.Text = nombrechiffre & " x"
                calculseul01.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calculseul01.m3.Text = nombrechiffre & " x"
                    calculseul01.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    calculseul01.m5.Text = nombrechiffre & " x"
                    calculseul01.m6.Text = nombrechiffre & " x"

                End If
            End If

        End If

        ' SI l'élève ne colle pas sur le socle de réponse de droite
        If trg1 = 0 Then
            ' socle2 gauche de réponse

            For a = 1 To 61 Step 1
                ' Scenario 2 runs only when scenario 1 did not dock. It tries the slot 30 px to
                ' the left of a placed triangle and examines that triangle's g side.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle47_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"     ' pour trouver la couleur du triangle 
                                couleur_triangle()                   ' pour connaître le chiffre figurant sur le triangle

                                ' The tolerance is ±10 px around ctrl.Left - 30. A neighbour at
                                ' Left 100 gives the slot Left 70, so a drop at Left 62 (offset
                                ' -8) docks.
                                If triangle47_2.Top - ctrl.Top <= 10 And triangle47_2.Top - ctrl.Top >= -10 And triangle47_2.Left - (ctrl.Left - 30) <= 10 And triangle47_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' g sides need colour 2 or 4. Before the disable below, a
                                    ' mismatch only resets the position.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"    ' pour trouver le chiffre du triangle couleur 1
                                        chiffrage()
                                        chiffre2g = chiffreg 'CHIFFRE A RECUPERER
                                        triangle47_2.Top = ctrl.Top
                                        triangle47_2.Left = ctrl.Left - 30
                                        triangle47_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is a form-level flag set to 1 on this dock;
                                        ' nothing in this handler reads it.
                                        gauche = 1
                                    Else
                                        triangle47_2.Top = triangle47_1.Top
                                        triangle47_2.Left = triangle47_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' SOCLE 1 DROITE DE LA REPONSE
            If trg2 = 1 Then
                ' With the triangle snapped to the right of its first neighbour, this looks for a
                ' second neighbour exactly 30 px to its left. That neighbour's d side, colour 1 or
                ' 4, supplies chiffre3d for row 2 against chiffre1g.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"     ' pour trouver la couleur du triangle 
                                    couleur_triangle()                   ' pour connaître le chiffre figurant sur le triangle
                                    If triangle47_2.Left - 30 = ctrl2.Left And triangle47_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle47_2.Top = triangle47_1.Top
                                            triangle47_2.Left = triangle47_1.Left
                                            ' Enabled is restored because the dock above disabled
                                            ' the triangle; leaving it disabled at home would make
                                            ' it look placed to every scan.
                                            triangle47_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            '' SOCLE UNITE1 bas DE LA REPONSE
            If trg2 = 1 Then
                ' This is the same upper-neighbour test as in scenario 1, exactly 53 px higher at
                ' the same Left. It stores into chiffre4b and sets trh2 for row 3.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"     ' pour trouver la couleur du triangle 
                                    couleur_triangle()                   ' pour connaître le chiffre figurant sur le triangle

                                    If triangle47_2.Top - 53 = ctrl3.Top And triangle47_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle47_2.Top = triangle47_1.Top
                                            triangle47_2.Left = triangle47_1.Left
                                            triangle47_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f

            End If

            '  déplacement 
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_2.Top = ctrl4.Top And triangle47_2.Left = ctrl4.Left And ctrl4.Name <> "triangle47_2" Then
                                    triangle47_2.Enabled = True
                                    triangle47_2.Top = triangle47_1.Top
                                    triangle47_2.Left = triangle47_1.Left
                                    triangle47_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h


            ' on passe à la fiche calculseul 2
            If trg2 = 1 Then
                ' Form 2 rows are: chiffre2g with chiffre1d, then chiffre3d with chiffre1g, then
                ' chiffre4b with chiffre1h. Each uses the same sign and ordering rules as form 1.
                Dim calculseul02 As New calculseul

                calculseul02.Show()
                ''''''''''''''''''''''''''''''''''''''''''''''''' 1er chiffre '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                If (operation = 1) Then   'addition
                    calculseul02.chiffre1.Text = chiffre2g
                    calculseul02.chiffre2.Text = chiffre1d
                    calculseul02.signe1.Text = "+"


                ElseIf (operation = 2) Then   ' soustraction
                    ' With chiffre2g = 5 and chiffre1d = 3 the row reads 5 - 3; with chiffre2g = 2
                    ' it reads 3 - 2.
                    If (chiffre2g > chiffre1d) Then
                        calculseul02.chiffre1.Text = chiffre2g
                        calculseul02.chiffre2.Text = chiffre1d
                    Else
                        calculseul02.chiffre1.Text = chiffre1d
                        calculseul02.chiffre2.Text = chiffre2g
                    End If
                    calculseul02.signe1.Text = "-"

                ElseIf (operation = 3) Then   ' multiplication
                    Randomize()
                    mul = Int((Rnd() * 2) + 1)
                    If mul = 1 Then
                        calculseul02.chiffre1.Text = chiffre2g
                        calculseul02.chiffre2.Text = chiffre1d
                    Else
                        calculseul02.chiffre1.Text = chiffre1d
                        calculseul02.chiffre2.Text = chiffre2g
                    End If
                    calculseul02.signe1.Text = "x"

                ElseIf (operation = 4) Then  ' division
                    If chiffre2g > chiffre1d Then

                        calculseul02.chiffre1.Text = chiffre2g
                        calculseul02.chiffre2.Text = chiffre1d

                    Else

                        calculseul02.chiffre1.Text = chiffre1d
                        calculseul02.chiffre2.Text = chiffre2g

                    End If
                    calculseul02.signe1.Text = ":"
                End If
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' 2ème chiffre '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                If trd2 = 1 Then
                    ' Row 2 of form 2 uses the left neighbour's d-side digit against chiffre1g.
                    If (operation = 1) Then   'addition
                        calculseul02.chiffre3.Text = chiffre3d
                        calculseul02.chiffre4.Text = chiffre1g
                        calculseul02.signe2.Text = "+"


                    ElseIf (operation = 2) Then   ' soustraction
                        If (chiffre3d > chiffre1g) Then
                            calculseul02.chiffre3.Text = chiffre3d
                            calculseul02.chiffre4.Text = chiffre1g

                        Else

                            calculseul02.chiffre3.Text = chiffre1g
                            calculseul02.chiffre4.Text = chiffre3d

                        End If
                        calculseul02.signe2.Text = "-"

                    ElseIf (operation = 3) Then   ' multiplication
                        Randomize()
                        mul = Int((Rnd() * 2) + 1)
                        If mul = 1 Then
                            calculseul02.chiffre3.Text = chiffre3d
                            calculseul02.chiffre4.Text = chiffre1g

                        Else
                            calculseul02.chiffre3.Text = chiffre1g
                            calculseul02.chiffre4.Text = chiffre3d
                        End If

                        calculseul02.signe2.Text = "x"

                    ElseIf (operation = 4) Then  ' division

                        If chiffre3d > chiffre1g Then
                            calculseul02.chiffre3.Text = chiffre3d
                            calculseul02.chiffre4.Text = chiffre1g
                        Else
                            calculseul02.chiffre3.Text = chiffre1g
                            calculseul02.chiffre4.Text = chiffre3d
                        End If
                        calculseul02.signe2.Text = ":"
                    End If
                End If
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''""""""""""'''''''''3ème chiffre''''''''''"""""""""""""'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                If trh2 = 1 Then
                    ' Row 3 of form 2 uses the upper neighbour found in this scenario.
                    If (operation = 1) Then   'addition
                        calculseul02.chiffre5.Text = chiffre4b
                        calculseul02.chiffre6.Text = chiffre1h
                        calculseul02.signe3.Text = "+"

                    ElseIf (operation = 2) Then   ' soustraction
                        If (chiffre4b > chiffre1h) Then
                            calculseul02.chiffre5.Text = chiffre4b
                            calculseul02.chiffre6.Text = chiffre1h

                        Else
                            calculseul02.chiffre5.Text = chiffre1h
                            calculseul02.chiffre6.Text = chiffre4b
                        End If
                        calculseul02.signe3.Text = "-"

                    ElseIf (operation = 3) Then   ' multiplication
                        Randomize()
                        mul = Int((Rnd() * 2) + 1)
                        If mul = 1 Then
                            calculseul02.chiffre5.Text = chiffre4b
                            calculseul02.chiffre6.Text = chiffre1h

                        Else
                            calculseul02.chiffre5.Text = chiffre1h
                            calculseul02.chiffre6.Text = chiffre4b
                        End If
                        calculseul02.signe3.Text = "x"

                    ElseIf (operation = 4) Then  ' division

                        If chiffre4b > chiffre1h Then
                            calculseul02.chiffre5.Text = chiffre4b
                            calculseul02.chiffre6.Text = chiffre1h

                        Else
                            calculseul02.chiffre5.Text = chiffre1h
                            calculseul02.chiffre6.Text = chiffre4b
                        End If
                        calculseul02.signe3.Text = ":"
                    End If
                End If

                'vider ce qui n'existe plus
                If trd2 = 0 Then
                    calculseul02.chiffre3.Text = ("/")
                    calculseul02.chiffre4.Text = ("/")
                    calculseul02.resultat2.Text = ("/")
                    calculseul02.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul02.chiffre5.Text = ("/")
                    calculseul02.chiffre6.Text = ("/")
                    calculseul02.resultat3.Text = ("/")
                    calculseul02.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul02.total.Text = ("/")
                    calculseul02.total.Enabled = False
                End If

                ' The multiplier prefixes follow the same rule as form 1, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calculseul02.m1.Text = nombrechiffre & " x"
                    calculseul02.m2.Text = nombrechiffre & " x"


                    If trd2 = 1 Then
                        calculseul02.m3.Text = nombrechiffre & " x"
                        calculseul02.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul02.m5.Text = nombrechiffre & " x"
                        calculseul02.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If trg1 = 0 And trg2 = 0 Then
            'socle 1 droite de réponse

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle47_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"     ' pour trouver la couleur du triangle 
                                couleur_triangle()                   ' pour connaître le chiffre figurant sur le triangle

                                ' Here the slot is 53 px below the neighbour with the same Left. A
                                ' neighbour at Top 200, Left 100 gives the slot Top 253, Left 100,
                                ' so a drop at Top 260, Left 95 gives offsets 7 and -5 and docks.
                                If triangle47_2.Top - ctrl.Top - 53 <= 10 And triangle47_2.Top - ctrl.Top - 53 >= -10 And triangle47_2.Left - ctrl.Left <= 10 And triangle47_2.Left - ctrl.Left >= -10 Then
                                    ' A b side accepts any colour from 1 to 4. chiffre2b is paired
                                    ' with chiffre1h in row 1.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"    ' pour trouver le chiffre du triangle couleur 1
                                        chiffrage()
                                        chiffre2b = chiffreb 'CHIFFRE A RECUPERER
                                        ' Snapping Top to ctrl.Top + 53 aligns the triangle with
                                        ' the neighbour's row, so the exact side checks below can
                                        ' match controls at the same Top.
                                        triangle47_2.Top = ctrl.Top + 53
                                        triangle47_2.Left = ctrl.Left
                                        triangle47_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle47_2.Top = triangle47_1.Top
                                        triangle47_2.Left = triangle47_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            '' SOCLE UNITE1 bas DE LA REPONSE
            If trg3 = 1 Then
                ' This looks for a neighbour exactly 30 px to the left whose d side, colour 1 or
                ' 4, supplies chiffre3d for row 2 against chiffre1g.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"     ' pour trouver la couleur du triangle 
                                    couleur_triangle()                   ' pour connaître le chiffre figurant sur le triangle

                                    If triangle47_2.Left - 30 = ctrl2.Left And triangle47_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle47_2.Top = triangle47_1.Top
                                            triangle47_2.Left = triangle47_1.Left
                                            triangle47_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If


            ' This looks for a neighbour exactly 30 px to the right whose g side, colour 2 or 4,
            ' supplies chiffre4g. In this scenario row 3 holds this side pair against chiffre1d,
            ' not an upper neighbour.
            If trg3 = 1 Then
                'socle 2  gauche de la reponse

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"     ' pour trouver la couleur du triangle 
                                    couleur_triangle()                   ' pour connaître le chiffre figurant sur le triangle

                                    If triangle47_2.Left + 30 = ctrl3.Left And triangle47_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle47_2.Top = triangle47_1.Top
                                            triangle47_2.Left = triangle47_1.Left
                                            triangle47_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            '  déplacement 
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_2.Top = ctrl4.Top And triangle47_2.Left = ctrl4.Left And ctrl4.Name <> "triangle47_2" Then
                                    triangle47_2.Enabled = True
                                    triangle47_2.Top = triangle47_1.Top
                                    triangle47_2.Left = triangle47_1.Left
                                    triangle47_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h


            ' on passe à la fiche calculseul 3
            If trg3 = 1 Then
                ' Form 3 rows are: chiffre2b with chiffre1h, then chiffre3d with chiffre1g, then
                ' chiffre4g with chiffre1d.
                Dim calculseul03 As New calculseul

                calculseul03.Show()
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''1er chiffre'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                If (operation = 1) Then   'addition
                    calculseul03.chiffre1.Text = chiffre2b
                    calculseul03.chiffre2.Text = chiffre1h
                    calculseul03.signe1.Text = "+"


                ElseIf (operation = 2) Then   ' soustraction
                    If (chiffre2b > chiffre1h) Then
                        calculseul03.chiffre1.Text = chiffre2b
                        calculseul03.chiffre2.Text = chiffre1h

                    Else
                        calculseul03.chiffre1.Text = chiffre1h
                        calculseul03.chiffre2.Text = chiffre2b

                    End If
                    calculseul03.signe1.Text = "-"

                ElseIf (operation = 3) Then   ' multiplication
                    Randomize()
                    mul = Int((Rnd() * 2) + 1)
                    If mul = 1 Then
                        calculseul03.chiffre1.Text = chiffre2b
                        calculseul03.chiffre2.Text = chiffre1h

                    Else
                        calculseul03.chiffre1.Text = chiffre1h
                        calculseul03.chiffre2.Text = chiffre2b

                    End If
                    calculseul03.signe1.Text = "x"

                ElseIf (operation = 4) Then  ' division
                    If chiffre2b > chiffre1h Then
                        calculseul03.chiffre1.Text = chiffre2b
                        calculseul03.chiffre2.Text = chiffre1h
                    Else
                        calculseul03.chiffre1.Text = chiffre1h
                        calculseul03.chiffre2.Text = chiffre2b

                    End If
                    calculseul03.signe1.Text = ":"
                End If
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''2ème chiffre'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                If trd3 = 1 Then
                    If (operation = 1) Then   'addition
                        calculseul03.chiffre3.Text = chiffre3d
                        calculseul03.chiffre4.Text = chiffre1g
                        calculseul03.signe2.Text = "+"


                    ElseIf (operation = 2) Then   ' soustraction
                        If (chiffre3d > chiffre1g) Then
                            calculseul03.chiffre3.Text = chiffre3d
                            calculseul03.chiffre4.Text = chiffre1g

                        Else
                            calculseul03.chiffre3.Text = chiffre1g
                            calculseul03.chiffre4.Text = chiffre3d
                        End If

                        calculseul03.signe2.Text = "-"

                    ElseIf (operation = 3) Then   ' multiplication
                        Randomize()
                        mul = Int((Rnd() * 2) + 1)
                        If mul = 1 Then

                            calculseul03.chiffre3.Text = chiffre3d
                            calculseul03.chiffre4.Text = chiffre1g
                        Else

                            calculseul03.chiffre3.Text = chiffre1g
                            calculseul03.chiffre4.Text = chiffre3d
                        End If
                        calculseul03.signe2.Text = "x"

                    ElseIf (operation = 4) Then  ' division
                        If chiffre3d > chiffre1g Then
                            calculseul03.chiffre3.Text = chiffre3d
                            calculseul03.chiffre4.Text = chiffre1g
                        Else
                            calculseul03.chiffre3.Text = chiffre1g
                            calculseul03.chiffre4.Text = chiffre3d
                        End If
                        calculseul03.signe2.Text = ":"
                    End If
                End If

                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''3ème chiffre'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                If trh3 = 1 Then
                    If (operation = 1) Then   'addition
                        calculseul03.chiffre5.Text = chiffre4g
                        calculseul03.chiffre6.Text = chiffre1d
                        calculseul03.signe3.Text = "+"


                    ElseIf (operation = 2) Then   ' soustraction
                        If (chiffre4g > chiffre1d) Then
                            calculseul03.chiffre5.Text = chiffre4g
                            calculseul03.chiffre6.Text = chiffre1d

                        Else
                            calculseul03.chiffre5.Text = chiffre1d
                            calculseul03.chiffre6.Text = chiffre4g

                        End If
                        calculseul03.signe3.Text = "-"

                    ElseIf (operation = 3) Then   ' multiplication
                        ' Row 3 shuffles its operand order with the same coin toss as the other
                        ' multiplication rows.
                        Randomize()
                        mul = Int((Rnd() * 2) + 1)
                        If mul = 1 Then

                            calculseul03.chiffre5.Text = chiffre4g
                            calculseul03.chiffre6.Text = chiffre1d

                        Else
                            calculseul03.chiffre5.Text = chiffre1d
                            calculseul03.chiffre6.Text = chiffre4g
                        End If
                        calculseul03.signe3.Text = "x"

                    ElseIf (operation = 4) Then  ' division

                        If chiffre4g > chiffre1d Then
                            calculseul03.chiffre5.Text = chiffre4g
                            calculseul03.chiffre6.Text = chiffre1d


                        Else
                            calculseul03.chiffre5.Text = chiffre1d
                            calculseul03.chiffre6.Text = chiffre4g
                        End If
                        calculseul03.signe3.Text = ":"
                    End If
                End If

                'vider ce qui n'existe plus
                If trd3 = 0 Then
                    calculseul03.chiffre3.Text = ("/")
                    calculseul03.chiffre4.Text = ("/")
                    calculseul03.resultat2.Text = ("/")
                    calculseul03.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul03.chiffre5.Text = ("/")
                    calculseul03.chiffre6.Text = ("/")
                    calculseul03.resultat3.Text = ("/")
                    calculseul03.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul03.total.Text = ("/")
                    calculseul03.total.Enabled = False
                End If

                ' The multiplier prefixes follow the same rule as the other forms, keyed on trd3
                ' and trh3.
                If chiffremultiple = 1 Then
                    calculseul03.m1.Text = nombrechiffre & " x"
                    calculseul03.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculseul03.m3.Text = nombrechiffre & " x"
                        calculseul03.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul03.m5.Text = nombrechiffre & " x"
                        calculseul03.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If
        'permet de réinitialiser le triangle lorsque il n'y a pas eu de socle accroché à la réponse

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No scenario docked, for example because the drop was too low or no slot was within
            ' 10 px, so the triangle returns to triangle47_1's position.
            triangle47_2.Top = triangle47_1.Top
            triangle47_2.Left = triangle47_1.Left
        End If


        ' This point is reached only when no colour or overlap rule ended the handler earlier.
        ' Each successful dock adds one, so a counter at 4 becomes 5 and compteur shows "5".
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
