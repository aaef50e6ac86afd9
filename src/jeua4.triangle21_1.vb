' Handles the mouse release on the triangle21_1 tile. A right release swaps it for triangle21_2;
' any other release tries to snap it next to a disabled (already placed) tile and builds
' arithmetic prompts from the matched edges. Three attempts run in order, each only if the
' previous one found no anchor: 30 px right of a tile (trg1), 30 px left of a tile (trg2), or 53
' px above a tile (trg3). After an anchor is found, exact-position neighbours on the other side
' and below are also checked. Each edge passes only if couleur, checked after couleur_triangle is
' called with a "coul" key in couleur1, has an allowed value; its number is then read through
' chiffrage. A colour mismatch or an overlap sends triangle21_1 back to triangle21_2's position; a
' success opens a calculseul form of up to three rows and increments compteurtriangle.
Imports AxTransPicture
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Works only through shared form fields. The trg, trd and trh flags record which checks
    ''' succeeded during this release, and the chiffre2, chiffre3 and chiffre4h fields hold
    ''' neighbour numbers. triangle21_1.Enabled = False marks the tile as placed. Every Exit Sub
    ''' except the right-button one first moves triangle21_1 to triangle21_2's Top and Left.
    ''' </summary>
    Private Sub triangle21_1_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle21_1.MouseUpEvent

        ' Button 2 swaps the visible tile to triangle21_2. The placement code below does not run
        ' after a right release.
        If e.button = 2 Then
            ' triangle21_1 is hidden, not moved, so its Top, Left and Enabled state stay as they
            ' were.
            triangle21_1.Visible = False
            triangle21_2.Visible = True
            ' BringToFront raises triangle21_2 above its sibling controls so the shown tile is not
            ' covered.
            triangle21_2.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Any button other than 2, button 1 included, goes on
        ' into the placement logic.
        If e.button = 1 Then
            _mouseDown = False
        End If

      
     
        ' All nine flags are reset on every release, so nothing from an earlier drop carries over.
        ' trg1, trg2 and trg3 mark which attempt found an anchor; the trd and trh flags mark extra
        ' neighbours found after it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers for this tile's edges. From the pairing in the forms below, chiffre1g is
        ' used against a tile to its left, chiffre1d against one to its right and chiffre1b
        ' against one below.
        chiffre1g = 5
        chiffre1d = 7
        chiffre1b = 2

        ' First attempt: 61 × 3 = 183 even-suffixed names, triangle1_2 to triangle61_6, each
        ' looked up by walking all of Panel1's controls. Only disabled controls count as placed
        ' tiles. An anchor must also have its Top above socle1.Top minus one tile height
        ' (triangle1_1.Height).
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                ' The built name drives every key. For a = 5, b = 2 it is "triangle5_2", and Mid
                ' from position 9 skips the eight letters of "triangle" to give "5_2".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' For "triangle5_2" this builds "coul5_2d"; the final letter chooses
                            ' which edge of the candidate is checked. couleur_triangle is called
                            ' with this key in couleur1, and the test below reads couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of ±10 px around the spot 30 px right of the candidate,
                            ' at the same Top. Example: a candidate at Left 100, Top 200 accepts
                            ' Left 120 to 140 and Top 190 to 210, then snaps triangle21_1 to Left
                            ' 130, Top 200.
                            If triangle21_1.Top - ctrl.Top <= 10 And triangle21_1.Top - ctrl.Top >= -10 And triangle21_1.Left - (ctrl.Left + 30) <= 10 And triangle21_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' This edge accepts couleur 2 or 4. Any other value rejects the
                                ' whole drop at once; the left and above attempts are not tried.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre gets the same key as couleur1, so the number read
                                    ' through chiffrage belongs to the same edge. chiffred is
                                    ' copied into chiffre2d right away because later checks call
                                    ' chiffrage again.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Exact snapping matters: the neighbour and overlap checks
                                    ' that follow compare positions with equality, not with a
                                    ' window.
                                    triangle21_1.Top = ctrl.Top
                                    triangle21_1.Left = ctrl.Left + 30
                                    ' Disabling marks triangle21_1 as placed; it is re-enabled on
                                    ' each later rejection path before the tile is sent back.
                                    triangle21_1.Enabled = False
                                    trg1 = 1

                                Else
                                    ' On rejection, triangle21_2's Top and Left are the return
                                    ' position. Exit Sub then skips every later check, the form
                                    ' and the counter.
                                    triangle21_1.Top = triangle21_2.Top
                                    triangle21_1.Left = triangle21_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Once anchored, look for a disabled tile exactly 30 px to the right at the same Top.
        ' Neighbour checks drop the socle1 height limit that applies to anchors.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right neighbour's g edge is checked and must give couleur 3
                                ' or 4; for "triangle7_4" the key is "coul7_4g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle21_1.Left + 30 = ctrl2.Left And triangle21_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        'CALCUL
                                        chiffrage()
                                        ' chiffreg is kept in chiffre3g for the second prompt row,
                                        ' and trd1 marks that row as present.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle21_1.Top = triangle21_2.Top
                                        triangle21_1.Left = triangle21_2.Left
                                        ' The anchor step disabled triangle21_1, so a rejection
                                        ' must re-enable it as well as move it back, or it would
                                        ' stay disabled at the return position.
                                        triangle21_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third check after a left anchor: the tile directly below, whose h edge must give couleur
        ' 1 or 4. Its number goes to chiffre4h and trh1 marks the third row.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Exact match only: with triangle21_1 at Top 200, Left 130, only a
                                ' tile at Top 253, Left 130 qualifies.
                                If triangle21_1.Top + 53 = ctrl3.Top And triangle21_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is also written by the trg2 branch, but that
                                        ' branch runs only when trg1 stays 0, so one release never
                                        ' writes it twice.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle21_1.Top = triangle21_2.Top
                                        triangle21_1.Left = triangle21_2.Left
                                        triangle21_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'Pour le remettre 
        For h = 1 To 61 Step 1
            ' Odd suffixes 1, 3 and 5 are scanned. If any disabled one other than triangle21_1
            ' already sits at exactly the same Top and Left, the tile is sent back and the handler
            ' ends before any form opens. This runs whether or not trg1 is 1, so an unsnapped drop
            ' onto such a tile also ends here, before the other two attempts.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops triangle21_1 from matching itself, since suffix
                            ' 1 is part of this scan.
                            If triangle21_1.Top = ctrl4.Top And triangle21_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle21_1" Then
                                triangle21_1.Enabled = True
                                triangle21_1.Top = (triangle21_2.Top)
                                triangle21_1.Left = (triangle21_2.Left)
                                triangle21_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' propositions droite puis gauche.

        If trg1 = 1 Then
            'affichage piece coté droit
            Dim coté As New calculseul
            ' A new calculseul form is opened for each successful anchor and filled after Show.
            ' Row 1 pairs the left anchor's chiffre2d with chiffre1g.
            coté.Show()
            ' operation picks the operator: 1 is "+", 2 is "-", 3 is "x", 4 is ":". Any other
            ' value leaves row 1's numbers and sign unset.
            If operation = 1 Then
                coté.chiffre1.Text = chiffre2d
                coté.chiffre2.Text = chiffre1g
                coté.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. Example: chiffre2d 3 and chiffre1g 5
                ' show chiffre1 "5", chiffre2 "3". On a tie the Else branch shows the same two
                ' values.
                If chiffre2d > chiffre1g Then
                    coté.chiffre1.Text = chiffre2d
                    coté.chiffre2.Text = chiffre1g
                Else
                    coté.chiffre1.Text = chiffre1g
                    coté.chiffre2.Text = chiffre2d
                End If
                coté.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Aléatoire sera soit 1 ou 2
                mul = Int((2 - 1 + 1) * Rnd() + 1)
                If mul = 1 Then
                    coté.chiffre1.Text = chiffre2d
                    coté.chiffre2.Text = chiffre1g
                Else
                    coté.chiffre1.Text = chiffre1g
                    coté.chiffre2.Text = chiffre2d
                End If

                coté.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division follows the same larger-first rule as subtraction, e.g. chiffre1g 5 and
                ' chiffre2d 10 show "10 : 5".
                If chiffre2d > chiffre1g Then
                    coté.chiffre1.Text = chiffre2d
                    coté.chiffre2.Text = chiffre1g
                Else
                    coté.chiffre1.Text = chiffre1g
                    coté.chiffre2.Text = chiffre2d
                End If
                coté.signe1.Text = ":"
            End If


            ' cote droit2 
            If trd1 = 1 Then
                ' Row 2 pairs the right neighbour's chiffre3g with chiffre1d under the same
                ' operator rules. Multiplication draws its own random order, so rows can differ in
                ' operand order.
                If operation = 1 Then
                    coté.chiffre3.Text = chiffre3g
                    coté.chiffre4.Text = chiffre1d
                    coté.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre3g 2 against chiffre1d 7 shows "7 - 2".
                    If chiffre3g > chiffre1d Then
                        coté.chiffre3.Text = chiffre3g
                        coté.chiffre4.Text = chiffre1d
                    Else
                        coté.chiffre3.Text = chiffre1d
                        coté.chiffre4.Text = chiffre3g
                    End If
                    coté.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Aléatoire sera soit 1 ou 2
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        coté.chiffre3.Text = chiffre3g
                        coté.chiffre4.Text = chiffre1d
                    Else
                        coté.chiffre3.Text = chiffre1d
                        coté.chiffre4.Text = chiffre3g
                    End If

                    coté.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        coté.chiffre3.Text = chiffre3g
                        coté.chiffre4.Text = chiffre1d
                    Else
                        coté.chiffre3.Text = chiffre1d
                        coté.chiffre4.Text = chiffre3g
                    End If
                    coté.signe2.Text = ":"
                End If
            End If
            ' cote droit3 
            If trh1 = 1 Then
                ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b.
                If operation = 1 Then
                    coté.chiffre5.Text = chiffre4h
                    coté.chiffre6.Text = chiffre1b
                    coté.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre4h 9 against chiffre1b 2 shows "9 - 2"; chiffre4h 1 shows "2
                    ' - 1".
                    If chiffre4h > chiffre1b Then
                        coté.chiffre5.Text = chiffre4h
                        coté.chiffre6.Text = chiffre1b
                    Else
                        coté.chiffre5.Text = chiffre1b
                        coté.chiffre6.Text = chiffre4h
                    End If
                    coté.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Aléatoire sera soit 1 ou 2
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        coté.chiffre5.Text = chiffre4h
                        coté.chiffre6.Text = chiffre1b
                    Else
                        coté.chiffre5.Text = chiffre1b
                        coté.chiffre6.Text = chiffre4h
                    End If

                    coté.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        coté.chiffre5.Text = chiffre4h
                        coté.chiffre6.Text = chiffre1b
                    Else
                        coté.chiffre5.Text = chiffre1b
                        coté.chiffre6.Text = chiffre4h
                    End If
                    coté.signe3.Text = ":"
                End If
            End If

            ' si le chiffre 3 et chiffre 5 ne sont pas bon 
            If trd1 = 0 Then
                ' Absent rows show "/" and their result boxes are disabled, so only matched rows
                ' can be answered. Row 1 always exists in this form because trg1 is 1.
                coté.chiffre3.Text = "/"
                coté.chiffre4.Text = "/"
                coté.resultat2.Text = "/"
                coté.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                coté.chiffre5.Text = "/"
                coté.chiffre6.Text = "/"
                coté.resultat3.Text = "/"
                coté.resultat3.Enabled = False
            End If

            ' total is disabled only when row 1 is the sole row; with two or three rows it stays
            ' enabled.
            If trd1 = 0 And trh1 = 0 Then
                coté.total.Text = "/"
                coté.total.Enabled = False
            End If

            ' When chiffremultiple is 1, both operands of each filled row get a prefix label made
            ' from nombrechiffre, e.g. 3 gives "3 x". Rows shown as "/" get no label.
            If chiffremultiple = 1 Then
                coté.m1.Text = nombrechiffre & " x"
                coté.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    coté.m3.Text = nombrechiffre & " x"
                    coté.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    coté.m5.Text = nombrechiffre & " x"
                    coté.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        '-----------------------------------------------------------------------------
        If trg1 = 0 Then
            ' Second attempt, reached only when no left anchor was found and the first overlap
            ' scan passed. The window is centred 30 px left of the candidate, and the candidate's
            ' g edge must give couleur 3 or 4. Example: a candidate at Left 100 accepts Left 60 to
            ' 80 and snaps to 70.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle21_1.Top - ctrl.Top <= 10 And triangle21_1.Top - ctrl.Top >= -10 And triangle21_1.Left - (ctrl.Left - 30) <= 10 And triangle21_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle21_1.Top = ctrl.Top
                                        ' Snapping to ctrl.Left - 30 sets the exact grid spot that
                                        ' the neighbour checks below compare against.
                                        triangle21_1.Left = ctrl.Left - 30
                                        triangle21_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle21_1.Top = triangle21_2.Top
                                        triangle21_1.Left = triangle21_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the anchor on the right, the side neighbour is sought exactly 30 px to the
            ' left. Its d edge must give couleur 2 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_1.Left - 30 = ctrl2.Left And triangle21_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            'CALCUL
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle21_1.Top = triangle21_2.Top
                                            triangle21_1.Left = triangle21_2.Left
                                            triangle21_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The below check is the same as after a left anchor: exactly Top + 53, h edge,
            ' couleur 1 or 4, number in chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle21_1.Top + 53 = ctrl3.Top And triangle21_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle21_1.Top = triangle21_2.Top
                                            triangle21_1.Left = triangle21_2.Left
                                            triangle21_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap scan is repeated because this attempt may have moved triangle21_1. The
            ' earlier scan only saw the raw drop position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_1.Top = ctrl4.Top And triangle21_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle21_1" Then
                                    triangle21_1.Enabled = True
                                    triangle21_1.Top = (triangle21_2.Top)
                                    triangle21_1.Left = (triangle21_2.Left)
                                    triangle21_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second form: row 1 pairs the right-hand anchor's chiffre2g with chiffre1d.
            If trg2 = 1 Then
                Dim gauche1 As New calculseul
                gauche1.Show()
                If operation = 1 Then
                    gauche1.chiffre1.Text = chiffre2g
                    gauche1.chiffre2.Text = chiffre1d
                    gauche1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for operation 4: chiffre2g 14 and chiffre1d 7 show "14 : 7".
                    If chiffre2g > chiffre1d Then
                        gauche1.chiffre1.Text = chiffre2g
                        gauche1.chiffre2.Text = chiffre1d
                    Else
                        gauche1.chiffre1.Text = chiffre1d
                        gauche1.chiffre2.Text = chiffre2g
                    End If
                    gauche1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Aléatoire sera soit 1 ou 2
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        gauche1.chiffre1.Text = chiffre2g
                        gauche1.chiffre2.Text = chiffre1d
                    Else
                        gauche1.chiffre1.Text = chiffre1d
                        gauche1.chiffre2.Text = chiffre2g
                    End If

                    gauche1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        gauche1.chiffre1.Text = chiffre2g
                        gauche1.chiffre2.Text = chiffre1d
                    Else
                        gauche1.chiffre1.Text = chiffre1d
                        gauche1.chiffre2.Text = chiffre2g
                    End If
                    gauche1.signe1.Text = ":"
                End If

                ' cote gauche2
                If trd2 = 1 Then
                    ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g, with the same
                    ' operator handling as row 1.
                    If operation = 1 Then
                        gauche1.chiffre3.Text = chiffre3d
                        gauche1.chiffre4.Text = chiffre1g
                        gauche1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            gauche1.chiffre3.Text = chiffre3d
                            gauche1.chiffre4.Text = chiffre1g
                        Else
                            gauche1.chiffre3.Text = chiffre1g
                            gauche1.chiffre4.Text = chiffre3d
                        End If
                        gauche1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        ' Aléatoire sera soit 1 ou 2
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            gauche1.chiffre3.Text = chiffre3d
                            gauche1.chiffre4.Text = chiffre1g
                        Else
                            gauche1.chiffre3.Text = chiffre1g
                            gauche1.chiffre4.Text = chiffre3d
                        End If

                        gauche1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            gauche1.chiffre3.Text = chiffre3d
                            gauche1.chiffre4.Text = chiffre1g
                        Else
                            gauche1.chiffre3.Text = chiffre1g
                            gauche1.chiffre4.Text = chiffre3d
                        End If
                        gauche1.signe2.Text = ":"
                    End If
                End If
                ' cote gachauche3 
                If trh2 = 1 Then
                    ' Row 3 is built exactly as in the first form, from chiffre4h and chiffre1b.
                    If operation = 1 Then
                        gauche1.chiffre5.Text = chiffre4h
                        gauche1.chiffre6.Text = chiffre1b
                        gauche1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            gauche1.chiffre5.Text = chiffre4h
                            gauche1.chiffre6.Text = chiffre1b
                        Else
                            gauche1.chiffre5.Text = chiffre1b
                            gauche1.chiffre6.Text = chiffre4h
                        End If
                        gauche1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        ' Aléatoire sera soit 1 ou 2
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            gauche1.chiffre5.Text = chiffre4h
                            gauche1.chiffre6.Text = chiffre1b
                        Else
                            gauche1.chiffre5.Text = chiffre1b
                            gauche1.chiffre6.Text = chiffre4h
                        End If

                        gauche1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            gauche1.chiffre5.Text = chiffre4h
                            gauche1.chiffre6.Text = chiffre1b
                        Else
                            gauche1.chiffre5.Text = chiffre1b
                            gauche1.chiffre6.Text = chiffre4h
                        End If
                        gauche1.signe3.Text = ":"
                    End If
                End If

                ' si le chiffre 3 et chiffre 5 ne sont pas bon 
                If trd2 = 0 Then
                    ' Rows with no neighbour are blanked and their result boxes disabled, as in
                    ' the first form.
                    gauche1.chiffre3.Text = "/"
                    gauche1.chiffre4.Text = "/"
                    gauche1.resultat2.Text = "/"
                    gauche1.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    gauche1.chiffre5.Text = "/"
                    gauche1.chiffre6.Text = "/"
                    gauche1.resultat3.Text = "/"
                    gauche1.resultat3.Enabled = False
                End If

                ' total stays enabled whenever at least one extra row is present.
                If trd2 = 0 And trh2 = 0 Then
                    gauche1.total.Text = "/"
                    gauche1.total.Enabled = False
                End If

                ' Multiplier labels are added only to rows that were filled, using trd2 and trh2.
                If chiffremultiple = 1 Then
                    gauche1.m1.Text = nombrechiffre & " x"
                    gauche1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        gauche1.m3.Text = nombrechiffre & " x"
                        gauche1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        gauche1.m5.Text = nombrechiffre & " x"
                        gauche1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If
        ' PROPOSITION BAS DROIT
        If trg1 = 0 And trg2 = 0 Then
            ' Third attempt, only when neither side gave an anchor. triangle21_1 must lie within
            ' ±10 px of the spot 53 px above the candidate at the same Left, and the candidate's h
            ' edge must give couleur 1 or 4. Example: a candidate at Top 300, Left 100 accepts Top
            ' 237 to 257 and Left 90 to 110.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle21_1.Top - ctrl.Top + 53 <= 10 And triangle21_1.Top - ctrl.Top + 53 >= -10 And triangle21_1.Left - ctrl.Left <= 10 And triangle21_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' In that example the tile snaps to Top 247, Left 100,
                                        ' exactly one row above the anchor.
                                        triangle21_1.Top = ctrl.Top - 53
                                        triangle21_1.Left = ctrl.Left
                                        triangle21_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle21_1.Top = triangle21_2.Top
                                        triangle21_1.Left = triangle21_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With triangle21_1 above its anchor, the tile exactly 30 px to its left is checked on
            ' its d edge (couleur 2 or 4), and its number is stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_1.Left - 30 = ctrl2.Left And triangle21_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            'CALCUL
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle21_1.Top = triangle21_2.Top
                                            triangle21_1.Left = triangle21_2.Left
                                            triangle21_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The tile exactly 30 px to the right is checked next on its g edge (couleur 3 or 4).
            ' A match stores chiffre3g and sets trd3, the same flag as the left check.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle21_1.Left + 30 = ctrl3.Left And triangle21_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            'CALCUL
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle21_1.Top = triangle21_2.Top
                                            triangle21_1.Left = triangle21_2.Left
                                            triangle21_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap scan for the position above the anchor, with the same send-back and exit.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_1.Top = ctrl4.Top And triangle21_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle21_1" Then
                                    triangle21_1.Enabled = True
                                    triangle21_1.Top = (triangle21_2.Top)
                                    triangle21_1.Left = (triangle21_2.Left)
                                    triangle21_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'affichage piece bas droit
            If trg3 = 1 Then
                ' Third form: row 1 pairs the lower anchor's chiffre2h with chiffre1b.
                Dim bas1 As New calculseul
                bas1.Show()
                If operation = 1 Then
                    bas1.chiffre1.Text = chiffre2h
                    bas1.chiffre2.Text = chiffre1b
                    bas1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: operation 2 with chiffre2h 6 and chiffre1b 2 shows "6 - 2".
                    If chiffre2h > chiffre1b Then
                        bas1.chiffre1.Text = chiffre2h
                        bas1.chiffre2.Text = chiffre1b
                    Else
                        bas1.chiffre1.Text = chiffre1b
                        bas1.chiffre2.Text = chiffre2h
                    End If
                    bas1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Aléatoire sera soit 1 ou 2
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        bas1.chiffre1.Text = chiffre2h
                        bas1.chiffre2.Text = chiffre1b
                    Else
                        bas1.chiffre1.Text = chiffre1b
                        bas1.chiffre2.Text = chiffre2h
                    End If

                    bas1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        bas1.chiffre1.Text = chiffre2h
                        bas1.chiffre2.Text = chiffre1b
                    Else
                        bas1.chiffre1.Text = chiffre1b
                        bas1.chiffre2.Text = chiffre2h
                    End If
                    bas1.signe1.Text = ":"
                End If

                ' bas droit 2
                If trd3 = 1 Then
                    ' Row 2 shows chiffre3d against chiffre1g when trd3 is 1.
                    If operation = 1 Then
                        bas1.chiffre3.Text = chiffre3d
                        bas1.chiffre4.Text = chiffre1g
                        bas1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            bas1.chiffre3.Text = chiffre3d
                            bas1.chiffre4.Text = chiffre1g
                        Else
                            bas1.chiffre3.Text = chiffre1g
                            bas1.chiffre4.Text = chiffre3d
                        End If
                        bas1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        ' Aléatoire sera soit 1 ou 2
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            bas1.chiffre3.Text = chiffre3d
                            bas1.chiffre4.Text = chiffre1g
                        Else
                            bas1.chiffre3.Text = chiffre1g
                            bas1.chiffre4.Text = chiffre3d
                        End If

                        bas1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            bas1.chiffre3.Text = chiffre3d
                            bas1.chiffre4.Text = chiffre1g
                        Else
                            bas1.chiffre3.Text = chiffre1g
                            bas1.chiffre4.Text = chiffre3d
                        End If
                        bas1.signe2.Text = ":"
                    End If
                End If
                ' bas droit3 
                If trh3 = 1 Then
                    If operation = 1 Then
                        bas1.chiffre5.Text = chiffre4h
                        bas1.chiffre6.Text = chiffre1b
                        bas1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            bas1.chiffre5.Text = chiffre4h
                            bas1.chiffre6.Text = chiffre1b
                        Else
                            bas1.chiffre5.Text = chiffre1b
                            bas1.chiffre6.Text = chiffre4h
                        End If
                        bas1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        ' Aléatoire sera soit 1 ou 2
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            bas1.chiffre5.Text = chiffre4h
                            bas1.chiffre6.Text = chiffre1b
                        Else
                            bas1.chiffre5.Text = chiffre1b
                            bas1.chiffre6.Text = chiffre4h
                        End If

                        bas1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            bas1.chiffre5.Text = chiffre4h
                            bas1.chiffre6.Text = chiffre1b
                        Else
                            bas1.chiffre5.Text = chiffre1b
                            bas1.chiffre6.Text = chiffre4h
                        End If
                        bas1.signe3.Text = ":"
                    End If
                End If

                ' si le chiffre 3 et chiffre 5 ne sont pas bon 
                If trd3 = 0 Then
                    ' Rows that are not filled are blanked by the same rules as in the other two
                    ' forms.
                    bas1.chiffre3.Text = "/"
                    bas1.chiffre4.Text = "/"
                    bas1.resultat2.Text = "/"
                    bas1.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    bas1.chiffre5.Text = "/"
                    bas1.chiffre6.Text = "/"
                    bas1.resultat3.Text = "/"
                    bas1.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    bas1.total.Text = "/"
                    bas1.total.Enabled = False
                End If

                ' Multiplier labels follow trd3 and trh3, as in the other forms.
                If chiffremultiple = 1 Then
                    bas1.m1.Text = nombrechiffre & " x"
                    bas1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        bas1.m3.Text = nombrechiffre & " x"
                        bas1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        bas1.m5.Text = nombrechiffre & " x"
                        bas1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If


        ' compteurtriangle goes up by one per successful release, whatever the number of rows, and
        ' compteur shows the new value. Any earlier Exit Sub skips this.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no attempt found an anchor, the drop is undone by moving triangle21_1 to
        ' triangle21_2's position. Enabled is not changed because no attempt disabled the tile in
        ' that case.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle21_1.Top = triangle21_2.Top
            triangle21_1.Left = triangle21_2.Left

        End If
    End Sub


End Class
