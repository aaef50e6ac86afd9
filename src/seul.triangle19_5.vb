' Handles the mouse release on the piece triangle19_5. A right release swaps it for triangle19_6.
' Any other release tries to snap it beside a piece already placed on Panel1: first 30 px to that
' piece's right, then 30 px to its left, then 53 px above it, each within 10 px. Side
' compatibility comes from couleur_triangle and side numbers from chiffrage, passed through shared
' fields (couleur1/couleur, chiffre/chiffreg/chiffred/chiffreh). A mismatch or an overlap sends
' the piece back to triangle19_2's spot. On success a new calculseul form shows one calculation
' per touching side, and the placement counter rises.
Partial Public Class seul
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs on every button release over triangle19_5. Only the right button is filtered out early.
    ''' A left release, or any other button, continues into the placement logic below, but only a
    ''' left release clears _mouseDown.
    ''' </summary>
    Private Sub triangle19_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle19_5.MouseUpEvent

        ' The rest of the handler does not run after a right release, so after this swap the checks
        ' below do not test triangle19_5.
        If e.button = vbRightButton Then
            ' Instead of placing the piece, a right release hides it and shows triangle19_6 at
            ' whatever position that control already has. BringToFront puts the shown control
            ' above overlapping controls in the z-order.
            triangle19_5.Visible = False
            triangle19_6.Visible = True
            triangle19_6.BringToFront()
            Exit Sub
        End If

        If e.button = vbLeftButton Then
            _mouseDown = False ' rendre la souris déplaçable

        End If

        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are fixed numbers for this piece's three sides: chiffre1g and chiffre1d are 2, and
        ' chiffre1b is 9. Each one is paired with the number read from the neighbour side it
        ' touches. For example, in the first anchoring chiffre1g is paired with chiffre2d.
        chiffre1g = 2
        chiffre1d = 2
        chiffre1b = 9

        'pendant le deplacement vers le chevalet on fait le chiffrage de chaque chiffre ( en comparant si donne la diffence ou l'addition et on trouve le plus grand nombre le chiffrer dans le bon ordre ) 
        'on garde les trois chiffres trer dans l'ordre 1g puis 1d puis 1H 
        'admetons on a sur le chevalet chiffre1g = 2
        'chiffre1d = 3
        'chiffre1b = 4  
        'bon resultat trg1=1
        'pas d'erreur trd1= 0
        '-  trh1=0

        For a = 1 To 61
            ' Only even-numbered pieces (_2, _4, _6) of rows 1 to 61 are candidate anchors here.
            ' The overlap test further down looks only at the odd-numbered ones.
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b
                ' Each generated name is matched by a full scan of Panel1.Controls. That makes 61
                ' × 3 scans of the panel for every one of these searches.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must be disabled, the same state this handler gives
                        ' triangle19_5 once it snaps. Its top must also lie more than one piece
                        ' height (triangle1_1.Height) above socle1's top, so pieces still near the
                        ' base are ignored.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight characters of "triangle", so
                            ' "triangle12_6" gives "coul12_6d". The final letter picks which side
                            ' of the candidate is queried, here its d side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur1 is set just before this call and couleur is tested after
                            ' it, so those two fields carry the query and its answer. The call
                            ' runs for every disabled candidate, even ones far from the dropped
                            ' piece.
                            couleur_triangle()

                            ' This is the tolerance test: both offsets from the spot 30 px right
                            ' of the candidate must be within ±10 px. Example: a candidate at Left
                            ' 200, Top 100 and a drop at Left 236, Top 95 give 236 - 230 = 6 and
                            ' 95 - 100 = -5. Both are in range, so the piece snaps to Left 230,
                            ' Top 100.
                            If triangle19_5.Top - ctrl.Top <= 10 And triangle19_5.Top - ctrl.Top >= -10 And triangle19_5.Left - (ctrl.Left + 30) <= 10 And triangle19_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only answers 3 or 4 let the candidate's d side accept this
                                ' piece. Any other answer from a close candidate sends the piece
                                ' back.
                                If couleur = 3 Or couleur = 4 Then ' bouge un chiffre a 2 gauche 1 en haut 

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" ' rend "coul3_4d" par exemple

                                    ' chiffrage takes the name in chiffre and leaves its result in
                                    ' chiffred. The value is copied into chiffre2d at once because
                                    ' later chiffrage calls reuse the same fields.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The piece is snapped to the exact offset rather than left
                                    ' where it was dropped. The neighbour checks below compare
                                    ' with exact equality (Left + 30, Top + 53), so a piece a few
                                    ' pixels off would never match them. Disabling it makes it
                                    ' look placed, like the candidates it was compared with.
                                    triangle19_5.Top = ctrl.Top
                                    triangle19_5.Left = ctrl.Left + 30
                                    triangle19_5.Enabled = False

                                    trg1 = 1 ' le chiffre a gauche est trouver 
                                Else
                                    ' A close but incompatible candidate returns the piece to
                                    ' triangle19_2's position and ends the handler. No other
                                    ' anchoring is tried and the counter is not raised.
                                    triangle19_5.Top = triangle19_2.Top
                                    triangle19_5.Left = triangle19_2.Left
                                    Exit Sub

                                End If

                            End If
                        End If

                    End If
                Next

            Next b
        Next a

        ' Once anchored, this looks for a placed piece exactly 30 px to the right at the same
        ' height. That piece's g side must answer 1 or 4, and its number is later paired with this
        ' piece's chiffre1d.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The g suffix makes couleur_triangle answer about the neighbour's
                                ' left side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()


                                ' This uses exact equality with no tolerance, so only a neighbour
                                ' lying precisely on the 30 px offset counts.
                                If triangle19_5.Left + 30 = ctrl2.Left And triangle19_5.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' An incompatible right neighbour undoes the placement.
                                        ' The position goes back to triangle19_2's and Enabled is
                                        ' restored to True, since the piece was disabled when it
                                        ' snapped. Exiting here also skips the form and the
                                        ' counter.
                                        triangle19_5.Top = triangle19_2.Top
                                        triangle19_5.Left = triangle19_2.Left
                                        triangle19_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If

                    Next
                Next

            Next

        End If

        ' Next it looks for a placed piece exactly 53 px lower at the same Left. Its h side must
        ' answer 2 or 4, and its number (chiffre4h) is paired with chiffre1b in row 3.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                If triangle19_5.Top + 53 = ctrl3.Top And triangle19_5.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else

                                        ' A mismatch below is undone the same way as a mismatch on
                                        ' the right, re-enabling the piece before leaving.
                                        triangle19_5.Top = triangle19_2.Top
                                        triangle19_5.Left = triangle19_2.Left
                                        triangle19_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If

                    Next
                Next

            Next

        End If
        ' fin du chiffrage du triangle
        'verifie si il y a pas deux triangle en meme temps 
        For h = 1 To 61 Step 1  ' des triangles
            ' This overlap test covers the odd-numbered pieces (_1, _3, _5). If any other disabled
            ' one sits at exactly the snapped position, the drop is undone. The name comparison
            ' excludes triangle19_5 itself, which is odd-numbered and is now disabled.
            For i = 1 To 5 Step 2  ' des chiffres

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle19_5.Top = ctrl4.Top And triangle19_5.Left = ctrl4.Left And ctrl4.Name <> "triangle19_5" Then
                                ' Enabled is set back to True so the piece can be picked up again.
                                ' Exiting skips the calculation form and the counter.
                                triangle19_5.Enabled = True
                                triangle19_5.Top = triangle19_2.Top
                                triangle19_5.Left = triangle19_2.Left
                                triangle19_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next i
        Next h

        'ouvre calcul seul
        If trg1 = 1 Then

            ' Nouvelle instance du deuxieme form (calcul seul)
            Dim nouvelleform As New calculseul
            ' le deuxieme form se montre
            nouvelleform.Show()

            Timer2.Enabled = True

            valide.Text = "1"

            ' Row 1 pairs the anchor's number (chiffre2d) with this piece's chiffre1g. operation
            ' selects the sign: 1 is +, 2 is -, 3 is x and 4 is :. Any other value leaves the
            ' row's texts as the new form created them.
            If operation = 1 Then
                nouvelleform.chiffre1.Text = chiffre2d
                nouvelleform.chiffre2.Text = chiffre1g
                nouvelleform.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' The larger value goes first. Example: with chiffre2d = 7 and chiffre1g = 2 the
                ' row reads 7 - 2. With chiffre2d = 1 it reads 2 - 1. On equal values the Else
                ' branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    nouvelleform.chiffre1.Text = chiffre2d
                    nouvelleform.chiffre2.Text = chiffre1g

                Else

                    nouvelleform.chiffre1.Text = chiffre1g
                    nouvelleform.chiffre2.Text = chiffre2d
                End If
                nouvelleform.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Rnd returns a value below 1, so Int(2 * Rnd() + 1) is 1 or 2 with equal odds,
                ' and that picks which number is shown first. Randomize reseeds from the system
                ' timer on every call.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    nouvelleform.chiffre1.Text = chiffre2d
                    nouvelleform.chiffre2.Text = chiffre1g
                Else
                    nouvelleform.chiffre1.Text = chiffre1g
                    nouvelleform.chiffre2.Text = chiffre2d
                End If


                nouvelleform.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same larger-first rule as subtraction.
                If chiffre2d > chiffre1g Then
                    nouvelleform.chiffre1.Text = chiffre2d
                    nouvelleform.chiffre2.Text = chiffre1g

                Else

                    nouvelleform.chiffre1.Text = chiffre1g
                    nouvelleform.chiffre2.Text = chiffre2d
                End If
                nouvelleform.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right neighbour was found. It pairs that neighbour's g
            ' number (chiffre3g) with chiffre1d under the same per-operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    nouvelleform.chiffre3.Text = chiffre3g
                    nouvelleform.chiffre4.Text = chiffre1d
                    nouvelleform.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        nouvelleform.chiffre3.Text = chiffre3g
                        nouvelleform.chiffre4.Text = chiffre1d

                    Else

                        nouvelleform.chiffre3.Text = chiffre1d
                        nouvelleform.chiffre4.Text = chiffre3g

                    End If
                    nouvelleform.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouvelleform.chiffre3.Text = chiffre3g
                        nouvelleform.chiffre4.Text = chiffre1d
                    Else
                        nouvelleform.chiffre3.Text = chiffre1d
                        nouvelleform.chiffre4.Text = chiffre3g

                    End If

                    nouvelleform.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        nouvelleform.chiffre3.Text = chiffre3g
                        nouvelleform.chiffre4.Text = chiffre1d

                    Else

                        nouvelleform.chiffre3.Text = chiffre1d
                        nouvelleform.chiffre4.Text = chiffre3g
                    End If
                    nouvelleform.signe2.Text = ":"

                End If
            End If


            ' Row 3 likewise pairs the lower neighbour's h number (chiffre4h) with chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    nouvelleform.chiffre5.Text = chiffre4h
                    nouvelleform.chiffre6.Text = chiffre1b
                    nouvelleform.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        nouvelleform.chiffre5.Text = chiffre4h
                        nouvelleform.chiffre6.Text = chiffre1b

                    Else

                        nouvelleform.chiffre5.Text = chiffre1b
                        nouvelleform.chiffre6.Text = chiffre4h

                    End If
                    nouvelleform.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouvelleform.chiffre5.Text = chiffre4h
                        nouvelleform.chiffre6.Text = chiffre1b
                    Else
                        nouvelleform.chiffre5.Text = chiffre1b
                        nouvelleform.chiffre6.Text = chiffre4h

                    End If

                    nouvelleform.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        nouvelleform.chiffre5.Text = chiffre4h
                        nouvelleform.chiffre6.Text = chiffre1b

                    Else

                        nouvelleform.chiffre5.Text = chiffre1b
                        nouvelleform.chiffre6.Text = chiffre4h
                    End If
                    nouvelleform.signe3.Text = ":"

                End If

            End If

            ' A row with no neighbour shows "/" in both numbers and in its answer box, and that
            ' box is disabled, so only touching sides are asked.
            If trd1 = 0 Then
                nouvelleform.chiffre3.Text = "/"
                nouvelleform.chiffre4.Text = "/"
                nouvelleform.resultat2.Text = "/"
                nouvelleform.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                nouvelleform.chiffre5.Text = "/"
                nouvelleform.chiffre6.Text = "/"
                nouvelleform.resultat3.Text = "/"
                nouvelleform.resultat3.Enabled = False

            End If

            ' The total box is disabled only when row 1 is the sole filled row.
            If trd1 = 0 And trh1 = 0 Then
                nouvelleform.total.Text = "/"
                nouvelleform.total.Enabled = False
            End If

            ' With chiffremultiple = 1, each filled row gets the prefix nombrechiffre & " x" on
            ' both numbers, for example "3 x" when nombrechiffre is 3. Rows that were not filled
            ' keep whatever m3 to m6 already held.
            If chiffremultiple = 1 Then

                nouvelleform.m1.Text = nombrechiffre & " x"
                nouvelleform.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    nouvelleform.m3.Text = nombrechiffre & " x"
                    nouvelleform.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    nouvelleform.m5.Text = nombrechiffre & " x"
                    nouvelleform.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' fin du traitement pour le triangle de a gauche

        ' maintenant le traitement pour le triangle de a droite 
        'le triangle 19 non tourné va être bougé de 30px a droit et de 53 en bas 
        'ouvre calcul seul
        If trg1 = 0 Then
            'pendant le deplacement vers le chevalet on fait le chiffrage de chaque chiffre ( en comparant si donne la diffence ou l'addition et on trouve le plus grand nombre le chiffrer dans le bon ordre ) 
            'on garde les troids chiffres trer dans l'ordre 1g puis 1d puis 1H 
            'admetons on a sur le chevalet chiffre1g = 2
            'chiffre1d = 3
            'chiffre1b = 4  
            'bon resultat trg1=1
            'pas d'erreur trd1= 0
            '-  trh1=0

            For a = 1 To 61
                ' The second anchoring is tried only when the first found nothing. The piece is
                ' placed 30 px to the left of a candidate, whose g side must answer 1 or 4. That
                ' side is paired with this piece's chiffre1d.
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()


                                ' This is the same ±10 px test, centred on Left - 30. Example: a
                                ' candidate at Left 200, Top 100 and a drop at Left 165, Top 108
                                ' give 165 - 170 = -5 and 8. Both are in range, so the piece snaps
                                ' to Left 170, Top 100.
                                If triangle19_5.Top - ctrl.Top <= 10 And triangle19_5.Top - ctrl.Top >= -10 And triangle19_5.Left - (ctrl.Left - 30) <= 10 And triangle19_5.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" ' rend "coul3_4g" par exemple

                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle19_5.Top = ctrl.Top
                                        triangle19_5.Left = ctrl.Left - 30
                                        triangle19_5.Enabled = False

                                        trg2 = 1 ' le chiffre a gauche est trouver 
                                        ' This handler only ever sets gauche to 1; it never clears
                                        ' it.
                                        gauche = 1

                                    Else

                                        ' As with the first anchoring, a close candidate with the
                                        ' wrong answer ends the handler with the piece sent back.
                                        triangle19_5.Top = triangle19_2.Top
                                        triangle19_5.Left = triangle19_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If
                    Next

                Next b
            Next a

            ' Next, a placed piece exactly 30 px further left must offer a d side answering 3 or
            ' 4. Its number goes to chiffre3d and pairs with chiffre1g in row 2.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()


                                    If triangle19_5.Left - 30 = ctrl2.Left And triangle19_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle19_5.Top = triangle19_2.Top
                                            triangle19_5.Left = triangle19_2.Left
                                            triangle19_5.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If

                        Next
                    Next

                Next

            End If

            ' The piece 53 px below is checked as in the first anchoring and fills trh2 and
            ' chiffre4h.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If triangle19_5.Top + 53 = ctrl3.Top And triangle19_5.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle19_5.Top = triangle19_2.Top
                                            triangle19_5.Left = triangle19_2.Left
                                            triangle19_5.Enabled = True
                                            Exit Sub

                                        End If


                                    End If
                                End If

                            End If

                        Next
                    Next

                Next

            End If
            ' fin du chiffrage du triangle
            'verifie si il y a pas deux triangle en meme temps 
            For h = 1 To 61 Step 1  ' des triangles
                ' This is the same overlap test on odd-numbered pieces, repeated for the second
                ' anchoring's snapped position.
                For i = 1 To 5 Step 2  ' des chiffres

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle19_5.Top = ctrl4.Top And triangle19_5.Left = ctrl4.Left And ctrl4.Name <> "triangle19_5" Then
                                    triangle19_5.Enabled = True
                                    triangle19_5.Top = triangle19_2.Top
                                    triangle19_5.Left = triangle19_2.Left
                                    triangle19_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h

            'ouvre calcul seul

            If trg2 = 1 Then


                ' Nouvelle instance du deuxieme form (calcul seul)
                Dim nouvelleform As New calculseul
                ' le deuxieme form se montre
                nouvelleform.Show()

                Timer2.Enabled = True

                valide.Text = "1"

                ' Row 1 here pairs the anchor's g number (chiffre2g) with chiffre1d. The sign and
                ' ordering rules are the same as in the first anchoring.
                If operation = 1 Then
                    nouvelleform.chiffre1.Text = chiffre2g
                    nouvelleform.chiffre2.Text = chiffre1d
                    nouvelleform.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        nouvelleform.chiffre1.Text = chiffre2g
                        nouvelleform.chiffre2.Text = chiffre1d

                    Else

                        nouvelleform.chiffre1.Text = chiffre1d
                        nouvelleform.chiffre2.Text = chiffre2g
                    End If
                    nouvelleform.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouvelleform.chiffre1.Text = chiffre2g
                        nouvelleform.chiffre2.Text = chiffre1d
                    Else
                        nouvelleform.chiffre1.Text = chiffre1d
                        nouvelleform.chiffre2.Text = chiffre2g
                    End If

                    nouvelleform.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        nouvelleform.chiffre1.Text = chiffre2g
                        nouvelleform.chiffre2.Text = chiffre1d
                    Else

                        nouvelleform.chiffre1.Text = chiffre1d
                        nouvelleform.chiffre2.Text = chiffre2g
                    End If
                    nouvelleform.signe1.Text = ":"

                End If

                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then
                        nouvelleform.chiffre3.Text = chiffre3d
                        nouvelleform.chiffre4.Text = chiffre1g
                        nouvelleform.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            nouvelleform.chiffre3.Text = chiffre3d
                            nouvelleform.chiffre4.Text = chiffre1g

                        Else

                            nouvelleform.chiffre3.Text = chiffre1g
                            nouvelleform.chiffre4.Text = chiffre3d

                        End If
                        nouvelleform.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouvelleform.chiffre3.Text = chiffre3d
                            nouvelleform.chiffre4.Text = chiffre1g
                        Else
                            nouvelleform.chiffre3.Text = chiffre1g
                            nouvelleform.chiffre4.Text = chiffre3d

                        End If

                        nouvelleform.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            nouvelleform.chiffre3.Text = chiffre3d
                            nouvelleform.chiffre4.Text = chiffre1g

                        Else

                            nouvelleform.chiffre3.Text = chiffre1g
                            nouvelleform.chiffre4.Text = chiffre3d
                        End If
                        nouvelleform.signe2.Text = ":"

                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        nouvelleform.chiffre5.Text = chiffre4h
                        nouvelleform.chiffre6.Text = chiffre1b
                        nouvelleform.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            nouvelleform.chiffre5.Text = chiffre4h
                            nouvelleform.chiffre6.Text = chiffre1b

                        Else

                            nouvelleform.chiffre5.Text = chiffre1b
                            nouvelleform.chiffre6.Text = chiffre4h

                        End If
                        nouvelleform.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouvelleform.chiffre5.Text = chiffre4h
                            nouvelleform.chiffre6.Text = chiffre1b
                        Else
                            nouvelleform.chiffre5.Text = chiffre1b
                            nouvelleform.chiffre6.Text = chiffre4h

                        End If

                        nouvelleform.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            nouvelleform.chiffre5.Text = chiffre4h
                            nouvelleform.chiffre6.Text = chiffre1b

                        Else

                            nouvelleform.chiffre5.Text = chiffre1b
                            nouvelleform.chiffre6.Text = chiffre4h
                        End If
                        nouvelleform.signe3.Text = ":"

                    End If

                End If

                ' Missing rows and the total are blanked and disabled exactly as after the first
                ' anchoring.
                If trd2 = 0 Then
                    nouvelleform.chiffre3.Text = "/"
                    nouvelleform.chiffre4.Text = "/"
                    nouvelleform.resultat2.Text = "/"
                    nouvelleform.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    nouvelleform.chiffre5.Text = "/"
                    nouvelleform.chiffre6.Text = "/"
                    nouvelleform.resultat3.Text = "/"
                    nouvelleform.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    nouvelleform.total.Text = "/"
                    nouvelleform.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    nouvelleform.m1.Text = nombrechiffre & " x"
                    nouvelleform.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        nouvelleform.m3.Text = nombrechiffre & " x"
                        nouvelleform.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        nouvelleform.m5.Text = nombrechiffre & " x"
                        nouvelleform.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                ' The third anchoring runs when neither side anchoring worked. The piece goes 53
                ' px above a candidate, whose h side must answer 2 or 4, and the number read is
                ' paired with chiffre1b.
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()


                                ' Example: a candidate at Top 153, Left 200 and a drop at Top 104,
                                ' Left 203 give 104 - 153 + 53 = 4 and 203 - 200 = 3. Both are
                                ' within ±10, so the piece snaps to Top 100, Left 200.
                                If triangle19_5.Top - ctrl.Top + 53 <= 10 And triangle19_5.Top - ctrl.Top + 53 >= -10 And triangle19_5.Left - ctrl.Left <= 10 And triangle19_5.Left - ctrl.Left >= -10 Then


                                    If couleur = 2 Or couleur = 4 Then ' bouge un chiffre a 1 gauche 2 en haut 

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h" ' rend "coul1_8h" par exemple 

                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle19_5.Top = ctrl.Top - 53
                                        triangle19_5.Left = ctrl.Left
                                        triangle19_5.Enabled = False

                                        trg3 = 1

                                    Else

                                        triangle19_5.Top = triangle19_2.Top
                                        triangle19_5.Left = triangle19_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If
                    Next

                Next b
            Next a

            ' Then a neighbour 30 px to the left at the same height supplies row 2 through its d
            ' side, with chiffre3d paired against chiffre1g.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()


                                    If triangle19_5.Left - 30 = ctrl2.Left And triangle19_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle19_5.Top = triangle19_2.Top
                                            triangle19_5.Left = triangle19_2.Left
                                            triangle19_5.Enabled = True
                                            Exit Sub

                                        End If


                                    End If
                                End If

                            End If

                        Next
                    Next

                Next

            End If

            ' A neighbour 30 px to the right at the same height is also tested on its g side. A
            ' mismatch undoes the placement and re-enables the piece like the other checks.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle19_5.Left + 30 = ctrl3.Left And triangle19_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            triangle19_5.Top = triangle19_2.Top
                                            triangle19_5.Left = triangle19_2.Left
                                            triangle19_5.Enabled = True
                                            Exit Sub


                                        End If

                                    End If
                                End If

                            End If

                        Next
                    Next

                Next

            End If

            ' This is the overlap test again, after the third anchoring has snapped the piece.
            For h = 1 To 61 Step 1  ' des triangles
                For i = 1 To 5 Step 2  ' des chiffres

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle19_5.Top = ctrl4.Top And triangle19_5.Left = ctrl4.Left And ctrl4.Name <> "triangle19_5" Then
                                    triangle19_5.Enabled = True
                                    triangle19_5.Top = triangle19_2.Top
                                    triangle19_5.Left = triangle19_2.Left
                                    triangle19_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h

            'ouvre calcul seul
            If trg3 = 1 Then

                ' Nouvelle instance du deuxieme form (calcul seul)
                Dim nouvelleform As New calculseul
                ' le deuxieme form se montre
                nouvelleform.Show()

                Timer2.Enabled = True

                valide.Text = "1"

                ' Row 1 pairs the lower piece's h number (chiffre2h) with chiffre1b, using the
                ' same sign and ordering rules as before.
                If operation = 1 Then
                    nouvelleform.chiffre1.Text = chiffre2h
                    nouvelleform.chiffre2.Text = chiffre1b
                    nouvelleform.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        nouvelleform.chiffre1.Text = chiffre2h
                        nouvelleform.chiffre2.Text = chiffre1b
                    Else

                        nouvelleform.chiffre1.Text = chiffre1b
                        nouvelleform.chiffre2.Text = chiffre2h

                    End If
                    nouvelleform.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouvelleform.chiffre1.Text = chiffre2h
                        nouvelleform.chiffre2.Text = chiffre1b
                    Else
                        nouvelleform.chiffre1.Text = chiffre1b
                        nouvelleform.chiffre2.Text = chiffre2h
                    End If
                    nouvelleform.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        nouvelleform.chiffre1.Text = chiffre2h
                        nouvelleform.chiffre2.Text = chiffre1b

                    Else

                        nouvelleform.chiffre1.Text = chiffre1b
                        nouvelleform.chiffre2.Text = chiffre2h
                    End If
                    nouvelleform.signe1.Text = ":"

                End If

                ' Row 2 pairs chiffre3d with chiffre1g when trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        nouvelleform.chiffre3.Text = chiffre3d
                        nouvelleform.chiffre4.Text = chiffre1g
                        nouvelleform.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            nouvelleform.chiffre3.Text = chiffre3d
                            nouvelleform.chiffre4.Text = chiffre1g

                        Else

                            nouvelleform.chiffre3.Text = chiffre1g
                            nouvelleform.chiffre4.Text = chiffre3d

                        End If
                        nouvelleform.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouvelleform.chiffre3.Text = chiffre3d
                            nouvelleform.chiffre4.Text = chiffre1g
                        Else
                            nouvelleform.chiffre3.Text = chiffre1g
                            nouvelleform.chiffre4.Text = chiffre3d

                        End If


                        nouvelleform.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            nouvelleform.chiffre3.Text = chiffre3d
                            nouvelleform.chiffre4.Text = chiffre1g
                        Else

                            nouvelleform.chiffre3.Text = chiffre1g
                            nouvelleform.chiffre4.Text = chiffre3d
                        End If
                        nouvelleform.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        nouvelleform.chiffre5.Text = chiffre4h
                        nouvelleform.chiffre6.Text = chiffre1b
                        nouvelleform.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            nouvelleform.chiffre5.Text = chiffre4h
                            nouvelleform.chiffre6.Text = chiffre1b
                        Else

                            nouvelleform.chiffre5.Text = chiffre1b
                            nouvelleform.chiffre6.Text = chiffre4h

                        End If
                        nouvelleform.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouvelleform.chiffre5.Text = chiffre4h
                            nouvelleform.chiffre6.Text = chiffre1b
                        Else
                            nouvelleform.chiffre5.Text = chiffre1b
                            nouvelleform.chiffre6.Text = chiffre4h

                        End If

                        nouvelleform.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            nouvelleform.chiffre5.Text = chiffre4h
                            nouvelleform.chiffre6.Text = chiffre1b
                        Else

                            nouvelleform.chiffre5.Text = chiffre1b
                            nouvelleform.chiffre6.Text = chiffre4h
                        End If
                        nouvelleform.signe3.Text = ":"

                    End If

                End If
                ' Rows without a flag are blanked and their answer boxes disabled, as in the other
                ' two anchorings.
                If trd3 = 0 Then
                    nouvelleform.chiffre3.Text = "/"
                    nouvelleform.chiffre4.Text = "/"
                    nouvelleform.resultat2.Text = "/"
                    nouvelleform.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    nouvelleform.chiffre5.Text = "/"
                    nouvelleform.chiffre6.Text = "/"
                    nouvelleform.resultat3.Text = "/"
                    nouvelleform.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    nouvelleform.total.Text = "/"
                    nouvelleform.total.Enabled = False
                End If

                ' The multiplier prefixes follow the same rule as in the other anchorings, applied
                ' only to rows whose flag is 1.
                If chiffremultiple = 1 Then

                    nouvelleform.m1.Text = nombrechiffre & " x"
                    nouvelleform.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        nouvelleform.m3.Text = nombrechiffre & " x"
                        nouvelleform.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        nouvelleform.m5.Text = nombrechiffre & " x"
                        nouvelleform.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Reaching this point means no Exit Sub was taken, so the drop either anchored or matched
        ' nothing. compteurtriangle rises by one per successful release, however many extra sides
        ' touched, and compteur displays it.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' A release that matched no candidate at all returns the piece to triangle19_2's position.
        ' Enabled is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then


            triangle19_5.Top = triangle19_2.Top
            triangle19_5.Left = triangle19_2.Left


        End If


    End Sub

End Class
