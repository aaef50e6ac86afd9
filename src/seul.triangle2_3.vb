' Handles the release of the draggable piece triangle2_3 in Panel1. A right release swaps it for
' triangle2_4. Any other release tries to lock it against an already fixed piece, trying three
' placements in order: to the right of a piece, to the left of a piece, then on top of a piece.
' Candidates are found by building control names and scanning Panel1.Controls. Edges are judged
' through shared fields (couleur1/couleur, chiffre/chiffreg/chiffred/chiffreh) that must be set
' before, and read right after, couleur_triangle and chiffrage. A successful lock opens a
' calculseul window with one to three exercises and bumps compteurtriangle; a failed check sends
' the piece back to triangle2_2's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The flags trg1, trg2 and trg3 record which primary lock succeeded. The trd and trh flags
    ''' record whether a second side neighbour and a piece beneath also touch this piece. Those
    ''' flags decide which rows of the calculseul window are filled.
    ''' </summary>
    Private Sub triangle2_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_3.MouseUpEvent
        ' A right release swaps this piece for triangle2_4, and BringToFront draws the new piece
        ' above any neighbours it overlaps. The rest of the handler does not run afterwards.
        If e.button = 2 Then 'clique droit pour retourner
            triangle2_3.Visible = False
            triangle2_4.Visible = True
            triangle2_4.BringToFront()
            Exit Sub

        End If

        ' Button 1 is the left button. Clearing _mouseDown ends the drag. The placement logic
        ' below runs for every release that is not a right click, whatever the button.
        If e.button = 1 Then
            _mouseDown = False

        End If
        'mise à 0 des variables
        trg1 = 0
        ' All nine flags are cleared on each release, so the branch tests below only see matches
        ' found during this release.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge numbers. Judging by the pairings below, chiffre1g meets
        ' a neighbour's right edge, chiffre1d a neighbour's left edge and chiffre1b the top edge
        ' of a piece beneath.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1b = 2
        'verifie si posabilité de séparer a gauche
        For a = 1 To 61
            ' Candidate names use an even second index: a runs 1 to 61 and b takes 2, 4 and 6,
            ' giving 183 names from triangle1_2 to triangle61_6. Each name costs a full pass over
            ' Panel1.Controls.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Matching is by the Name string. Panel1.Controls lists only Panel1's direct
                ' children, so pieces nested in other containers are never found.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'enabled false on teste  le triangle superieur car c'est une entrée socle='enabled false identique
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the index suffix. For triangle12_4 the key becomes "coul12_4d",
                            ' naming that piece's right edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read straight after this call, so couleur1 must be
                            ' assigned first. The same assign, call, read order repeats for
                            ' chiffre and chiffrage throughout the handler.
                            couleur_triangle() 'sub coloration triangle et on recupere la couleur du triangle de droite
                            ' Both offsets must lie within ±10 pixels of the spot 30 pixels right
                            ' of ctrl. Example: ctrl at Left 100, Top 50 and the piece at Left
                            ' 135, Top 45 give 135 - 130 = 5 and 45 - 50 = -5. The piece therefore
                            ' snaps to Left 130, Top 50.
                            If triangle2_3.Top - ctrl.Top <= 10 And triangle2_3.Top - ctrl.Top >= -10 And triangle2_3.Left - (ctrl.Left + 30) <= 10 And triangle2_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Sitting to the right of ctrl means touching ctrl's right edge,
                                ' whose colour must be 1 or 4. Any other colour cancels the whole
                                ' release, so no window opens and the counter is untouched.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre is built from the same name and suffix as couleur1,
                                    ' so the number fetched belongs to the edge whose colour was
                                    ' just accepted.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" 'on recupere le chiffre de couleur
                                    chiffrage() 'sub chiffrage
                                    ' chiffre2d is the neighbour's right-edge number. Row 1 of the
                                    ' window pairs it with chiffre1g, this piece's left edge.
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters because the follow-up
                                    ' scans compare positions with = and no tolerance.
                                    triangle2_3.Top = ctrl.Top
                                    triangle2_3.Left = ctrl.Left + 30
                                    ' Disabling is how this handler recognises a locked piece in
                                    ' every scan. The rejection paths further down re-enable it so
                                    ' it can be dragged again.
                                    triangle2_3.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle2_3.Top = triangle2_2.Top
                                    triangle2_3.Left = triangle2_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        If trg1 = 1 Then 'on raméne le triangle inferieur s'il est pris par le superieur
            ' With the piece locked, this scan looks for a second fixed piece exactly 30 pixels to
            ' its right at the same Top. That piece's left edge ("g" key) will touch this piece's
            ' right edge.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Example: for triangle3_6 the key is "coul3_6g", the left edge of
                                ' that candidate.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle() 'sub couleur et on recupere la couleur du triangle inferieur
                                ' Exact equality works here because the snap above set Top and
                                ' Left to exact values.
                                If triangle2_3.Left + 30 = ctrl2.Left And triangle2_3.Top = ctrl2.Top Then
                                    ' Left-edge colours 3 or 4 are accepted. Any other colour
                                    ' undoes the lock already made, even though the first
                                    ' placement passed.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" 'on recupere le chiffre de couleur
                                        chiffrage() 'sub chiffrage
                                        ' chiffre3g is paired with chiffre1d in the second
                                        ' exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Undoing a lock needs three steps: restore the resting
                                        ' position, and restore Enabled, which the snap cleared.
                                        triangle2_3.Top = triangle2_2.Top
                                        triangle2_3.Left = triangle2_2.Left
                                        triangle2_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        If trg1 = 1 Then   'on trouve l'address du triangle quand il est en position initial
            ' Third edge: a fixed piece whose Top is exactly 53 pixels lower at the same Left sits
            ' beneath this piece. Its top edge ("h" key) must show colour 2 or 4, and its number
            ' goes to chiffre4h for row 3.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' Example: for triangle7_2 the key is "coul7_2h".
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle() 'sub couleur et on recupere le chiffre du triangle du haut
                                If triangle2_3.Top + 53 = ctrl3.Top And triangle2_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h" 'on recupere le chiffre de couleur
                                        chiffrage() 'sub chiffrage
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle2_3.Top = triangle2_2.Top
                                        triangle2_3.Left = triangle2_2.Left
                                        triangle2_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        ' Odd-index names (i = 1, 3, 5) are checked for a fixed piece already occupying the exact
        ' spot where this piece just landed; a hit cancels the placement. triangle2_3 has index 3
        ' and is disabled after a snap, so its own name must be excluded or it would always match
        ' itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then 'quand le triangle retourne dans l'autre position pour remetre enabled = true (sinon ne bouge ）plus par clique gauche)
                        If ctrl4.Enabled = False Then
                            If triangle2_3.Top = ctrl4.Top And triangle2_3.Left = ctrl4.Left And ctrl4.Name <> "triangle2_3" Then
                                triangle2_3.Enabled = True
                                triangle2_3.Top = triangle2_2.Top
                                triangle2_3.Left = triangle2_2.Left
                                triangle2_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h


        If trg1 = 1 Then 'creation du deuxieme triangle separé
            ' A fresh calculseul window is created for each successful lock. Row 1 covers the edge
            ' that made the lock, row 2 the second side neighbour and row 3 the piece beneath.
            Dim Calculeg As New calculseul
            Calculeg.Show()
            ' Timer2 is started and valide set to "1" whenever a window opens; the same two
            ' assignments appear in all three branches.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the exercise, as shown by the sign written: 1 for "+", 2 for "-", 3
            ' for "x", 4 for ":". With any other value row 1 gets no operands or sign.
            If operation = 1 Then
                Calculeg.chiffre1.Text = chiffre2d
                Calculeg.chiffre2.Text = chiffre1g
                Calculeg.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger number is written first. Example: chiffre2d = 3 and
                ' chiffre1g = 5 give "5 - 3". Equal numbers fall to the Else branch, which
                ' produces the same text.
                If chiffre2d > chiffre1g Then
                    Calculeg.chiffre1.Text = chiffre2d
                    Calculeg.chiffre2.Text = chiffre1g
                Else
                    Calculeg.chiffre1.Text = chiffre1g
                    Calculeg.chiffre2.Text = chiffre2d
                End If
                Calculeg.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. For example, 0.3
                ' gives Int(1.6) = 1 and 0.8 gives Int(2.6) = 2. Only the factor order changes,
                ' never the product. Randomize reseeds from the system timer on each call.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    Calculeg.chiffre1.Text = chiffre2d
                    Calculeg.chiffre2.Text = chiffre1g
                Else
                    Calculeg.chiffre1.Text = chiffre1g
                    Calculeg.chiffre2.Text = chiffre2d
                End If
                Calculeg.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction. Example: numbers 2 and
                ' 8 give "8 : 2".
                If chiffre2d > chiffre1g Then
                    Calculeg.chiffre1.Text = chiffre2d
                    Calculeg.chiffre2.Text = chiffre1g
                Else
                    Calculeg.chiffre1.Text = chiffre1g
                    Calculeg.chiffre2.Text = chiffre2d
                End If
                Calculeg.signe1.Text = ":"

            End If
            ' Row 2 is filled only when the right-hand neighbour matched. It pairs chiffre3g with
            ' this piece's right edge chiffre1d under the same per-operation ordering rules as row
            ' 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    Calculeg.chiffre3.Text = chiffre3g
                    Calculeg.chiffre4.Text = chiffre1d
                    Calculeg.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        Calculeg.chiffre3.Text = chiffre3g
                        Calculeg.chiffre4.Text = chiffre1d
                    Else
                        Calculeg.chiffre3.Text = chiffre1d
                        Calculeg.chiffre4.Text = chiffre3g
                    End If
                    Calculeg.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so rows 1, 2 and 3 may list their
                    ' factors differently within one window.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Calculeg.chiffre3.Text = chiffre3g
                        Calculeg.chiffre4.Text = chiffre1d
                    Else
                        Calculeg.chiffre3.Text = chiffre1d
                        Calculeg.chiffre4.Text = chiffre3g
                    End If
                    Calculeg.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        Calculeg.chiffre3.Text = chiffre3g
                        Calculeg.chiffre4.Text = chiffre1d
                    Else
                        Calculeg.chiffre3.Text = chiffre1d
                        Calculeg.chiffre4.Text = chiffre3g
                    End If
                    Calculeg.signe2.Text = ":"

                End If
            End If
            ' Row 3 is filled only when a piece beneath matched. It pairs chiffre4h with this
            ' piece's bottom number chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    Calculeg.chiffre5.Text = chiffre4h
                    Calculeg.chiffre6.Text = chiffre1b
                    Calculeg.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        Calculeg.chiffre5.Text = chiffre4h
                        Calculeg.chiffre6.Text = chiffre1b
                    Else
                        Calculeg.chiffre5.Text = chiffre1b
                        Calculeg.chiffre6.Text = chiffre4h
                    End If
                    Calculeg.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Calculeg.chiffre5.Text = chiffre4h
                        Calculeg.chiffre6.Text = chiffre1b
                    Else
                        Calculeg.chiffre5.Text = chiffre1b
                        Calculeg.chiffre6.Text = chiffre4h
                    End If
                    Calculeg.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        Calculeg.chiffre5.Text = chiffre4h
                        Calculeg.chiffre6.Text = chiffre1b
                    Else
                        Calculeg.chiffre5.Text = chiffre1b
                        Calculeg.chiffre6.Text = chiffre4h
                    End If
                    Calculeg.signe3.Text = ":"

                End If
            End If
            ' A row with no matching edge shows "/" in its operands and answer box, and that box
            ' is disabled so only real exercises can be answered.
            If trd1 = 0 Then
                Calculeg.chiffre3.Text = "/"
                Calculeg.chiffre4.Text = "/"
                Calculeg.resultat2.Text = "/"
                Calculeg.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                Calculeg.chiffre5.Text = "/"
                Calculeg.chiffre6.Text = "/"
                Calculeg.resultat3.Text = "/"
                Calculeg.resultat3.Enabled = False
            End If
            ' With both extra rows missing, only row 1 remains, and the total box is shown as "/"
            ' and disabled.
            If trd1 = 0 And trh1 = 0 Then
                Calculeg.total.Text = "/"
                Calculeg.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets a multiplier label from
            ' nombrechiffre; for example, 3 shows "3 x". Labels for rows 2 and 3 are set only when
            ' those rows hold exercises.
            If chiffremultiple = 1 Then
                Calculeg.m1.Text = nombrechiffre & " x"
                Calculeg.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    Calculeg.m3.Text = nombrechiffre & " x"
                    Calculeg.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    Calculeg.m5.Text = nombrechiffre & " x"
                    Calculeg.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If



        ' pour le triangle droit
        If trg1 = 0 Then
            ' This branch runs only when the right-side placement did not lock on this release.
            ' The piece is tested at 30 pixels left of each fixed candidate, and the candidate's
            ' left-edge colour ("g" key) must be 3 or 4.
            For a = 1 To 61 'On verifie si un triangle peut s'enboiter à droite
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'enabled false on teste  le triangle superieur car c'est une entrée socle='enabled false identique
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: ctrl at Left 200, Top 80 and the piece at Left 176, Top
                                ' 84 give 176 - 170 = 6 and 84 - 80 = 4, both within ±10. The
                                ' piece therefore snaps to Left 170, Top 80.
                                If triangle2_3.Top - ctrl.Top <= 10 And triangle2_3.Top - ctrl.Top >= -10 And triangle2_3.Left - (ctrl.Left - 30) <= 10 And triangle2_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage() 'sub chiffrage
                                        ' chiffre2g is the neighbour's left-edge number and is
                                        ' paired in row 1 with chiffre1d. gauche is set to 1 only
                                        ' in this branch.
                                        chiffre2g = chiffreg
                                        triangle2_3.Top = ctrl.Top
                                        triangle2_3.Left = ctrl.Left - 30
                                        triangle2_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        triangle2_3.Top = triangle2_2.Top
                                        triangle2_3.Left = triangle2_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b

            Next a

            If trg2 = 1 Then 'en cas d'ajout d'un triangle a droite on raméne le inferieur
                ' The second side neighbour is a fixed piece exactly 30 pixels to the left at the
                ' same Top. Its right edge must show colour 1 or 4, and chiffre3d is paired with
                ' chiffre1g in row 2.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle() 'couleur et recuperation du couleur
                                    If triangle2_3.Left - 30 = ctrl2.Left And triangle2_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage() 'sub chiffrage
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle2_3.Top = triangle2_2.Top
                                            triangle2_3.Left = triangle2_2.Left
                                            triangle2_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' Same check for a piece beneath as in the first branch: a fixed piece at Top + 53
            ' with the same Left, top colour 2 or 4, number stored in chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle() ' couleur recupere couleur et chiffre du triangle du haut
                                    If triangle2_3.Top + 53 = ctrl3.Top And triangle2_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage() 'sub chiffrage
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle2_3.Top = triangle2_2.Top
                                            triangle2_3.Left = triangle2_2.Left
                                            triangle2_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' Same overlap check as in the first branch. An odd-index fixed piece already at this
            ' exact spot cancels the lock and frees the piece.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_3.Top = ctrl4.Top And triangle2_3.Left = ctrl4.Left And ctrl4.Name <> "triangle2_3" Then
                                    triangle2_3.Enabled = True
                                    triangle2_3.Top = triangle2_2.Top
                                    triangle2_3.Left = triangle2_2.Left
                                    triangle2_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            If trg2 = 1 Then 'creation d'un deuxieme triangle pour validation
                ' Filled like the first branch with the sides mirrored. Row 1 is chiffre2g against
                ' chiffre1d, and row 2 is chiffre3d against chiffre1g.
                Dim Calculdro As New calculseul
                Calculdro.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    Calculdro.chiffre1.Text = chiffre2g
                    Calculdro.chiffre2.Text = chiffre1d
                    Calculdro.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 7 and chiffre1d = 8 give "8 - 7", keeping the
                    ' difference non-negative.
                    If chiffre2g > chiffre1d Then
                        Calculdro.chiffre1.Text = chiffre2g
                        Calculdro.chiffre2.Text = chiffre1d
                    Else
                        Calculdro.chiffre1.Text = chiffre1d
                        Calculdro.chiffre2.Text = chiffre2g
                    End If
                    Calculdro.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Calculdro.chiffre1.Text = chiffre2g
                        Calculdro.chiffre2.Text = chiffre1d
                    Else
                        Calculdro.chiffre1.Text = chiffre1d
                        Calculdro.chiffre2.Text = chiffre2g
                    End If
                    Calculdro.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        Calculdro.chiffre1.Text = chiffre2g
                        Calculdro.chiffre2.Text = chiffre1d
                    Else
                        Calculdro.chiffre1.Text = chiffre1d
                        Calculdro.chiffre2.Text = chiffre2g
                    End If
                    Calculdro.signe1.Text = ":"

                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        Calculdro.chiffre3.Text = chiffre3d
                        Calculdro.chiffre4.Text = chiffre1g
                        Calculdro.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' Row 2 here compares the left neighbour's right-edge number with this
                        ' piece's left edge, the mirror of the first branch's row 2.
                        If chiffre3d > chiffre1g Then
                            Calculdro.chiffre3.Text = chiffre3d
                            Calculdro.chiffre4.Text = chiffre1g
                        Else
                            Calculdro.chiffre3.Text = chiffre1g
                            Calculdro.chiffre4.Text = chiffre3d
                        End If
                        Calculdro.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Calculdro.chiffre3.Text = chiffre3d
                            Calculdro.chiffre4.Text = chiffre1g
                        Else
                            Calculdro.chiffre3.Text = chiffre1g
                            Calculdro.chiffre4.Text = chiffre3d
                        End If
                        Calculdro.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Calculdro.chiffre3.Text = chiffre3d
                            Calculdro.chiffre4.Text = chiffre1g
                        Else
                            Calculdro.chiffre3.Text = chiffre1g
                            Calculdro.chiffre4.Text = chiffre3d
                        End If
                        Calculdro.signe2.Text = ":"

                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        Calculdro.chiffre5.Text = chiffre4h
                        Calculdro.chiffre6.Text = chiffre1b
                        Calculdro.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            Calculdro.chiffre5.Text = chiffre4h
                            Calculdro.chiffre6.Text = chiffre1b
                        Else
                            Calculdro.chiffre5.Text = chiffre1b
                            Calculdro.chiffre6.Text = chiffre4h
                        End If
                        Calculdro.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Calculdro.chiffre5.Text = chiffre4h
                            Calculdro.chiffre6.Text = chiffre1b
                        Else
                            Calculdro.chiffre5.Text = chiffre1b
                            Calculdro.chiffre6.Text = chiffre4h
                        End If
                        Calculdro.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            Calculdro.chiffre5.Text = chiffre4h
                            Calculdro.chiffre6.Text = chiffre1b
                        Else
                            Calculdro.chiffre5.Text = chiffre1b
                            Calculdro.chiffre6.Text = chiffre4h
                        End If
                        Calculdro.signe3.Text = ":"

                    End If
                End If
                If trd2 = 0 Then
                    Calculdro.chiffre3.Text = "/"
                    Calculdro.chiffre4.Text = "/"
                    Calculdro.resultat2.Text = "/"
                    Calculdro.resultat2.Enabled = False
                End If
                ' With no piece beneath, row 3 shows "/" and its answer box is disabled, as in the
                ' first branch.
                If trh2 = 0 Then
                    Calculdro.chiffre5.Text = "/"
                    Calculdro.chiffre6.Text = "/"
                    Calculdro.resultat3.Text = "/"
                    Calculdro.resultat3.Enabled = False
                End If
                ' The total box is disabled only when rows 2 and 3 are both empty.
                If trd2 = 0 And trh2 = 0 Then
                    Calculdro.total.Text = "/"
                    Calculdro.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    Calculdro.m1.Text = nombrechiffre & " x"
                    Calculdro.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        Calculdro.m3.Text = nombrechiffre & " x"
                        Calculdro.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        Calculdro.m5.Text = nombrechiffre & " x"
                        Calculdro.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If


        ' pour le triangle du haut
        If trg1 = 0 And trg2 = 0 Then
            ' This branch runs only when neither side placement locked, so each release locks on
            ' at most one primary side. The candidate's top-edge colour ("h" key) must be 2 or 4.
            For a = 1 To 61 'on verifie si un triangle peut s'enbtier en haut
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'enabled false on teste  le triangle superieur car c'est une entrée socle='enabled false identique
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 tests whether the piece sits one row height above the
                                ' candidate. Example: candidate Top 200 and piece Top 150 give 150
                                ' - 200 + 53 = 3 with equal Left values, inside ±10. The piece
                                ' therefore snaps to Top 147.
                                If triangle2_3.Top - ctrl.Top + 53 <= 10 And triangle2_3.Top - ctrl.Top + 53 >= -10 And triangle2_3.Left - ctrl.Left <= 10 And triangle2_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h" 'on recup chiffraage au couleur
                                        chiffrage() 'sub chiffrage
                                        ' chiffre2h is paired in row 1 with chiffre1b, this
                                        ' piece's bottom edge.
                                        chiffre2h = chiffreh
                                        triangle2_3.Top = ctrl.Top - 53
                                        triangle2_3.Left = ctrl.Left
                                        triangle2_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle2_3.Top = triangle2_2.Top
                                        triangle2_3.Left = triangle2_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            If trg3 = 1 Then
                ' With the piece resting on the lower one, a fixed piece exactly 30 pixels to its
                ' left must show right-edge colour 1 or 4; its number goes to chiffre3d for row 2.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle() 'en cas 'ajout d'un triangle en haut on raméne l'inf
                                    If triangle2_3.Left - 30 = ctrl2.Left And triangle2_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage() 'sub chiffrage
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle2_3.Top = triangle2_2.Top
                                            triangle2_3.Left = triangle2_2.Left
                                            triangle2_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            If trg3 = 1 Then 'recupere adrress du triangle e gauche avant quand il est fixé(enabled =false)
                ' A fixed piece exactly 30 pixels to the right is checked on its left edge (colour
                ' 3 or 4), and its number is stored in chiffre3g. A colour clash here also undoes
                ' the lock and re-enables the piece.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle() ' on recupere chiffre et couleur du triangle de gauche
                                    If triangle2_3.Left + 30 = ctrl3.Left And triangle2_3.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage() ' sub chiffrage
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle2_3.Top = triangle2_2.Top
                                            triangle2_3.Left = triangle2_2.Left
                                            triangle2_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' Same overlap check as after the other two branches, applied to the spot where the
            ' piece now rests.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_3.Top = ctrl4.Top And triangle2_3.Left = ctrl4.Left And ctrl4.Name <> "triangle2_3" Then
                                    triangle2_3.Enabled = True
                                    triangle2_3.Top = triangle2_2.Top
                                    triangle2_3.Left = triangle2_2.Left
                                    triangle2_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            If trg3 = 1 Then 'creation du deuxieme triangle

                ' Row 1 pairs the lower piece's top number chiffre2h with chiffre1b. Row 2 uses
                ' chiffre3d and chiffre1g, and row 3 is filled only when trh3 is 1.
                Dim Calculdhaut As New calculseul
                Calculdhaut.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    Calculdhaut.chiffre1.Text = chiffre2h
                    Calculdhaut.chiffre2.Text = chiffre1b
                    Calculdhaut.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2h = 4 and chiffre1b = 2 give "4 - 2" under subtraction, or
                    ' "4 : 2" under division.
                    If chiffre2h > chiffre1b Then
                        Calculdhaut.chiffre1.Text = chiffre2h
                        Calculdhaut.chiffre2.Text = chiffre1b
                    Else
                        Calculdhaut.chiffre1.Text = chiffre1b
                        Calculdhaut.chiffre2.Text = chiffre2h
                    End If
                    Calculdhaut.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Calculdhaut.chiffre1.Text = chiffre2h
                        Calculdhaut.chiffre2.Text = chiffre1b
                    Else
                        Calculdhaut.chiffre1.Text = chiffre1b
                        Calculdhaut.chiffre2.Text = chiffre2h
                    End If
                    Calculdhaut.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        Calculdhaut.chiffre1.Text = chiffre2h
                        Calculdhaut.chiffre2.Text = chiffre1b
                    Else
                        Calculdhaut.chiffre1.Text = chiffre1b
                        Calculdhaut.chiffre2.Text = chiffre2h
                    End If
                    Calculdhaut.signe1.Text = ":"

                End If

                ' Row 2 follows the same four-way choice as in the other branches, driven by trd3.
                If trd3 = 1 Then
                    If operation = 1 Then
                        Calculdhaut.chiffre3.Text = chiffre3d
                        Calculdhaut.chiffre4.Text = chiffre1g
                        Calculdhaut.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Calculdhaut.chiffre3.Text = chiffre3d
                            Calculdhaut.chiffre4.Text = chiffre1g
                        Else
                            Calculdhaut.chiffre3.Text = chiffre1g
                            Calculdhaut.chiffre4.Text = chiffre3d
                        End If
                        Calculdhaut.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Calculdhaut.chiffre3.Text = chiffre3d
                            Calculdhaut.chiffre4.Text = chiffre1g
                        Else
                            Calculdhaut.chiffre3.Text = chiffre1g
                            Calculdhaut.chiffre4.Text = chiffre3d
                        End If
                        Calculdhaut.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Calculdhaut.chiffre3.Text = chiffre3d
                            Calculdhaut.chiffre4.Text = chiffre1g
                        Else
                            Calculdhaut.chiffre3.Text = chiffre1g
                            Calculdhaut.chiffre4.Text = chiffre3d
                        End If
                        Calculdhaut.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        Calculdhaut.chiffre5.Text = chiffre4h
                        Calculdhaut.chiffre6.Text = chiffre1b
                        Calculdhaut.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            Calculdhaut.chiffre5.Text = chiffre4h
                            Calculdhaut.chiffre6.Text = chiffre1b
                        Else
                            Calculdhaut.chiffre5.Text = chiffre1b
                            Calculdhaut.chiffre6.Text = chiffre4h
                        End If
                        Calculdhaut.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Calculdhaut.chiffre5.Text = chiffre4h
                            Calculdhaut.chiffre6.Text = chiffre1b
                        Else
                            Calculdhaut.chiffre5.Text = chiffre1b
                            Calculdhaut.chiffre6.Text = chiffre4h
                        End If
                        Calculdhaut.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            Calculdhaut.chiffre5.Text = chiffre4h
                            Calculdhaut.chiffre6.Text = chiffre1b
                        Else
                            Calculdhaut.chiffre5.Text = chiffre1b
                            Calculdhaut.chiffre6.Text = chiffre4h
                        End If
                        Calculdhaut.signe3.Text = ":"

                    End If
                End If
                ' Empty rows again get "/" and a disabled answer box, so only real exercises can
                ' be answered.
                If trd3 = 0 Then
                    Calculdhaut.chiffre3.Text = "/"
                    Calculdhaut.chiffre4.Text = "/"
                    Calculdhaut.resultat2.Text = "/"
                    Calculdhaut.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    Calculdhaut.chiffre5.Text = "/"
                    Calculdhaut.chiffre6.Text = "/"
                    Calculdhaut.resultat3.Text = "/"
                    Calculdhaut.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    Calculdhaut.total.Text = "/"
                    Calculdhaut.total.Enabled = False
                End If
                ' The multiplier labels follow the same rules as in the other branches, based on
                ' trd3 and trh3.
                If chiffremultiple = 1 Then
                    Calculdhaut.m1.Text = nombrechiffre & " x"
                    Calculdhaut.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        Calculdhaut.m3.Text = nombrechiffre & " x"
                        Calculdhaut.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        Calculdhaut.m5.Text = nombrechiffre & " x"
                        Calculdhaut.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' When nothing locked, the piece returns to triangle2_2's position, the same resting spot
        ' used by every rejection above.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle2_3.Top = triangle2_2.Top
            triangle2_3.Left = triangle2_2.Left
        End If
        ' compteurtriangle counts successful placements and is shown in the compteur label. The
        ' early exits above never reach this point, so rejected drops are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
