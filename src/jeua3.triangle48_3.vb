' Lets the player drop one triangle piece onto a panel of already placed pieces. When the piece
' fits, it opens a small arithmetic exercise built from the digits on the sides that touch. On
' mouse release the handler tries three attachments in a fixed order: against the right side of a
' placed piece, then against its left side, then above it, each tried only when the earlier ones
' found nothing. A successful snap fixes the piece at exact coordinates and disables it.
' Exact-offset scans then pick up extra neighbours, and a scan over odd-suffixed pieces rejects a
' spot that is already taken. Form-level fields carry all shared state: the tr* flags, the
' chiffre* digits, the couleur1/couleur and chiffre values exchanged with couleur_triangle and
' chiffrage, plus operation, chiffremultiple and the placement counter; any rejection puts the
' piece back on triangle48_2's coordinates.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs when a drag ends. Every path either leaves triangle48_3 snapped and disabled at a
    ''' computed position, or moves it back onto triangle48_2's Top and Left.
    ''' </summary>
    Private Sub triangle48_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_3.MouseUpEvent
        ' Button value 2 is the right button. It swaps this piece for triangle48_4 and returns
        ' before any placement check, so a right click never validates or moves the piece.
        If e.button = 2 Then
            triangle48_3.Visible = False
            triangle48_4.Visible = True
            ' BringToFront raises the swapped-in piece in Panel1's z-order so it is drawn above
            ' overlapping pieces and receives the next clicks.
            triangle48_4.BringToFront()
            Exit Sub
        End If

        ' The left button ends the drag by clearing _mouseDown. Everything below runs on any button
        ' but the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags are form fields, so they must be cleared on every release; otherwise a
        ' success from an earlier drop would make this drop look attached. trg*, trd* and trh*
        ' record, for each of the three modes, the main attachment, the side neighbour and the
        ' second neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed digits carried by this piece's left, right and bottom sides. Each exercise row
        ' pairs one of them with the digit read from the neighbour touching that side.
        chiffre1g = 4
        chiffre1d = 2
        chiffre1b = 7
        'maximum triangle 48---------------------------
        For a = 1 To 61
            ' Candidate names are triangleA_B with A from 1 to 61 and B in 2, 4 or 6, so only
            ' even-suffixed pieces can act as anchors here and triangle48_3 itself never matches.
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                ' Each built name costs one full pass over Panel1.Controls, so one scan makes 61 x
                ' 3 = 183 passes.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled, already placed pieces count. They must also lie higher
                        ' than socle1's top by more than one triangle1_1 height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starting at position 9 drops the eight letters of "triangle". So
                            ' "triangle12_4" gives couleur1 = "coul12_4d", the key for that
                            ' piece's right side.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur1 is set just before this call and couleur is tested right
                            ' after it. The call is the step that turns the side key into the code
                            ' checked below.
                            Call couleur_triangle()
                            ' Accepts a drop within ±10 px of the slot 30 px right of the anchor.
                            ' Example: anchor at Left 100, Top 200; piece released at Left 135,
                            ' Top 205 gives offsets 135 - 130 = 5 and 5, so it snaps to Left 130,
                            ' Top 200.
                            If triangle48_3.Top - ctrl.Top <= 10 And triangle48_3.Top - ctrl.Top >= -10 And triangle48_3.Left - (ctrl.Left + 30) <= 10 And triangle48_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 1 and 4 on the anchor's right side are accepted. Any
                                ' other code inside the snap window rejects the whole drop.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffre passes the same side key to chiffrage. For a right
                                    ' side its result is read back from chiffred.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Exact coordinates matter here: the neighbour and occupancy
                                    ' scans below compare positions with =, not with a tolerance.
                                    triangle48_3.Top = ctrl.Top
                                    triangle48_3.Left = ctrl.Left + 30
                                    ' A disabled piece is treated as placed. This is also why the
                                    ' occupancy scan has to exclude triangle48_3 by name.
                                    triangle48_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected drop: the piece returns to triangle48_2's position
                                    ' and the handler ends. No exercise form opens and the counter
                                    ' is untouched.
                                    triangle48_3.Top = triangle48_2.Top
                                    triangle48_3.Left = triangle48_2.Left
                                    Exit Sub 'for ctrl
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'maximum triangle density 2
        If trg1 = 1 Then
            ' Neighbour scans run only after a first-mode snap, measured from the exact snapped
            ' position.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()
                                ' A placed piece exactly 30 px further right at the same Top
                                ' touches this piece's right side, so its left-side key ("g") is
                                ' checked.
                                If triangle48_3.Left + 30 = ctrl2.Left And triangle48_3.Top = ctrl2.Top Then
                                    ' Every left-side code from 1 through 4 is accepted for this
                                    ' neighbour.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap already disabled the piece, so a rejection here
                                        ' also re-enables it while sending it back.
                                        triangle48_3.Top = triangle48_2.Top
                                        triangle48_3.Left = triangle48_2.Left
                                        triangle48_3.Enabled = True
                                        Exit Sub 'for ctrl
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                Call couleur_triangle()
                                ' Looks for a placed piece exactly 53 px lower at the same Left,
                                ' matched through its "h" key with codes 3 or 4 accepted.
                                If triangle48_3.Top + 53 = ctrl3.Top And triangle48_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        Call chiffrage()
                                        ' chiffre4h feeds the third exercise row in all three
                                        ' modes.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle48_3.Top = triangle48_2.Top
                                        triangle48_3.Left = triangle48_2.Left
                                        triangle48_3.Enabled = True
                                        Exit Sub 'for ctrl 
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'maximum triangle 60*30--------------------
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes this piece. After a snap it is disabled and
                            ' sits at its own position, so it would otherwise always match itself.
                            If triangle48_3.Top = ctrl4.Top And triangle48_3.Left = ctrl4.Left And ctrl4.Name <> "triangle48_3" Then
                                triangle48_3.Enabled = True
                                triangle48_3.Top = triangle48_2.Top
                                triangle48_3.Left = triangle48_2.Left
                                triangle48_3.Enabled = True
                                Exit Sub 'for ctrl4
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '-------------------------------------------------------------------------------------------------
        'calcul gauche+droite/////////////////////////////-----------------------------
        '-------------------------------------------------------------------------------------------------
        If trg1 = 1 Then
            ' One new form instance opens per successful drop. Its labels are filled below, and no
            ' reference to it is kept once the handler ends.
            Dim resultat_trg As New calculseul()
            resultat_trg.Show()

            ' operation chooses the sign. Row 1 pairs the anchor's right-side digit chiffre2d with
            ' this piece's left-side digit chiffre1g.
            If operation = 1 Then
                resultat_trg.chiffre1.Text = chiffre2d
                resultat_trg.chiffre2.Text = chiffre1g
                resultat_trg.signe1.Text = "+"
                'calcul4536/////////////////////////////////////////////////////////
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first so the shown difference is never
                ' negative. Example: chiffre2d = 3 and chiffre1g = 4 shows 4 - 3.
                If chiffre2d > chiffre1g Then
                    resultat_trg.chiffre1.Text = chiffre2d
                    resultat_trg.chiffre2.Text = chiffre1g
                Else
                    resultat_trg.chiffre1.Text = chiffre1g
                    resultat_trg.chiffre2.Text = chiffre2d
                End If
                resultat_trg.signe1.Text = "-"
                'calcul 6325 aléatoire//////////////////////////////////////////////////////
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd. Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1
                ' or 2, and the factor order is a coin toss.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    resultat_trg.chiffre1.Text = chiffre2d
                    resultat_trg.chiffre2.Text = chiffre1g
                Else
                    resultat_trg.chiffre1.Text = chiffre1g
                    resultat_trg.chiffre2.Text = chiffre2d
                End If
                resultat_trg.signe1.Text = "x"
                'calcul 4521////////////////////////////////////////////////////////////
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, the same ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    resultat_trg.chiffre1.Text = chiffre2d
                    resultat_trg.chiffre2.Text = chiffre1g
                Else
                    resultat_trg.chiffre1.Text = chiffre1g
                    resultat_trg.chiffre2.Text = chiffre2d
                End If
                resultat_trg.signe1.Text = ":"
            End If
            'mutiplication de droite supérieur
            If trd1 = 1 Then
                If operation = 1 Then
                    resultat_trg.chiffre3.Text = chiffre3g
                    resultat_trg.chiffre4.Text = chiffre1d
                    resultat_trg.signe2.Text = "+"
                    'calcul 4536/////////////////////////////////////////////////////////
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resultat_trg.chiffre3.Text = chiffre3g
                        resultat_trg.chiffre4.Text = chiffre1d
                    Else
                        resultat_trg.chiffre3.Text = chiffre1d
                        resultat_trg.chiffre4.Text = chiffre3g
                    End If
                    resultat_trg.signe2.Text = "-"
                    'calcul 6325 aléatoire//////////////////////////////////////////////////////
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resultat_trg.chiffre3.Text = chiffre3g
                        resultat_trg.chiffre4.Text = chiffre1d
                    Else
                        resultat_trg.chiffre3.Text = chiffre1d
                        resultat_trg.chiffre4.Text = chiffre3g
                    End If
                    resultat_trg.signe2.Text = "x"
                    'calcul 4521////////////////////////////////////////////////////////////
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resultat_trg.chiffre3.Text = chiffre3g
                        resultat_trg.chiffre4.Text = chiffre1d
                    Else
                        resultat_trg.chiffre3.Text = chiffre1d
                        resultat_trg.chiffre4.Text = chiffre3g
                    End If
                    resultat_trg.signe2.Text = ":"
                End If
            End If
            'mult de haut
            If trh1 = 1 Then
                If operation = 1 Then
                    resultat_trg.chiffre5.Text = chiffre4h
                    resultat_trg.chiffre6.Text = chiffre1b
                    resultat_trg.signe3.Text = "+"
                    'calcul 4536/////////////////////////////////////////////////////////
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        resultat_trg.chiffre5.Text = chiffre4h
                        resultat_trg.chiffre6.Text = chiffre1b
                    Else
                        resultat_trg.chiffre5.Text = chiffre1b
                        resultat_trg.chiffre6.Text = chiffre4h
                    End If
                    resultat_trg.signe3.Text = "-"
                    'calcul 6325 aléatoire//////////////////////////////////////////////////////
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resultat_trg.chiffre5.Text = chiffre4h
                        resultat_trg.chiffre6.Text = chiffre1b
                    Else
                        resultat_trg.chiffre5.Text = chiffre1b
                        resultat_trg.chiffre6.Text = chiffre4h
                    End If
                    resultat_trg.signe3.Text = "x"
                    'calcul 4521////////////////////////////////////////////////////////////
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        resultat_trg.chiffre5.Text = chiffre4h
                        resultat_trg.chiffre6.Text = chiffre1b
                    Else
                        resultat_trg.chiffre5.Text = chiffre1b
                        resultat_trg.chiffre6.Text = chiffre4h
                    End If
                    resultat_trg.signe3.Text = ":"
                End If
            End If
            'si la additionneur de droite n'est utilisé
            If trd1 = 0 Then
                resultat_trg.chiffre3.Text = "/"
                resultat_trg.chiffre4.Text = "/"
                resultat_trg.resultat2.Text = "/"
                resultat_trg.resultat2.Enabled = False
            End If
            'si l'additionneur d'a côté n'est utilisé
            If trh1 = 0 Then
                resultat_trg.chiffre5.Text = "/"
                resultat_trg.chiffre6.Text = "/"
                resultat_trg.resultat3.Text = "/"
                resultat_trg.resultat3.Enabled = False
            End If
            'si l'additionneur de côté et de droite n'est pas utilisé
            If trd1 = 0 And trh1 = 0 Then
                resultat_trg.total.Text = "/"
                resultat_trg.total.Enabled = False
            End If
            'affichage des multiplications
            If chiffremultiple = 1 Then
                resultat_trg.m1.Text = nombrechiffre & " x"
                resultat_trg.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resultat_trg.m3.Text = nombrechiffre & " x"
                    resultat_trg.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resultat_trg.m5.Text = nombrechiffre & " x"
                    resultat_trg.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If

        '---triangle gauche vers lui--------------------------------------------------------------------------
        If trg1 = 0 Then

            ' Second mode, tried only when no right-side anchor was found: this piece goes 30 px
            ' left of a placed piece, against its left side.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g" 'code couleur
                                Call couleur_triangle()
                                ' Same ±10 px window, now centred 30 px left of the anchor.
                                ' Example: anchor at Left 100, release at Left 62 gives 62 - 70 =
                                ' -8, so the piece snaps to Left 70.
                                If triangle48_3.Top - ctrl.Top <= 10 And triangle48_3.Top - ctrl.Top >= -10 And triangle48_3.Left - (ctrl.Left - 30) <= 10 And triangle48_3.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The anchor's left-side key is checked here, with codes 1
                                    ' through 4 accepted, the same rule as the first mode's side
                                    ' neighbour.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle48_3.Top = ctrl.Top
                                        triangle48_3.Left = ctrl.Left - 30
                                        triangle48_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode, and nothing in this
                                        ' handler reads it back.
                                        gauche = 1
                                    Else
                                        triangle48_3.Top = triangle48_2.Top
                                        triangle48_3.Left = triangle48_2.Left
                                        Exit Sub 'for ctrl 8------------------------
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece left of the anchor, its side neighbour is searched a further 30 px
            ' left. That neighbour is matched through its right-side key with codes 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d" 'code couleur
                                    Call couleur_triangle()
                                    If triangle48_3.Left - 30 = ctrl2.Left And triangle48_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle48_3.Top = triangle48_2.Top
                                            triangle48_3.Left = triangle48_2.Left
                                            triangle48_3.Enabled = True
                                            Exit Sub 'for ctrl 
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour test is the same one the first mode uses: exactly 53 px down,
            ' same Left, "h" codes 3 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h" 'code couleur
                                    Call couleur_triangle()
                                    If triangle48_3.Top + 53 = ctrl3.Top And triangle48_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle48_3.Top = triangle48_2.Top
                                            triangle48_3.Left = triangle48_2.Left
                                            triangle48_3.Enabled = True
                                            Exit Sub 'for ctrl  
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'verification maximum triangle 60*30--------------------
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_3.Top = ctrl4.Top And triangle48_3.Left = ctrl4.Left And ctrl4.Name <> "triangle48_3" Then
                                    triangle48_3.Enabled = True
                                    triangle48_3.Top = triangle48_2.Top
                                    triangle48_3.Left = triangle48_2.Left
                                    triangle48_3.Enabled = True
                                    Exit Sub 'for ctrl4
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '-------------------------------------------------------------------------------------------------
            'calcul gauche+droite/////////////////////////////-----------------------------
            '-------------------------------------------------------------------------------------------------
            If trg2 = 1 Then
                ' Exercise for the second mode. Row 1 pairs the anchor's left-side digit chiffre2g
                ' with this piece's right-side digit chiffre1d.
                Dim resultat_trg2 As New calculseul()
                resultat_trg2.Show()

                If operation = 1 Then
                    resultat_trg2.chiffre1.Text = chiffre2g
                    resultat_trg2.chiffre2.Text = chiffre1d
                    resultat_trg2.signe1.Text = "+"
                    'calcul4536/////////////////////////////////////////////////////////
                ElseIf operation = 2 Then
                    ' Larger value first, so 2 and 5 are shown as 5 - 2.
                    If chiffre2g > chiffre1d Then
                        resultat_trg2.chiffre1.Text = chiffre2g
                        resultat_trg2.chiffre2.Text = chiffre1d
                    Else
                        resultat_trg2.chiffre1.Text = chiffre1d
                        resultat_trg2.chiffre2.Text = chiffre2g
                    End If
                    resultat_trg2.signe1.Text = "-"
                    'calcul 6325 aléatoire//////////////////////////////////////////////////////
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resultat_trg2.chiffre1.Text = chiffre2g
                        resultat_trg2.chiffre2.Text = chiffre1d
                    Else
                        resultat_trg2.chiffre1.Text = chiffre1d
                        resultat_trg2.chiffre2.Text = chiffre2g
                    End If
                    resultat_trg2.signe1.Text = "x"
                    'calcul 4521////////////////////////////////////////////////////////////
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultat_trg2.chiffre1.Text = chiffre2g
                        resultat_trg2.chiffre2.Text = chiffre1d
                    Else
                        resultat_trg2.chiffre1.Text = chiffre1d
                        resultat_trg2.chiffre2.Text = chiffre2g
                    End If
                    resultat_trg2.signe1.Text = ":"
                End If
                'multiplication de droite inférieur
                If trd2 = 1 Then
                    If operation = 1 Then
                        resultat_trg2.chiffre3.Text = chiffre3d
                        resultat_trg2.chiffre4.Text = chiffre1g
                        resultat_trg2.signe2.Text = "+"
                        'calcul 4536/////////////////////////////////////////////////////////
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat_trg2.chiffre3.Text = chiffre3d
                            resultat_trg2.chiffre4.Text = chiffre1g
                        Else
                            resultat_trg2.chiffre3.Text = chiffre1g
                            resultat_trg2.chiffre4.Text = chiffre3d
                        End If
                        resultat_trg2.signe2.Text = "-"
                        'calcul 6325 aléatoire//////////////////////////////////////////////////////
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resultat_trg2.chiffre3.Text = chiffre3d
                            resultat_trg2.chiffre4.Text = chiffre1g
                        Else
                            resultat_trg2.chiffre3.Text = chiffre1g
                            resultat_trg2.chiffre4.Text = chiffre3d
                        End If
                        resultat_trg2.signe2.Text = "x"
                        'calcul 4521////////////////////////////////////////////////////////////
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat_trg2.chiffre3.Text = chiffre3d
                            resultat_trg2.chiffre4.Text = chiffre1g
                        Else
                            resultat_trg2.chiffre3.Text = chiffre1g
                            resultat_trg2.chiffre4.Text = chiffre3d
                        End If
                        resultat_trg2.signe2.Text = ":"
                    End If
                End If
                'multiplication du bas de droite
                If trh2 = 1 Then
                    If operation = 1 Then
                        resultat_trg2.chiffre5.Text = chiffre4h
                        resultat_trg2.chiffre6.Text = chiffre1b
                        resultat_trg2.signe3.Text = "+"
                        'calcul 4536/////////////////////////////////////////////////////////
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultat_trg2.chiffre5.Text = chiffre4h
                            resultat_trg2.chiffre6.Text = chiffre1b
                        Else
                            resultat_trg2.chiffre5.Text = chiffre1b
                            resultat_trg2.chiffre6.Text = chiffre4h
                        End If
                        resultat_trg2.signe3.Text = "-"
                        'calcul 6325 aléatoire//////////////////////////////////////////////////////
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resultat_trg2.chiffre5.Text = chiffre4h
                            resultat_trg2.chiffre6.Text = chiffre1b
                        Else
                            resultat_trg2.chiffre5.Text = chiffre1b
                            resultat_trg2.chiffre6.Text = chiffre4h
                        End If
                        resultat_trg2.signe3.Text = "x"
                        'calcul 4521////////////////////////////////////////////////////////////
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultat_trg2.chiffre5.Text = chiffre4h
                            resultat_trg2.chiffre6.Text = chiffre1b
                        Else
                            resultat_trg2.chiffre5.Text = chiffre1b
                            resultat_trg2.chiffre6.Text = chiffre4h
                        End If
                        resultat_trg2.signe3.Text = ":"
                    End If
                End If
                'si la additionneur de droite n'est utilisé
                If trd2 = 0 Then
                    resultat_trg2.chiffre3.Text = "/"
                    resultat_trg2.chiffre4.Text = "/"
                    resultat_trg2.resultat2.Text = "/"
                    resultat_trg2.resultat2.Enabled = False
                End If
                'si l'additionneur d'a côté n'est utilisé
                If trh2 = 0 Then
                    resultat_trg2.chiffre5.Text = "/"
                    resultat_trg2.chiffre6.Text = "/"
                    resultat_trg2.resultat3.Text = "/"
                    resultat_trg2.resultat3.Enabled = False
                End If
                'si l'additionneur de côté et de droite n'est pas utilisé
                If trd2 = 0 And trh2 = 0 Then
                    resultat_trg2.total.Text = "/"
                    resultat_trg2.total.Enabled = False
                End If

                'affichage des multiplications
                If chiffremultiple = 1 Then
                    resultat_trg2.m1.Text = nombrechiffre & " x"
                    resultat_trg2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resultat_trg2.m3.Text = nombrechiffre & " x"
                        resultat_trg2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resultat_trg2.m5.Text = nombrechiffre & " x"
                        resultat_trg2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        '-------------------------------------------------------------------------------------------------
        'triangle du haut vers lui
        '-------------------------------------------------------------------------------------------------

        If trg1 = 0 And trg2 = 0 Then


            ' Third mode, tried only when both side modes failed: this piece goes 53 px above a
            ' placed piece and is matched through that piece's "h" key.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same base filter as the first mode: only placed pieces higher than
                            ' socle1 by more than one triangle1_1 height are candidates.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h" 'code couleur
                                Call couleur_triangle()
                                ' Adding 53 moves the target slot up by one row. Example: anchor
                                ' at Top 300, release at Top 250 gives 250 - 300 + 53 = 3, which
                                ' is within ±10, so the piece snaps to Top 247.
                                If triangle48_3.Top - ctrl.Top + 53 <= 10 And triangle48_3.Top - ctrl.Top + 53 >= -10 And triangle48_3.Left - ctrl.Left <= 10 And triangle48_3.Left - ctrl.Left >= -10 Then

                                    ' Only codes 3 and 4 on the anchor's "h" side are accepted,
                                    ' the same rule used for lower neighbours.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle48_3.Top = ctrl.Top - 53
                                        triangle48_3.Left = ctrl.Left
                                        triangle48_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle48_3.Top = triangle48_2.Top
                                        triangle48_3.Left = triangle48_2.Left
                                        Exit Sub 'for ctrl 8------------------------
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After an upper snap, side neighbours are looked for on both sides. The left one sits
            ' exactly 30 px left and is matched through its "d" key with codes 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d" 'code couleur
                                    Call couleur_triangle()
                                    If triangle48_3.Left - 30 = ctrl2.Left And triangle48_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle48_3.Top = triangle48_2.Top
                                            triangle48_3.Left = triangle48_2.Left
                                            triangle48_3.Enabled = True
                                            Exit Sub 'for ctrl 
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right-hand neighbour sits exactly 30 px right at the same Top and is matched
            ' through its "g" key, with codes 1 through 4 accepted.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g" 'code couleur
                                    Call couleur_triangle()
                                    If triangle48_3.Left + 30 = ctrl3.Left And triangle48_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle48_3.Top = triangle48_2.Top
                                            triangle48_3.Left = triangle48_2.Left
                                            triangle48_3.Enabled = True
                                            Exit Sub 'for ctrl
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'verification maximum triangle 60*30--------------------
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_3.Top = ctrl4.Top And triangle48_3.Left = ctrl4.Left And ctrl4.Name <> "triangle48_3" Then
                                    triangle48_3.Enabled = True
                                    triangle48_3.Top = triangle48_2.Top
                                    triangle48_3.Left = triangle48_2.Left
                                    triangle48_3.Enabled = True
                                    Exit Sub 'for ctrl4
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '-------------------------------------------------------------------------------------------------
            'calcul gauche+droite/////////////////////////////-----------------------------
            '-------------------------------------------------------------------------------------------------
            If trg3 = 1 Then
                ' Exercise for the third mode. Row 1 pairs the anchor's digit chiffre2h with this
                ' piece's bottom digit chiffre1b.
                Dim resultat_trg3 As New calculseul()
                resultat_trg3.Show()

                If operation = 1 Then
                    resultat_trg3.chiffre1.Text = chiffre2h
                    resultat_trg3.chiffre2.Text = chiffre1b
                    resultat_trg3.signe1.Text = "+"
                    'calcul4536/////////////////////////////////////////////////////////
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        resultat_trg3.chiffre1.Text = chiffre2h
                        resultat_trg3.chiffre2.Text = chiffre1b
                    Else
                        resultat_trg3.chiffre1.Text = chiffre1b
                        resultat_trg3.chiffre2.Text = chiffre2h
                    End If
                    resultat_trg3.signe1.Text = "-"
                    'calcul 6325 aléatoire//////////////////////////////////////////////////////
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resultat_trg3.chiffre1.Text = chiffre2h
                        resultat_trg3.chiffre2.Text = chiffre1b
                    Else
                        resultat_trg3.chiffre1.Text = chiffre1b
                        resultat_trg3.chiffre2.Text = chiffre2h
                    End If
                    resultat_trg3.signe1.Text = "x"
                    'calcul 4521////////////////////////////////////////////////////////////
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        resultat_trg3.chiffre1.Text = chiffre2h
                        resultat_trg3.chiffre2.Text = chiffre1b
                    Else
                        resultat_trg3.chiffre1.Text = chiffre1b
                        resultat_trg3.chiffre2.Text = chiffre2h
                    End If
                    resultat_trg3.signe1.Text = ":"
                End If
                'mult de droite supérieur
                If trd3 = 1 Then
                    If operation = 1 Then
                        resultat_trg3.chiffre3.Text = chiffre3d
                        resultat_trg3.chiffre4.Text = chiffre1g
                        resultat_trg3.signe2.Text = "+"
                        'calcul 4536/////////////////////////////////////////////////////////
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat_trg3.chiffre3.Text = chiffre3d
                            resultat_trg3.chiffre4.Text = chiffre1g
                        Else
                            resultat_trg3.chiffre3.Text = chiffre1g
                            resultat_trg3.chiffre4.Text = chiffre3d
                        End If
                        resultat_trg3.signe2.Text = "-"
                        'calcul 6325 aléatoire//////////////////////////////////////////////////////
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resultat_trg3.chiffre3.Text = chiffre3d
                            resultat_trg3.chiffre4.Text = chiffre1g
                        Else
                            resultat_trg3.chiffre3.Text = chiffre1g
                            resultat_trg3.chiffre4.Text = chiffre3d
                        End If
                        resultat_trg3.signe2.Text = "x"
                        'calcul 4521////////////////////////////////////////////////////////////
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat_trg3.chiffre3.Text = chiffre3d
                            resultat_trg3.chiffre4.Text = chiffre1g
                        Else
                            resultat_trg3.chiffre3.Text = chiffre1g
                            resultat_trg3.chiffre4.Text = chiffre3d
                        End If
                        resultat_trg3.signe2.Text = ":"
                    End If
                End If
                'mult du haut
                If trh3 = 1 Then
                    If operation = 1 Then
                        resultat_trg3.chiffre5.Text = chiffre4h
                        resultat_trg3.chiffre6.Text = chiffre1b
                        resultat_trg3.signe3.Text = "+"
                        'calcul 4536/////////////////////////////////////////////////////////
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultat_trg3.chiffre5.Text = chiffre4h
                            resultat_trg3.chiffre6.Text = chiffre1b
                        Else
                            resultat_trg3.chiffre5.Text = chiffre1b
                            resultat_trg3.chiffre6.Text = chiffre4h
                        End If
                        resultat_trg3.signe3.Text = "-"
                        'calcul 6325 aléatoire//////////////////////////////////////////////////////
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resultat_trg3.chiffre5.Text = chiffre4h
                            resultat_trg3.chiffre6.Text = chiffre1b
                        Else
                            resultat_trg3.chiffre5.Text = chiffre1b
                            resultat_trg3.chiffre6.Text = chiffre4h
                        End If
                        resultat_trg3.signe3.Text = "x"
                        'calcul 4521////////////////////////////////////////////////////////////
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultat_trg3.chiffre5.Text = chiffre4h
                            resultat_trg3.chiffre6.Text = chiffre1b
                        Else
                            resultat_trg3.chiffre5.Text = chiffre1b
                            resultat_trg3.chiffre6.Text = chiffre4h
                        End If
                        resultat_trg3.signe3.Text = ":"
                    End If
                End If
                'si la additionneur de droite n'est utilisé
                If trd3 = 0 Then
                    resultat_trg3.chiffre3.Text = "/"
                    resultat_trg3.chiffre4.Text = "/"
                    resultat_trg3.resultat2.Text = "/"
                    resultat_trg3.resultat2.Enabled = False
                End If
                'si l'additionneur d'a côté n'est utilisé
                If trh3 = 0 Then
                    resultat_trg3.chiffre5.Text = "/"
                    resultat_trg3.chiffre6.Text = "/"
                    resultat_trg3.resultat3.Text = "/"
                    resultat_trg3.resultat3.Enabled = False
                End If
                'si l'additionneur de côté et de droite n'est pas utilisé
                If trd3 = 0 And trh3 = 0 Then
                    resultat_trg3.total.Text = "/"
                    resultat_trg3.total.Enabled = False
                End If
                ' Multiplier labels are filled only when chiffremultiple is 1, and only for rows
                ' in use.
                If chiffremultiple = 1 Then
                    resultat_trg3.m1.Text = nombrechiffre & " x"
                    resultat_trg3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resultat_trg3.m3.Text = nombrechiffre & " x"
                        resultat_trg3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resultat_trg3.m5.Text = nombrechiffre & " x"
                        resultat_trg3.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If
        End If
        '-------------------------------------------------------------------
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' At most one mode can set its flag on a release, because each later mode runs only
            ' when the earlier ones failed. So a successful drop raises the count by exactly one,
            ' and compteur shows the new value.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' Reached only when no mode snapped. The piece returns to triangle48_2's position.
            ' Rejections inside the scans have already left through Exit Sub before this point.
            triangle48_3.Top = triangle48_2.Top
            triangle48_3.Left = triangle48_2.Left
        End If
    End Sub
End Class
