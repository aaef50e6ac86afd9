' Handles the mouse release on the piece triangle44_3 in the jeua2 form: a right release swaps it
' for triangle44_4, and any other release tries to snap the piece against a disabled (placed)
' piece in Panel1. Three snap modes are tried in order, and a later mode runs only if the earlier
' ones found no anchor: the anchor is on the left (piece put 30 px to its right), the anchor is on
' the right (piece put 30 px to its left), or the anchor is below (piece put 53 px above it). Each
' mode snaps to the anchor within a ±10 px window, then looks for more neighbours at exact
' offsets, then tests for overlap with odd-suffixed pieces. A colour mismatch or an overlap sends
' the piece back to triangle44_2's position and ends the handler. A successful snap opens a
' calculseul window prefilled with number pairs and bumps a counter. All the data moves through
' shared form fields, so couleur1 must be set just before couleur_triangle runs and chiffre just
' before chiffrage runs.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle44_3. e.button is compared as a number: 2 is
    ''' handled as the right button and 1 as the left, and any value other than 2 goes on to the
    ''' placement logic. Apart from the event argument, everything it reads and writes is a
    ''' form-level field, such as the tr flags, the chiffre values, operation and compteurtriangle.
    ''' </summary>
    Private Sub triangle44_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_3.MouseUpEvent
        'Restaurer la vue initiale
        If e.button = 2 Then 'LorsqueOn appuie sur le bouton droit 
            ' A right click hides this piece and brings triangle44_4 forward in its place. The
            ' placement checks below do not run on triangle44_3 after a right release.
            triangle44_3.Visible = False
            ' Showing triangle44_4 and calling BringToFront puts it on top of Panel1's z-order, so
            ' it is the piece the user interacts with next while triangle44_3 stays hidden.
            triangle44_4.Visible = True
            triangle44_4.BringToFront()
            ' Leaving here also skips the flag resets below, so the tr flags and chiffre fields
            ' keep whatever the previous release left in them.
            Exit Sub
        End If
        'sauvergarder la position du triangle
        If e.button = 1 Then
            ' Only a left release clears _mouseDown. A release with any other non-right button
            ' still runs the placement checks and leaves the flag as it was.
            _mouseDown = False
        End If

        'En donnant la valeurs initial des trois triangles
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own fixed numbers that get paired with neighbours' numbers in the
        ' calculator. chiffre1g pairs with a number taken from a piece on the left (chiffre2d or
        ' chiffre3d). chiffre1d pairs with one from a piece on the right (chiffre3g or chiffre2g).
        ' chiffre1b pairs with one from a piece below (chiffre4h or chiffre2h).
        chiffre1g = 6
        chiffre1d = 2
        chiffre1b = 3

        ' Builds each candidate name from triangle1_2 to triangle61_6 with an even suffix and
        ' scans all of Panel1.Controls for it. That is 61 × 3 names, each costing a full pass over
        ' the panel. Only even-suffixed pieces can be anchors here, which also keeps triangle44_3
        ' from matching itself.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The Top test keeps only
                        ' pieces whose top lies above socle1 by more than one triangle1_1 height;
                        ' lower pieces cannot act as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the rest, so triangle12_4 gives couleur1 = "coul12_4d". couleur is
                            ' tested straight after couleur_triangle runs, so couleur1 must be set
                            ' first.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a ±10 px window on both axes around the spot 30 px to the
                            ' right of the anchor. Example: an anchor at Left 100, Top 100 and a
                            ' release at Left 137, Top 105 give 137 − 130 = 7 and 105 − 100 = 5.
                            ' Both are within 10, so the piece snaps to Left 130, Top 100.
                            If triangle44_3.Top - ctrl.Top <= 10 And triangle44_3.Top - ctrl.Top >= -10 And triangle44_3.Left - (ctrl.Left + 30) <= 10 And triangle44_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 1 and 4 on the anchor's d side accept this
                                ' piece; any other code rejects the drop.
                                If couleur = 1 Or couleur = 4 Then
                                    'récuperer le chiffre à coté du triangle pour le mettre à côte du triangle virtuel
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is set just before chiffrage runs, and chiffred is
                                    ' read right after. Copying it into chiffre2d keeps the value
                                    ' for the calculator before the neighbour searches call
                                    ' chiffrage again.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle44_3.Top = ctrl.Top
                                    triangle44_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, because every scan
                                    ' in this handler counts only disabled controls. From here on
                                    ' it also shows up in its own overlap test, which is why that
                                    ' test excludes its name.
                                    triangle44_3.Enabled = False
                                    ' trg1 = 1 selects the left-anchor mode and keeps the right
                                    ' and above modes below from running.
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece goes back to where
                                    ' triangle44_2 sits and the handler ends, so no calculator
                                    ' opens and the counter is not bumped.
                                    triangle44_3.Top = triangle44_2.Top
                                    triangle44_3.Left = triangle44_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next ctrl
            Next b
        Next a
        ' The neighbour searches use exact equality rather than a window because the snap has just
        ' put the piece on the anchor's grid. This one looks for a placed piece 30 px to the right
        ' at the same Top and checks its g side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with the piece snapped to Left 130, Top 100, only a
                                ' disabled control at exactly Left 160, Top 100 counts as the
                                ' right neighbour.
                                If triangle44_3.Left + 30 = ctrl2.Left And triangle44_3.Top = ctrl2.Top Then 'Si les axes gauche-droite se superposent?
                                    ' Codes 1 to 4 are all accepted on the g side. Any other code
                                    ' undoes the drop, and Enabled goes back to True because the
                                    ' snap had already disabled the piece.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        'récuperer le chiffre à coté du triangle pour le mettre à côte du triangle virtuel
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with chiffre1d in the calculator's
                                        ' second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle44_3.Top = triangle44_2.Top
                                        triangle44_3.Left = triangle44_2.Left
                                        triangle44_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This search looks for a placed piece 53 px lower at the same Left, directly below the
        ' piece; its h side must carry colour code 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: with the piece at Top 100, Left 130, only a control at
                                ' exactly Top 153, Left 130 qualifies.
                                If triangle44_3.Top + 53 = ctrl3.Top And triangle44_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        'récuperer le chiffre à coté du triangle pour le mettre à côte du triangle virtuel
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h fills the calculator's third row, paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle44_3.Top = triangle44_2.Top
                                        triangle44_3.Left = triangle44_2.Left
                                        triangle44_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The overlap test runs over the odd-suffixed names from triangle1_1 to triangle61_5. If a
        ' disabled one sits at exactly the piece's Top and Left, the drop is undone. It runs even
        ' when trg1 is 0, and then it compares against the unsnapped release position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because h = 44 and i = 3 build triangle44_3
                            ' itself, which is disabled after a snap and would always match its
                            ' own position.
                            If triangle44_3.Top = ctrl4.Top And triangle44_3.Left = ctrl4.Left And ctrl4.Name <> "triangle44_3" Then
                                triangle44_3.Enabled = True
                                triangle44_3.Top = triangle44_2.Top
                                triangle44_3.Left = triangle44_2.Left
                                triangle44_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'Si la base est cliqué et qu'elle est à gauche ou droite
        If trg1 = 1 Then
            ' A new calculseul window is created for each successful snap and shown without
            ' waiting, and its fields are filled after Show. The first row always holds the anchor
            ' pair, here chiffre2d with chiffre1g.
            Dim calculette As New calculseul
            calculette.Show()

            ' operation picks the arithmetic for every row. 1 is addition in a fixed order, 2 is
            ' subtraction with the larger number first, 3 is multiplication in a random order, and
            ' 4 is division with the larger number first. For any other value the operand and sign
            ' fields keep what calculseul starts with.
            If operation = 1 Then
                calculette.chiffre1.Text = chiffre2d
                calculette.chiffre2.Text = chiffre1g
                calculette.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d 8 and chiffre1g 6 show 8 − 6, while chiffre2d 4 shows 6 − 4.
                ' On a tie the Else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calculette.chiffre1.Text = chiffre2d
                    calculette.chiffre2.Text = chiffre1g
                Else
                    calculette.chiffre1.Text = chiffre1g
                    calculette.chiffre2.Text = chiffre2d
                End If
                calculette.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3) and Int gives 1 or 2, which picks the operand order
                ' with roughly even odds.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    calculette.chiffre1.Text = chiffre2d
                    calculette.chiffre2.Text = chiffre1g
                Else
                    calculette.chiffre1.Text = chiffre1g
                    calculette.chiffre2.Text = chiffre2d
                End If
                calculette.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, with ":" as the sign.
                If chiffre2d > chiffre1g Then
                    calculette.chiffre1.Text = chiffre2d
                    calculette.chiffre2.Text = chiffre1g
                Else
                    calculette.chiffre1.Text = chiffre1g
                    calculette.chiffre2.Text = chiffre2d
                End If
                calculette.signe1.Text = ":"
            End If
            ' The second row is filled only when a right neighbour was found; when trd1 = 0,
            ' slashes are written further down instead.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculette.chiffre3.Text = chiffre3g
                    calculette.chiffre4.Text = chiffre1d
                    calculette.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculette.chiffre3.Text = chiffre3g
                        calculette.chiffre4.Text = chiffre1d
                    Else
                        calculette.chiffre3.Text = chiffre1d
                        calculette.chiffre4.Text = chiffre3g
                    End If
                    calculette.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculette.chiffre3.Text = chiffre3g
                        calculette.chiffre4.Text = chiffre1d
                    Else
                        calculette.chiffre3.Text = chiffre1d
                        calculette.chiffre4.Text = chiffre3g
                    End If
                    calculette.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculette.chiffre3.Text = chiffre3g
                        calculette.chiffre4.Text = chiffre1d
                    Else
                        calculette.chiffre3.Text = chiffre1d
                        calculette.chiffre4.Text = chiffre3g
                    End If
                    calculette.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only when a piece below was found, pairing chiffre4h with
            ' chiffre1b under the same operation rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculette.chiffre5.Text = chiffre4h
                    calculette.chiffre6.Text = chiffre1b
                    calculette.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculette.chiffre5.Text = chiffre4h
                        calculette.chiffre6.Text = chiffre1b
                    Else
                        calculette.chiffre5.Text = chiffre1b
                        calculette.chiffre6.Text = chiffre4h
                    End If
                    calculette.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculette.chiffre5.Text = chiffre4h
                        calculette.chiffre6.Text = chiffre1b
                    Else
                        calculette.chiffre5.Text = chiffre1b
                        calculette.chiffre6.Text = chiffre4h
                    End If
                    calculette.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculette.chiffre5.Text = chiffre4h
                        calculette.chiffre6.Text = chiffre1b
                    Else
                        calculette.chiffre5.Text = chiffre1b
                        calculette.chiffre6.Text = chiffre4h
                    End If
                    calculette.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows "/" in both operands and the result, and its result
            ' box is disabled so nothing can be entered there.
            If trd1 = 0 Then
                calculette.chiffre3.Text = "/"
                calculette.chiffre4.Text = "/"
                calculette.resultat2.Text = "/"
                calculette.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculette.chiffre5.Text = "/"
                calculette.chiffre6.Text = "/"
                calculette.resultat3.Text = "/"
                calculette.resultat3.Enabled = False
            End If
            ' When neither extra row is used, only the first row remains, so the total box is
            ' marked and disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calculette.total.Text = "/"
                calculette.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used operand gets a label of nombrechiffre followed
            ' by " x"; for example, nombrechiffre 3 shows "3 x". m1 and m2 always belong to the
            ' first row, while m3 to m6 are labelled only for rows that were filled.
            If chiffremultiple = 1 Then
                calculette.m1.Text = (nombrechiffre) & " x"
                calculette.m2.Text = (nombrechiffre) & " x"
                If trd1 = 1 Then
                    calculette.m3.Text = (nombrechiffre) & " x"
                    calculette.m4.Text = (nombrechiffre) & " x"
                End If
                If trh1 = 1 Then
                    calculette.m5.Text = (nombrechiffre) & " x"
                    calculette.m6.Text = (nombrechiffre) & " x"
                End If
            End If
        End If


        'CALCUL DES TRIANGLES POUR UNE BASE POSITIONNER à DROITE
        If trg1 = 0 Then
            ' The right-anchor mode runs only when no left anchor snapped. The anchor is a placed
            ' even-suffixed piece to the right, and this piece goes 30 px to its left.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's g side is looked up; for example, triangle5_2
                                ' gives "coul5_2g".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 200, Top 80 and a release at Left
                                ' 165, Top 86 give 165 − 170 = −5 and 86 − 80 = 6. Both are within
                                ' 10, so the piece snaps to Left 170, Top 80.
                                If triangle44_3.Top - ctrl.Top <= 10 And triangle44_3.Top - ctrl.Top >= -10 And triangle44_3.Left - (ctrl.Left - 30) <= 10 And triangle44_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 1 to 4 on the anchor's g side are accepted; any other
                                    ' code sends the piece back and ends the handler.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle44_3.Top = ctrl.Top
                                        triangle44_3.Left = ctrl.Left - 30
                                        triangle44_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle44_3.Top = triangle44_2.Top
                                        triangle44_3.Left = triangle44_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next ctrl
                Next b
            Next a
            ' This looks for a placed piece exactly 30 px to the left at the same Top. Its d side
            ' must be 1 or 4, and its number becomes chiffre3d, which is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"


                                    couleur_triangle()
                                    If triangle44_3.Left - 30 = ctrl2.Left And triangle44_3.Top = ctrl2.Top Then 'Si les axes gauche-droite se superposent?

                                        If couleur = 1 Or couleur = 4 Then
                                            'récuperer le chiffre à coté du triangle pour le mettre à côte du triangle virtuel
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle44_3.Top = triangle44_2.Top
                                            triangle44_3.Left = triangle44_2.Left
                                            triangle44_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This looks for the piece directly below, 53 px lower at the same Left, with h code 2
            ' or 4. It reuses chiffre4h, just as the left-anchor mode does.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle44_3.Top + 53 = ctrl3.Top And triangle44_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            'récuperer le chiffre à coté du triangle pour le mettre à côte du triangle virtuel
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else
                                            triangle44_3.Top = triangle44_2.Top
                                            triangle44_3.Left = triangle44_2.Left
                                            triangle44_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same exact-position overlap test, now run against the right-snapped
            ' position; the name check again keeps the piece from matching itself.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_3.Top = ctrl4.Top And triangle44_3.Left = ctrl4.Left And ctrl4.Name <> "triangle44_3" Then
                                    triangle44_3.Enabled = True
                                    triangle44_3.Top = triangle44_2.Top
                                    triangle44_3.Left = triangle44_2.Left
                                    triangle44_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'Si la base est cliqué et qu'elle est à gauche ou droite
            If trg2 = 1 Then
                ' The calculator's first row in this mode pairs the right anchor's number
                ' chiffre2g with chiffre1d.
                Dim calculette As New calculseul
                calculette.Show()

                If operation = 1 Then
                    calculette.chiffre1.Text = chiffre2g
                    calculette.chiffre2.Text = chiffre1d
                    calculette.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g 9 and chiffre1d 2 show 9 − 2, while chiffre2g 1 shows 2 −
                    ' 1.
                    If chiffre2g > chiffre1d Then
                        calculette.chiffre1.Text = chiffre2g
                        calculette.chiffre2.Text = chiffre1d
                    Else
                        calculette.chiffre1.Text = chiffre1d
                        calculette.chiffre2.Text = chiffre2g
                    End If
                    calculette.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculette.chiffre1.Text = chiffre2g
                        calculette.chiffre2.Text = chiffre1d

                    Else
                        calculette.chiffre1.Text = chiffre1d
                        calculette.chiffre2.Text = chiffre2g
                    End If
                    calculette.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculette.chiffre1.Text = chiffre2g
                        calculette.chiffre2.Text = chiffre1d
                    Else
                        calculette.chiffre1.Text = chiffre1d
                        calculette.chiffre2.Text = chiffre2g
                    End If
                    calculette.signe1.Text = ":"
                End If
                ' The second row pairs the left neighbour's chiffre3d with chiffre1g, using the
                ' same operation rules as the first row.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculette.chiffre3.Text = chiffre3d
                        calculette.chiffre4.Text = chiffre1g
                        calculette.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculette.chiffre3.Text = chiffre3d
                            calculette.chiffre4.Text = chiffre1g
                        Else
                            calculette.chiffre3.Text = chiffre1g
                            calculette.chiffre4.Text = chiffre3d
                        End If
                        calculette.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculette.chiffre3.Text = chiffre3d
                            calculette.chiffre4.Text = chiffre1g
                        Else
                            calculette.chiffre3.Text = chiffre1g
                            calculette.chiffre4.Text = chiffre3d
                        End If
                        calculette.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculette.chiffre3.Text = chiffre3d
                            calculette.chiffre4.Text = chiffre1g
                        Else
                            calculette.chiffre3.Text = chiffre1g
                            calculette.chiffre4.Text = chiffre3d
                        End If
                        calculette.signe2.Text = ":"
                    End If
                End If
                ' The third row pairs the number from the piece below with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculette.chiffre5.Text = chiffre4h
                        calculette.chiffre6.Text = chiffre1b
                        calculette.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculette.chiffre5.Text = chiffre4h
                            calculette.chiffre6.Text = chiffre1b
                        Else
                            calculette.chiffre5.Text = chiffre1b
                            calculette.chiffre6.Text = chiffre4h
                        End If
                        calculette.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculette.chiffre5.Text = chiffre4h
                            calculette.chiffre6.Text = chiffre1b
                        Else
                            calculette.chiffre5.Text = chiffre1b
                            calculette.chiffre6.Text = chiffre4h
                        End If
                        calculette.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculette.chiffre5.Text = chiffre4h
                            calculette.chiffre6.Text = chiffre1b
                        Else
                            calculette.chiffre5.Text = chiffre1b
                            calculette.chiffre6.Text = chiffre4h
                        End If
                        calculette.signe3.Text = ":"
                    End If
                End If
                ' Rows with no neighbour are blanked with slashes and their result boxes disabled,
                ' as in the left-anchor mode.
                If trd2 = 0 Then
                    calculette.chiffre3.Text = "/"
                    calculette.chiffre4.Text = "/"
                    calculette.resultat2.Text = "/"
                    calculette.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculette.chiffre5.Text = "/"
                    calculette.chiffre6.Text = "/"
                    calculette.resultat3.Text = "/"
                    calculette.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculette.total.Text = "/"
                    calculette.total.Enabled = False
                End If
                ' Multiplier labels appear only when chiffremultiple is 1, and only for rows that
                ' hold numbers.
                If chiffremultiple = 1 Then
                    calculette.m1.Text = (nombrechiffre) & " x"
                    calculette.m2.Text = (nombrechiffre) & " x"
                    If trd2 = 1 Then
                        calculette.m3.Text = (nombrechiffre) & " x"
                        calculette.m4.Text = (nombrechiffre) & " x"
                    End If
                    If trh2 = 1 Then
                        calculette.m5.Text = (nombrechiffre) & " x"
                        calculette.m6.Text = (nombrechiffre) & " x"
                    End If
                End If
            End If
        End If

        'CALCUL POUR UN TRIANGLE  positionner à gauche ou à droite
        If trg1 = 0 And trg2 = 0 Then 'Si la base est tiré on ne peut pas tirer le deuxieme rectangle
            ' The above-anchor mode runs only when neither side mode snapped. The anchor is a
            ' placed even-suffixed piece below this one, and its h side must be 2 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The +53 makes the target the spot 53 px above the anchor.
                                ' Example: an anchor at Top 300, Left 120 and a release at Top
                                ' 240, Left 125 give 240 − 300 + 53 = −7 and 125 − 120 = 5. Both
                                ' are within 10, so the piece snaps to Top 247, Left 120.
                                If triangle44_3.Top - ctrl.Top + 53 <= 10 And triangle44_3.Top - ctrl.Top + 53 >= -10 And triangle44_3.Left - ctrl.Left <= 10 And triangle44_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle44_3.Top = ctrl.Top - 53
                                        triangle44_3.Left = ctrl.Left
                                        triangle44_3.Enabled = False
                                        ' trg3 = 1 enables the neighbour searches and the
                                        ' calculator for this mode.
                                        trg3 = 1
                                    Else
                                        triangle44_3.Top = triangle44_2.Top
                                        triangle44_3.Left = triangle44_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This looks for a placed piece exactly 30 px to the left at the same Top. Its d code
            ' must be 1 or 4, and its number goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle44_3.Left - 30 = ctrl2.Left And triangle44_3.Top = ctrl2.Top Then 'Si les axes gauche-droite se superposent?
                                        If couleur = 1 Or couleur = 4 Then
                                            'récuperer le chiffre à coté du triangle pour le mettre à côte du triangle virtuel
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle44_3.Top = triangle44_2.Top
                                            triangle44_3.Left = triangle44_2.Left
                                            triangle44_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This looks for a placed piece exactly 30 px to the right. Its g code may be 1 to 4,
            ' and it also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle44_3.Left + 30 = ctrl3.Left And triangle44_3.Top = ctrl3.Top Then 'Si les axes gauche-droite se superposent?
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            'récuperer le chiffre à coté du triangle pour le mettre à côte du triangle virtuel
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle44_3.Top = triangle44_2.Top
                                            triangle44_3.Left = triangle44_2.Left
                                            triangle44_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap test is repeated for the position snapped above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_3.Top = ctrl4.Top And triangle44_3.Left = ctrl4.Left And ctrl4.Name <> "triangle44_3" Then
                                    triangle44_3.Enabled = True
                                    triangle44_3.Top = triangle44_2.Top
                                    triangle44_3.Left = triangle44_2.Left
                                    triangle44_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'Si la base est cliqué et qu'elle est en bas
            If trg3 = 1 Then
                ' The calculator's first row in this mode pairs the anchor's number chiffre2h with
                ' chiffre1b.
                Dim calculette As New calculseul
                calculette.Show()

                If operation = 1 Then
                    calculette.chiffre1.Text = chiffre2h
                    calculette.chiffre2.Text = chiffre1b
                    calculette.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculette.chiffre1.Text = chiffre2h
                        calculette.chiffre2.Text = chiffre1b
                    Else
                        calculette.chiffre1.Text = chiffre1b
                        calculette.chiffre2.Text = chiffre2h
                    End If
                    calculette.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculette.chiffre1.Text = chiffre2h
                        calculette.chiffre2.Text = chiffre1b
                    Else
                        calculette.chiffre1.Text = chiffre1b
                        calculette.chiffre2.Text = chiffre2h
                    End If
                    calculette.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculette.chiffre1.Text = chiffre2h
                        calculette.chiffre2.Text = chiffre1b
                    Else
                        calculette.chiffre1.Text = chiffre1b
                        calculette.chiffre2.Text = chiffre2h
                    End If
                    calculette.signe1.Text = ":"
                End If
                ' The second row pairs chiffre3d with chiffre1g whenever trd3 was set by either
                ' side search.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculette.chiffre3.Text = chiffre3d
                        calculette.chiffre4.Text = chiffre1g
                        calculette.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculette.chiffre3.Text = chiffre3d
                            calculette.chiffre4.Text = chiffre1g
                        Else
                            calculette.chiffre3.Text = chiffre1g
                            calculette.chiffre4.Text = chiffre3d
                        End If
                        calculette.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculette.chiffre3.Text = chiffre3d
                            calculette.chiffre4.Text = chiffre1g
                        Else
                            calculette.chiffre3.Text = chiffre1g
                            calculette.chiffre4.Text = chiffre3d
                        End If
                        calculette.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculette.chiffre3.Text = chiffre3d
                            calculette.chiffre4.Text = chiffre1g
                        Else
                            calculette.chiffre3.Text = chiffre1g
                            calculette.chiffre4.Text = chiffre3d
                        End If
                        calculette.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculette.chiffre5.Text = chiffre4h
                        calculette.chiffre6.Text = chiffre1b
                        calculette.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculette.chiffre5.Text = chiffre4h
                            calculette.chiffre6.Text = chiffre1b
                        Else
                            calculette.chiffre5.Text = chiffre1b
                            calculette.chiffre6.Text = chiffre4h
                        End If
                        calculette.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculette.chiffre5.Text = chiffre4h
                            calculette.chiffre6.Text = chiffre1b
                        Else
                            calculette.chiffre5.Text = chiffre1b
                            calculette.chiffre6.Text = chiffre4h
                        End If
                        calculette.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculette.chiffre5.Text = chiffre4h
                            calculette.chiffre6.Text = chiffre1b
                        Else
                            calculette.chiffre5.Text = chiffre1b
                            calculette.chiffre6.Text = chiffre4h
                        End If
                        calculette.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are filled with "/" and their result boxes disabled, and the total
                ' is disabled when both extra rows are absent.
                If trd3 = 0 Then
                    calculette.chiffre3.Text = "/"
                    calculette.chiffre4.Text = "/"
                    calculette.resultat2.Text = "/"
                    calculette.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculette.chiffre5.Text = "/"
                    calculette.chiffre6.Text = "/"
                    calculette.resultat3.Text = "/"
                    calculette.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculette.total.Text = "/"
                    calculette.total.Enabled = False
                End If
                ' As in the other modes, multiplier labels go only on the first row and on the
                ' rows that were filled.
                If chiffremultiple = 1 Then
                    calculette.m1.Text = (nombrechiffre) & " x"
                    calculette.m2.Text = (nombrechiffre) & " x"
                    If trd3 = 1 Then
                        calculette.m3.Text = (nombrechiffre) & " x"
                        calculette.m4.Text = (nombrechiffre) & " x"
                    End If
                    If trh3 = 1 Then
                        calculette.m5.Text = (nombrechiffre) & " x"
                        calculette.m6.Text = (nombrechiffre) & " x"
                    End If
                End If
            End If
        End If
        'compteur de triangle tirer par l'utilisateur
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter grows by one for each release that snapped the piece in some mode and
            ' was not undone, because every rejection leaves through Exit Sub before reaching this
            ' point. compteur then shows the new count.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = (compteurtriangle)

        End If
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' With no anchor found in any mode, the piece goes back to triangle44_2's position.
            ' Enabled is left as it is because no snap disabled the piece.
            triangle44_3.Top = triangle44_2.Top
            triangle44_3.Left = triangle44_2.Left
        End If
    End Sub
End Class
