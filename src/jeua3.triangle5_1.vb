' Handles the release of the draggable tile triangle5_1 on Panel1. The tile either snaps beside a
' placed triangle whose facing side has an accepted couleur, or goes back to the spot held by
' triangle5_2. The drop is tried against an anchor on the tile's left first, then on its right,
' then below it, and each later attempt runs only when the earlier ones found nothing. The
' matching attempt sets trg1, trg2 or trg3 and records the anchor's face value; the remaining
' sides are then checked for placed neighbours, which set the trd and trh flags. A successful drop
' opens a calculseul form with up to three operations that pair neighbour values with this tile's
' fixed face values, and it raises compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse-button release over triangle5_1. The nine flags are reset on each pass,
    ''' so a drop is judged only from the controls' current positions and Enabled states plus the
    ''' shared fields it reads, such as operation, chiffremultiple and nombrechiffre.
    ''' </summary>
    Private Sub triangle5_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_1.MouseUpEvent
        ' With the VB-style button codes used here, 2 is the right button and 1 the left. A right
        ' click swaps this tile for triangle5_2, and the rest of the handler does not run.
        If e.button = 2 Then
            ' Only visibility and z-order change here; triangle5_2 is not moved by this handler,
            ' so the rest of the method can use its Top and Left as the home position for
            ' triangle5_1.
            triangle5_1.Visible = False
            triangle5_2.Visible = True
            triangle5_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A release with any other button except the right
        ' one still runs the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' trg1, trg2 and trg3 record which of the three anchor searches snapped the tile; trd and
        ' trh record whether a side or lower neighbour was also found for that search. All start
        ' at 0 so that the checks at the end reflect this drop only.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        'gauche
        chiffre1g = 8  ' doit etre identique a la face du tetraedre qui répond a la question 
        chiffre1d = 6 ' face de droite
        chiffre1b = 7 ' face basse
        ' First attempt: find a placed anchor just left of the tile. The code builds the names
        ' triangle1_2 to triangle61_6 with even suffixes only, 183 names in all, and compares each
        ' one against every control in Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. It must also sit higher
                        ' than socle1 by more than the height of triangle1_1. For example, with
                        ' socle1.Top = 400 and a height of 53, only anchors with Top below 347
                        ' count.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starting at character 9 drops the eight-letter prefix
                            ' "triangle", so triangle12_4 gives couleur1 = "coul12_4d". The
                            ' trailing d selects the anchor's right side, which faces this tile's
                            ' left side. couleur is read right after couleur_triangle is called.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap tolerance is 10 pixels each way around the point 30 pixels
                            ' right of the anchor, at the same height. Example: anchor at Left
                            ' 100, Top 200 and a release at Left 136, Top 195 give offsets of 6
                            ' and -5, both in range, so the tile snaps to Left 130, Top 200.
                            If triangle5_1.Top - ctrl.Top <= 10 And triangle5_1.Top - ctrl.Top >= -10 And triangle5_1.Left - (ctrl.Left + 30) <= 10 And triangle5_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' si le triangle et la face sont lachés dans la boite
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre gets the same coul name before chiffrage is called,
                                    ' and the value is then taken from chiffred, which matches the
                                    ' d suffix. That value becomes the first operand of row one.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap stores exact coordinates (anchor Left + 30, same
                                    ' Top). Because of this, the neighbour and overlap checks
                                    ' below can use plain equality instead of a tolerance.
                                    triangle5_1.Top = ctrl.Top
                                    triangle5_1.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, in the same way the
                                    ' scans here recognise placed anchors.
                                    triangle5_1.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle5_1.Top = triangle5_2.Top
                                    triangle5_1.Left = triangle5_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next
        '3e alignement
        If trg1 = 1 Then
            ' Right-hand neighbour: a placed control exactly 30 pixels right at the same Top, with
            ' no tolerance. Its left side (g suffix) faces this tile's right side and needs
            ' couleur 3 or 4.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle5_1.Left + 30 = ctrl2.Left And triangle5_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g goes into row two of the form, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A wrong couleur undoes the snap. The tile returns home
                                        ' and is re-enabled, because it was disabled when it
                                        ' snapped and would otherwise stay marked as placed.
                                        triangle5_1.Top = triangle5_2.Top
                                        triangle5_1.Left = triangle5_2.Left
                                        triangle5_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next
                Next
            Next
        End If
        '2 eme alignement
        If trg1 = 1 Then
            ' Lower neighbour: a placed control exactly 53 pixels below at the same Left. Its h
            ' side faces this tile's bottom and must have couleur 1 or 4; its value goes to
            ' chiffre4h and row three.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle5_1.Top + 53 = ctrl3.Top And triangle5_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle5_1.Top = triangle5_2.Top
                                        triangle5_1.Left = triangle5_2.Left
                                        triangle5_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

        End If

        ' Overlap check over the odd-suffixed names triangle1_1 to triangle61_5: any placed
        ' control at exactly the tile's position rejects the drop. triangle5_1 is itself
        ' odd-suffixed and was just disabled at that spot, so the name test keeps it from matching
        ' itself. The check runs before the form is built, so a rejected drop opens nothing and
        ' does not raise the counter.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle5_1.Top = ctrl4.Top And triangle5_1.Left = ctrl4.Left And Not (ctrl4.Name = "triangle5_1") Then
                                triangle5_1.Enabled = True
                                triangle5_1.Top = triangle5_2.Top
                                triangle5_1.Left = triangle5_2.Left
                                triangle5_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' ------------------------------------creation de la situation--------------------------
        'boite de dialogue

        'cree le nombre de chiffre de facon aléatoire
        If trg1 = 1 Then
            ' calculseul is opened with Show, which does not block, so execution continues and
            ' fills the fields after the form is already visible. Each accepted drop creates a new
            ' form.
            Dim f As New calculseul
            f.Show()
            ' operation picks one operator for all rows: 1 adds, 2 subtracts, 3 multiplies and 4
            ' divides. Any other value leaves the operand boxes and signs untouched by this code.
            If operation = 1 Then ' choix de l'operation aléatoire
                f.chiffre1.Text = chiffre2d
                f.chiffre2.Text = chiffre1g
                f.signe1.Text = "+"
            ElseIf operation = 2 Then 'choix de l'operation aléatoire
                ' For subtraction the greater value goes first. For example, chiffre2d = 3 with
                ' chiffre1g = 8 shows 8 - 3. On a tie, the else branch puts chiffre1g first, which
                ' reads the same.
                If chiffre2d > chiffre1g Then
                    f.chiffre1.Text = chiffre2d
                    f.chiffre2.Text = chiffre1g
                Else
                    f.chiffre1.Text = chiffre1g
                    f.chiffre2.Text = chiffre2d
                End If
                f.signe1.Text = "-"
            ElseIf operation = 3 Then 'choix de l'operation aléatoire

                Randomize()
                ' Randomize reseeds from the system timer, and because Rnd returns less than 1,
                ' Int(2 * Rnd() + 1) gives 1 or 2. This picks a random operand order for
                ' multiplication, where order does not change the product.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    f.chiffre1.Text = chiffre2d
                    f.chiffre2.Text = chiffre1g
                Else
                    f.chiffre1.Text = chiffre1g
                    f.chiffre2.Text = chiffre2d
                End If
                f.signe1.Text = "x"
            ElseIf operation = 4 Then 'choix de l'operation aléatoire
                ' Division uses the same larger-first order as subtraction, so the left operand is
                ' never the smaller one.
                If chiffre2d > chiffre1g Then
                    f.chiffre1.Text = chiffre2d
                    f.chiffre2.Text = chiffre1g
                Else
                    f.chiffre1.Text = chiffre1g
                    f.chiffre2.Text = chiffre2d
                End If
                f.signe1.Text = ":"
            End If
            ' Row two is filled only when the right-hand neighbour matched. It pairs chiffre3g
            ' with the tile's right face chiffre1d and uses the same ordering rules per operator
            ' as row one.
            If trd1 = 1 Then
                If operation = 1 Then ' choix de l'operation (addition)
                    f.chiffre3.Text = chiffre3g
                    f.chiffre4.Text = chiffre1d
                    f.signe2.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    If chiffre3g > chiffre1d Then
                        f.chiffre3.Text = chiffre3g
                        f.chiffre4.Text = chiffre1d
                    Else
                        f.chiffre3.Text = chiffre1d
                        f.chiffre4.Text = chiffre3g
                    End If
                    f.signe2.Text = "-"
                ElseIf operation = 3 Then ' choix de l'operation multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        f.chiffre3.Text = chiffre3g
                        f.chiffre4.Text = chiffre1d
                    Else
                        f.chiffre3.Text = chiffre1d
                        f.chiffre4.Text = chiffre3g
                    End If
                    f.signe2.Text = "x"
                ElseIf operation = 4 Then ' choix de l'operation division
                    If chiffre3g > chiffre1d Then
                        f.chiffre3.Text = chiffre3g
                        f.chiffre4.Text = chiffre1d
                    Else
                        f.chiffre3.Text = chiffre1d
                        f.chiffre4.Text = chiffre3g
                    End If
                    f.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the lower neighbour's chiffre4h with the tile's bottom face
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then ' choix de l'operation aléatoire : addition
                    f.chiffre5.Text = chiffre4h
                    f.chiffre6.Text = chiffre1b
                    f.signe3.Text = "+"
                ElseIf operation = 2 Then 'choix de l'operation aléatoire :soustraction
                    If chiffre4h > chiffre1b Then
                        f.chiffre5.Text = chiffre4h
                        f.chiffre6.Text = chiffre1b
                    Else
                        f.chiffre5.Text = chiffre1b
                        f.chiffre6.Text = chiffre4h
                    End If
                    f.signe3.Text = "-"
                ElseIf operation = 3 Then 'choix de l'operation : multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        f.chiffre5.Text = chiffre4h
                        f.chiffre6.Text = chiffre1b
                    Else
                        f.chiffre5.Text = chiffre1b
                        f.chiffre6.Text = chiffre4h
                    End If
                    f.signe3.Text = "x"
                ElseIf operation = 4 Then 'choix de l'operation : division
                    If chiffre4h > chiffre1b Then
                        f.chiffre5.Text = chiffre4h
                        f.chiffre6.Text = chiffre1b
                    Else
                        f.chiffre5.Text = chiffre1b
                        f.chiffre6.Text = chiffre4h
                    End If
                    f.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour gets "/" in every box, and its result field is disabled so
            ' it cannot be answered.
            If trd1 = 0 Then
                f.chiffre3.Text = "/"
                f.chiffre4.Text = "/"
                f.resultat2.Text = "/"
                f.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                f.chiffre5.Text = "/"
                f.chiffre6.Text = "/"
                f.resultat3.Text = "/"
                f.resultat3.Enabled = False
            End If
            ' The total field is disabled only when both extra rows are empty, which leaves row
            ' one as the only calculation.
            If trd1 = 0 And trh1 = 0 Then
                f.total.Text = "/"
                f.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each operand that is shown gets a label of nombrechiffre
            ' followed by " x". For example, nombrechiffre = 3 makes m1 read "3 x". Labels for
            ' empty rows are left alone.
            If chiffremultiple = 1 Then
                f.m1.Text = nombrechiffre & " x"
                f.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    f.m3.Text = nombrechiffre & " x"
                    f.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    f.m5.Text = nombrechiffre & " x"
                    f.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        'etape2face droite trg1=0 trg2=0 trg3=0
        If trg1 = 0 Then
            ' Second attempt, run only when no left-hand anchor snapped. Here the anchor lies to
            ' the tile's right, so the target point is 30 pixels left of the anchor, and the
            ' anchor's g side must have couleur 3 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is the same 10-pixel window as the first attempt, mirrored.
                                ' An anchor at Left 100 accepts a release between Left 60 and Left
                                ' 80, and the tile then snaps to Left 70.
                                If triangle5_1.Top - ctrl.Top <= 10 And triangle5_1.Top - ctrl.Top >= -10 And triangle5_1.Left - (ctrl.Left - 30) <= 10 And triangle5_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' si le triangle et la face sont lachés dans la boite
                                    If couleur = 3 Or couleur = 4 Then 'et bien placé
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The value comes from chiffreg, matching the g suffix,
                                        ' and it becomes row one's operand next to the tile's
                                        ' right face chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle5_1.Top = ctrl.Top
                                        triangle5_1.Left = ctrl.Left - 30
                                        triangle5_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle5_1.Top = triangle5_2.Top
                                        triangle5_1.Left = triangle5_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next
                Next
            Next
            '3e a droite
            If trg2 = 1 Then
                ' The other side neighbour is now on the left: an exact match 30 pixels left,
                ' whose d side meets this tile's left face chiffre1g. It supplies chiffre3d for
                ' row two.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle5_1.Left - 30 = ctrl2.Left And triangle5_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle5_1.Top = triangle5_2.Top
                                            triangle5_1.Left = triangle5_2.Left
                                            triangle5_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If
            '2 eme bas
            If trg2 = 1 Then
                ' The lower-neighbour search repeats the first attempt's rule unchanged and writes
                ' the same chiffre4h field.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle5_1.Top + 53 = ctrl3.Top And triangle5_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle5_1.Top = triangle5_2.Top
                                            triangle5_1.Left = triangle5_2.Left
                                            triangle5_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' Same overlap test as after the first attempt. A hit reverses the snap before any
            ' form is opened.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_1.Top = ctrl4.Top And triangle5_1.Left = ctrl4.Left And Not (ctrl4.Name = "triangle5_1") Then
                                    triangle5_1.Enabled = True
                                    triangle5_1.Top = triangle5_2.Top
                                    triangle5_1.Left = triangle5_2.Left
                                    triangle5_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' ------------------------------------creation de la situation--------------------------
            'boite de dialogue

            'cree le nombre de chiffre de facon aléatoire
            If trg2 = 1 Then
                ' Form for the second attempt. Row one pairs the anchor's chiffre2g with the
                ' tile's right face chiffre1d, and row two pairs chiffre3d with chiffre1g,
                ' mirroring the first attempt's layout.
                Dim g As New calculseul
                g.Show()
                If operation = 1 Then ' choix de l'operation aléatoire
                    g.chiffre1.Text = chiffre2g
                    g.chiffre2.Text = chiffre1d
                    g.signe1.Text = "+"
                ElseIf operation = 2 Then 'choix de l'operation aléatoire
                    If chiffre2g > chiffre1d Then
                        g.chiffre1.Text = chiffre2g
                        g.chiffre2.Text = chiffre1d
                    Else
                        g.chiffre1.Text = chiffre1d
                        g.chiffre2.Text = chiffre2g
                    End If
                    g.signe1.Text = "-"
                ElseIf operation = 3 Then 'choix de l'operation aléatoire

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        g.chiffre1.Text = chiffre2g
                        g.chiffre2.Text = chiffre1d
                    Else
                        g.chiffre1.Text = chiffre1d
                        g.chiffre2.Text = chiffre2g
                    End If
                    g.signe1.Text = "x"
                ElseIf operation = 4 Then 'choix de l'operation aléatoire
                    If chiffre2g > chiffre1d Then
                        g.chiffre1.Text = chiffre2g
                        g.chiffre2.Text = chiffre1d
                    Else
                        g.chiffre1.Text = chiffre1d
                        g.chiffre2.Text = chiffre2g
                    End If
                    g.signe1.Text = ":"
                End If
                ' Row two follows the same ordering rules per operator, using the left neighbour's
                ' chiffre3d against chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then ' choix de l'operation (addition)
                        g.chiffre3.Text = chiffre3d
                        g.chiffre4.Text = chiffre1g
                        g.signe2.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre3d > chiffre1g Then
                            g.chiffre3.Text = chiffre3d
                            g.chiffre4.Text = chiffre1g
                        Else
                            g.chiffre3.Text = chiffre1g
                            g.chiffre4.Text = chiffre3d
                        End If
                        g.signe2.Text = "-"
                    ElseIf operation = 3 Then ' choix de l'operation multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            g.chiffre3.Text = chiffre3d
                            g.chiffre4.Text = chiffre1g
                        Else
                            g.chiffre3.Text = chiffre1g
                            g.chiffre4.Text = chiffre3d
                        End If
                        g.signe2.Text = "x"
                    ElseIf operation = 4 Then ' choix de l'operation division
                        If chiffre3d > chiffre1g Then
                            g.chiffre3.Text = chiffre3d
                            g.chiffre4.Text = chiffre1g
                        Else
                            g.chiffre3.Text = chiffre1g
                            g.chiffre4.Text = chiffre3d
                        End If
                        g.signe2.Text = ":"
                    End If
                End If
                ' Row three is built exactly as in the first attempt, from chiffre4h and
                ' chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then ' choix de l'operation aléatoire : addition
                        g.chiffre5.Text = chiffre4h
                        g.chiffre6.Text = chiffre1b
                        g.signe3.Text = "+"
                    ElseIf operation = 2 Then 'choix de l'operation aléatoire :soustraction
                        If chiffre4h > chiffre1b Then
                            g.chiffre5.Text = chiffre4h
                            g.chiffre6.Text = chiffre1b
                        Else
                            g.chiffre5.Text = chiffre1b
                            g.chiffre6.Text = chiffre4h
                        End If
                        g.signe3.Text = "-"
                    ElseIf operation = 3 Then 'choix de l'operation : multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            g.chiffre5.Text = chiffre4h
                            g.chiffre6.Text = chiffre1b
                        Else
                            g.chiffre5.Text = chiffre1b
                            g.chiffre6.Text = chiffre4h
                        End If
                        g.signe3.Text = "x"
                    ElseIf operation = 4 Then 'choix de l'operation : division
                        If chiffre4h > chiffre1b Then
                            g.chiffre5.Text = chiffre4h
                            g.chiffre6.Text = chiffre1b
                        Else
                            g.chiffre5.Text = chiffre1b
                            g.chiffre6.Text = chiffre4h
                        End If
                        g.signe3.Text = ":"
                    End If
                End If
                ' Empty rows are blanked with "/" and their result fields disabled, just as in the
                ' first attempt's form.
                If trd2 = 0 Then
                    g.chiffre3.Text = "/"
                    g.chiffre4.Text = "/"
                    g.resultat2.Text = "/"
                    g.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    g.chiffre5.Text = "/"
                    g.chiffre6.Text = "/"
                    g.resultat3.Text = "/"
                    g.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    g.total.Text = "/"
                    g.total.Enabled = False
                End If
                If chiffremultiple = 1 Then

                    g.m1.Text = nombrechiffre & " x"
                    g.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        g.m3.Text = nombrechiffre & " x"
                        g.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        g.m5.Text = nombrechiffre & " x"
                        g.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'etape2 trg1=0 trg2=0 trg3=1
        If trg1 = 0 And trg2 = 0 Then
            ' Third attempt, run only when neither side anchor snapped. The anchor now lies below
            ' the tile with its h side against the tile's bottom, and it must have couleur 1 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The window is centred 53 pixels above the anchor. An anchor at
                                ' Top 300, Left 100 accepts release Tops from 237 to 257 and Lefts
                                ' from 90 to 110, and the tile then snaps to Top 247, Left 100.
                                If triangle5_1.Top - ctrl.Top + 53 <= 10 And triangle5_1.Top - ctrl.Top + 53 >= -10 And triangle5_1.Left - ctrl.Left <= 10 And triangle5_1.Left - ctrl.Left >= -10 Then
                                    ' si le triangle et la face sont lachés dans la boite
                                    If couleur = 1 Or couleur = 4 Then 'et bien placé
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h becomes row one's operand, paired with the
                                        ' tile's bottom face chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle5_1.Top = ctrl.Top - 53
                                        triangle5_1.Left = ctrl.Left
                                        triangle5_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle5_1.Top = triangle5_2.Top
                                        triangle5_1.Left = triangle5_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next
                Next
            Next
            '3e a droite
            If trg3 = 1 Then
                ' Left side neighbour: an exact match 30 pixels left, whose d side meets
                ' chiffre1g. It supplies chiffre3d and sets trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle5_1.Left - 30 = ctrl2.Left And triangle5_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle5_1.Top = triangle5_2.Top
                                            triangle5_1.Left = triangle5_2.Left
                                            triangle5_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If
            '3 eme alignement
            If trg3 = 1 Then
                ' Right side neighbour: an exact match 30 pixels right, whose g side needs couleur
                ' 3 or 4. A wrong couleur undoes the snap like the other neighbour checks.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle5_1.Left + 30 = ctrl3.Left And triangle5_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle5_1.Top = triangle5_2.Top
                                            triangle5_1.Left = triangle5_2.Left
                                            triangle5_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' Same overlap test again. A hit sends the tile home before the form is built or the
            ' counter changes.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_1.Top = ctrl4.Top And triangle5_1.Left = ctrl4.Left And Not (ctrl4.Name = "triangle5_1") Then
                                    triangle5_1.Enabled = True
                                    triangle5_1.Top = triangle5_2.Top
                                    triangle5_1.Left = triangle5_2.Left
                                    triangle5_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' ------------------------------------creation de la situation--------------------------
            'boite de dialogue
            If trg3 = 1 Then
                ' Form for the third attempt. Row one pairs the anchor's chiffre2h with chiffre1b,
                ' and row two pairs chiffre3d with chiffre1g.
                Dim h As New calculseul
                h.Show()
                If operation = 1 Then ' choix de l'operation aléatoire
                    h.chiffre1.Text = chiffre2h
                    h.chiffre2.Text = chiffre1b
                    h.signe1.Text = "+"
                ElseIf operation = 2 Then 'choix de l'operation aléatoire
                    If chiffre2h > chiffre1b Then
                        h.chiffre1.Text = chiffre2h
                        h.chiffre2.Text = chiffre1b
                    Else
                        h.chiffre1.Text = chiffre1b
                        h.chiffre2.Text = chiffre2h
                    End If
                    h.signe1.Text = "-"
                ElseIf operation = 3 Then 'choix de l'operation aléatoire

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        h.chiffre1.Text = chiffre2h
                        h.chiffre2.Text = chiffre1b
                    Else
                        h.chiffre1.Text = chiffre1b
                        h.chiffre2.Text = chiffre2h
                    End If
                    h.signe1.Text = "x"
                ElseIf operation = 4 Then 'choix de l'operation aléatoire
                    If chiffre2h > chiffre1b Then
                        h.chiffre1.Text = chiffre2h
                        h.chiffre2.Text = chiffre1b
                    Else
                        h.chiffre1.Text = chiffre1b
                        h.chiffre2.Text = chiffre2h
                    End If
                    h.signe1.Text = ":"
                End If
                ' Row two uses the same ordering rules per operator as in the other two forms.
                If trd3 = 1 Then
                    If operation = 1 Then ' choix de l'operation (addition)
                        h.chiffre3.Text = chiffre3d
                        h.chiffre4.Text = chiffre1g
                        h.signe2.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre3d > chiffre1g Then
                            h.chiffre3.Text = chiffre3d
                            h.chiffre4.Text = chiffre1g
                        Else
                            h.chiffre3.Text = chiffre1g
                            h.chiffre4.Text = chiffre3d
                        End If
                        h.signe2.Text = "-"
                    ElseIf operation = 3 Then ' choix de l'operation multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            h.chiffre3.Text = chiffre3d
                            h.chiffre4.Text = chiffre1g
                        Else
                            h.chiffre3.Text = chiffre1g
                            h.chiffre4.Text = chiffre3d
                        End If
                        h.signe2.Text = "x"
                    ElseIf operation = 4 Then ' choix de l'operation division
                        If chiffre3d > chiffre1g Then
                            h.chiffre3.Text = chiffre3d
                            h.chiffre4.Text = chiffre1g
                        Else
                            h.chiffre3.Text = chiffre1g
                            h.chiffre4.Text = chiffre3d
                        End If
                        h.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then ' choix de l'operation aléatoire : addition
                        h.chiffre5.Text = chiffre4h
                        h.chiffre6.Text = chiffre1b
                        h.signe3.Text = "+"
                    ElseIf operation = 2 Then 'choix de l'operation aléatoire :soustraction
                        If chiffre4h > chiffre1b Then
                            h.chiffre5.Text = chiffre4h
                            h.chiffre6.Text = chiffre1b
                        Else
                            h.chiffre5.Text = chiffre1b
                            h.chiffre6.Text = chiffre4h
                        End If
                        h.signe3.Text = "-"
                    ElseIf operation = 3 Then 'choix de l'operation : multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            h.chiffre5.Text = chiffre4h
                            h.chiffre6.Text = chiffre1b
                        Else
                            h.chiffre5.Text = chiffre1b
                            h.chiffre6.Text = chiffre4h
                        End If
                        h.signe3.Text = "x"
                    ElseIf operation = 4 Then 'choix de l'operation : division
                        If chiffre4h > chiffre1b Then
                            h.chiffre5.Text = chiffre4h
                            h.chiffre6.Text = chiffre1b
                        Else
                            h.chiffre5.Text = chiffre1b
                            h.chiffre6.Text = chiffre4h
                        End If
                        h.signe3.Text = ":"
                    End If
                End If
                ' Empty rows are blanked and disabled as in the other forms, and the total field
                ' is disabled when both extra rows are empty.
                If trd3 = 0 Then
                    h.chiffre3.Text = "/"
                    h.chiffre4.Text = "/"
                    h.resultat2.Text = "/"
                    h.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    h.chiffre5.Text = "/"
                    h.chiffre6.Text = "/"
                    h.resultat3.Text = "/"
                    h.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    h.total.Text = "/"
                    h.total.Enabled = False
                End If
                If chiffremultiple = 1 Then

                    h.m1.Text = nombrechiffre & " x"
                    h.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        h.m3.Text = nombrechiffre & " x"
                        h.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        h.m5.Text = nombrechiffre & " x"
                        h.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' No anchor snapped in any attempt, so the tile returns to triangle5_2's position. It was
        ' not disabled during this pass, so it can still be dragged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle5_1.Top = triangle5_2.Top
            triangle5_1.Left = triangle5_2.Left
        End If
        ' At most one trg flag can be 1 here, because each later attempt runs only when the
        ' earlier ones failed. The counter therefore rises by one for each accepted drop, and
        ' compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
