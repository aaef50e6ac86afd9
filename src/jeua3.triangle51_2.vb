' Handles the release of the mouse over the piece triangle51_2. A right release swaps it for
' triangle51_3. A left release tries to lock it against a piece already placed and disabled in
' Panel1, then opens a calculseul window that pairs this piece's own values with each neighbour's
' value. Three placements are tried in turn: left of a candidate, right of a candidate, then below
' one. A later attempt runs only when every earlier one snapped nothing, so at most one window
' opens per release. Each attempt builds control names, sets couleur1 before calling
' couleur_triangle and chiffre before calling chiffrage, then reads the shared fields couleur and
' chiffred/chiffreg/chiffreb, recording hits in the trg, trd and trh flags. A refused colour or an
' occupied spot sends the piece back to triangle51_1's position and ends the handler; only a snap
' reaches the counter at the end.
Option Strict On
Option Explicit On

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every release over triangle51_2. The flags, chiffre values, couleur and couleur1 it
    ''' uses are not declared here, so they outlive the call; the handler clears its own flags
    ''' before searching, so a success from an earlier release can never be read as one from this
    ''' release.
    ''' </summary>
    Private Sub triangle51_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_2.MouseUpEvent


        ' The right button hides this piece and brings triangle51_3 forward. The rest of the handler
        ' does not run after a right release.
        If (e.button = 2) Then
            ' A right release only swaps the visible piece and touches neither _mouseDown nor any
            ' flag or counter.
            triangle51_2.Visible = False
            triangle51_3.Visible = True
            ' BringToFront raises triangle51_3 in the z-order so it is drawn over any control that
            ' overlaps it.
            triangle51_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; any other button except the right one still falls
        ' through to the whole placement logic below with _mouseDown left as it was.
        If (e.button = 1) Then
            _mouseDown = False 'used for triangle displacement
        End If

        ' All nine flags are cleared first. Groups 1, 2 and 3 belong to the left, right and bottom
        ' attempts; in each group trg marks the snap, and trd and trh mark the two extra
        ' neighbours that are looked for only after that snap succeeded.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Each window variable is created only inside its own branch, and the branches exclude one
        ' another, so a release opens one calculseul window or none.
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul

        ' Fixed operands of triangle51_2 itself, set on every release. Each row of the window
        ' pairs one of them with a neighbour's value: chiffre1g with a value read through a "d"
        ' suffix, chiffre1d with a "g" one, and chiffre1h with a "b" one.
        chiffre1g = 4
        chiffre1d = 5
        chiffre1h = 1




        'triangle vers la gauche et sans triangle a droite

        For a = 1 To 61
            ' Only the odd suffixes 1, 3 and 5 are built, so 61 × 3 = 183 names are tried; the
            ' even suffixes 2, 4 and 6 appear only in the occupancy check further down.
            For b = 1 To 5 Step 2
                ' Example: a = 12 and b = 3 give "triangle12_3"; a name with no matching control
                ' simply finds nothing.
                triangle = "triangle" & a & "_" & b ' donne valeur variable triangle sous forme "triangle1_1" par exemple
                ' Each built name walks the whole of Panel1.Controls again, so one search costs
                ' 183 times the number of controls, and only an exact name match goes on to the
                ' checks.
                For Each ctrl In Panel1.Controls ' boucle parcourant tous les controles du panel 1  recherche du triangle 
                    If ctrl.Name = triangle Then ' controle dans le bouton cliquer triangle51_2_0 = nul + tous séries de controles du panel1 
                        ' Two gates come before any geometry. The candidate must be disabled,
                        ' which this handler itself does to every piece it snaps. The piece must
                        ' also lie above socle1 by more than triangle1_1's height: with socle1.Top
                        ' = 500 and a height of 60, Top must be under 440.
                        If ctrl.Enabled = False And triangle51_2.Top < (socle1.Top - triangle1_1.Height) Then  ' si le premier triangle est dans la zone de résolution presence d un triangle desactivé et placé en dessous du socle)
                            ' Mid from position 9 keeps everything after the eight letters of
                            ' "triangle", so "triangle12_3" becomes "coul12_3d"; a length of 12
                            ' reaches past the end of any of these names.
                            couleur1 = "coul" & Mid(triangle, 9, 12) + "d"
                            ' couleur is read just below, so this call has to follow the
                            ' assignment of couleur1; the two calls share fields instead of
                            ' passing arguments.
                            couleur_triangle()
                            ' The target is 30 pixels right of the candidate's Left, with ±10
                            ' pixels on each axis. Example: candidate at Top 100, Left 200 and
                            ' piece at Top 105, Left 236 give differences of 5 and 6, so it
                            ' matches and snaps to Top 100, Left 230.
                            If ((triangle51_2.Top) - (ctrl.Top) <= 10 And (triangle51_2.Top) - (ctrl.Top) >= -10) And ((triangle51_2.Left) - (ctrl.Left + 30) <= 10 And (triangle51_2.Left) - (ctrl.Left + 30) >= -10) Then ' tolérance de positionnement triangle à 10px
                                ' On this side only codes 1 and 4 are accepted. Any other code on
                                ' a candidate within tolerance refuses the drop at once, even if
                                ' another candidate would fit.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) + "d"
                                    ' Same handshake as couleur_triangle: chiffre is set first and
                                    ' chiffred is read right after the call.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap writes exact coordinates, which is why the
                                    ' neighbour searches below can compare with plain equality
                                    ' instead of a tolerance.
                                    triangle51_2.Top = ctrl.Top
                                    triangle51_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed for later searches.
                                    ' Every later refusal path therefore turns Enabled back on.
                                    triangle51_2.Enabled = False
                                    ' The loops are not left after a hit, so the remaining names
                                    ' are still tested, now against the snapped position.
                                    trg1 = 1
                                Else ' on replace le triangle1 à sa place initiale
                                    ' A refused drop puts the piece on triangle51_1's coordinates
                                    ' and stops the handler, so no window opens and the counter is
                                    ' left as it was.
                                    triangle51_2.Top = triangle51_1.Top
                                    triangle51_2.Left = triangle51_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next

        'triangle vers la gauche et avec le triangle à droite
        If trg1 = 1 Then


            ' Runs only after a leftward snap, so the exact offsets below are measured from the
            ' snapped coordinates.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d ' donne valeur variable triangle sous forme "triangle1_1" par exemple
                    For Each ctrl2 In Panel1.Controls ' boucle parcourant tous les controles du panel 1  recherche du triangle 
                        If ctrl2.Name = triangle2 Then ' 2eme controle cliqué
                            If ctrl2.Enabled = False Then ' si le triangle est désactivé
                                ' The neighbour's facing side is read with the "g" suffix; for
                                ' example "triangle14_1" gives "coul14_1g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' No tolerance here: the neighbour must sit exactly 30 pixels to
                                ' the right on the same Top. Example: a piece snapped at Left 230,
                                ' Top 100 needs a disabled odd piece at Left 260, Top 100.
                                If (triangle51_2.Left + 30) = ctrl2.Left And triangle51_2.Top = ctrl2.Top Then ' tolérance de positionnement triangle2
                                    ' This side accepts codes 3 and 4 only.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' The neighbour's value is kept in chiffre3g and later
                                        ' fills the second row of the window.
                                        chiffre3g = chiffreg
                                        ' A missing right neighbour is not a failure: trd1 stays 0
                                        ' and the second row is shown as "/" further down.
                                        trd1 = 1
                                    Else
                                        ' A right neighbour with a refused code undoes the snap.
                                        ' The piece goes back to triangle51_1's coordinates and is
                                        ' enabled again, reversing the Enabled = False set when it
                                        ' snapped.
                                        triangle51_2.Top = triangle51_1.Top
                                        triangle51_2.Left = triangle51_1.Left
                                        triangle51_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' ajout du troisième triangle en haut si trg1 =1
        If trg1 = 1 Then

            ' The third search, again run only after a leftward snap, looks for a disabled odd
            ' piece straight above this one.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g ' donne valeur variable triangle sous forme "triangle1_1" par exemple
                    For Each ctrl3 In Panel1.Controls ' boucle parcourant tous les controles du panel 1  recherche du triangle 
                        If ctrl3.Name = triangle3 Then ' 3eme controle cliqué
                            If ctrl3.Enabled = False Then ' si le triangle est désactivé
                                ' The candidate is read with the "b" suffix, for example
                                ' "coul7_5b".
                                couleur1 = "coul" & Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' An exact match is needed at Top − 53 with the same Left.
                                ' Example: a piece at Top 100, Left 230 needs a candidate at Top
                                ' 47, Left 230.
                                If (triangle51_2.Top - 53) = ctrl3.Top And triangle51_2.Left = ctrl3.Left Then ' tolérance de positionnement triangle2
                                    ' Any code from 1 to 4 is accepted above; only a code outside
                                    ' that range refuses the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b feeds the third row. It is reused by the other
                                        ' two attempts, but only one attempt can succeed per
                                        ' release.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle51_2.Top = triangle51_1.Top
                                        triangle51_2.Left = triangle51_1.Left
                                        triangle51_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'on remet le triangle51_2 en place si la place est occupée
        For h = 1 To 61
            ' Occupancy check over the even suffixes 2, 4 and 6, again 183 names. It runs even
            ' when the leftward search found nothing, and then it compares the piece's dropped
            ' position as it stands.
            For i = 2 To 6 Step 2 ' (2;4;6)
                triangle4 = "triangle" & h & "_" & i ' donne valeur variable triangle sous forme "triangle1_2" par exemple
                For Each ctrl4 In Panel1.Controls ' boucle parcourant tous les controles du panel 1  recherche du triangle 
                    If ctrl4.Name = triangle4 Then ' 4ème controle cliqué
                        If ctrl4.Enabled = False Then
                            ' Sharing exact Top and Left with another disabled even piece means
                            ' the spot is taken. The name test keeps triangle51_2 from matching
                            ' itself once the snap has disabled it.
                            If triangle51_2.Top = ctrl4.Top And triangle51_2.Left = ctrl4.Left And ctrl4.Name <> "triangle51_2" Then
                                triangle51_2.Enabled = True
                                triangle51_2.Top = triangle51_1.Top
                                triangle51_2.Left = triangle51_1.Left
                                triangle51_2.Enabled = True
                                ' Leaving here skips the window and the counter, so a drop on a
                                ' taken spot counts as not placed.
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next
        '*****************************************************************************
        'on ajoute la somme résultante dans les calcul du calculseul
        '****************************************************************************
        If trg1 = 1 Then

            ' A fresh calculseul window for each successful leftward snap. It is shown first and
            ' its controls are then written directly.
            calcul1 = New calculseul
            calcul1.Show()
            ' operation picks the sign of each row: 1 gives "+", 2 gives "-", 3 gives "x" and 4
            ' gives ":". Any other value leaves the row's numbers and sign as the new window has
            ' them.
            If operation = 1 Then
                calcul1.chiffre1.Text = CStr(chiffre2d)
                calcul1.chiffre2.Text = CStr(chiffre1g)
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger operand goes first, so the shown difference is never
                ' negative. Example: chiffre2d = 3 and chiffre1g = 4 give "4 - 3"; on a tie
                ' chiffre1g comes first.
                If (chiffre2d > chiffre1g) Then
                    calcul1.chiffre1.Text = CStr(chiffre2d)
                    calcul1.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul1.chiffre1.Text = CStr(chiffre1g)
                    calcul1.chiffre2.Text = CStr(chiffre2d)
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd() lies in [0, 1), so Int(2 × Rnd()
                ' + 1) is 1 or 2 and the operand order flips about half the time. Example: Rnd() =
                ' 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
                Randomize()
                mul = CInt(Int(2 * Rnd() + 1)) ' aléatoirement la multiplication inverse ou non 
                If mul = 1 Then
                    calcul1.chiffre1.Text = CStr(chiffre2d)
                    calcul1.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul1.chiffre1.Text = CStr(chiffre1g)
                    calcul1.chiffre2.Text = CStr(chiffre2d)
                End If
                calcul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' For ":" the larger operand also goes first. Example: 8 and 4 give "8 : 4"
                ' whichever of the two is the neighbour's value.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = CStr(chiffre2d)
                    calcul1.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul1.chiffre1.Text = CStr(chiffre1g)
                    calcul1.chiffre2.Text = CStr(chiffre2d)
                End If
                calcul1.signe1.Text = ":"
            End If
            ' Row two is filled only when the exact right neighbour was found, pairing chiffre3g
            ' with chiffre1d under the same ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = CStr(chiffre3g)
                    calcul1.chiffre4.Text = CStr(chiffre1d)
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If (chiffre3g > chiffre1d) Then
                        calcul1.chiffre3.Text = CStr(chiffre3g)
                        calcul1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul1.chiffre3.Text = CStr(chiffre1d)
                        calcul1.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1)) ' aléatoirement la multiplication inverse ou non 
                    If mul = 1 Then
                        calcul1.chiffre3.Text = CStr(chiffre3g)
                        calcul1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul1.chiffre3.Text = CStr(chiffre1d)
                        calcul1.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcul1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = CStr(chiffre3g)
                        calcul1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul1.chiffre3.Text = CStr(chiffre1d)
                        calcul1.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' Row three is filled only when the piece above was found, pairing chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = CStr(chiffre4b)
                    calcul1.chiffre6.Text = CStr(chiffre1h)
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If (chiffre4b > chiffre1h) Then
                        calcul1.chiffre5.Text = CStr(chiffre4b)
                        calcul1.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calcul1.chiffre5.Text = CStr(chiffre1h)
                        calcul1.chiffre6.Text = CStr(chiffre4b)
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1)) ' aléatoirement la multiplication inverse ou non 
                    If mul = 1 Then
                        calcul1.chiffre5.Text = CStr(chiffre4b)
                        calcul1.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calcul1.chiffre5.Text = CStr(chiffre1h)
                        calcul1.chiffre6.Text = CStr(chiffre4b)
                    End If
                    calcul1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = CStr(chiffre4b)
                        calcul1.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calcul1.chiffre5.Text = CStr(chiffre1h)
                        calcul1.chiffre6.Text = CStr(chiffre4b)
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows "/" in both operands and its result, and its result
            ' box is disabled so it takes no input.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' With neither extra row, the total box is also marked "/" and disabled, leaving only
            ' row one to answer.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the labels of each filled row get nombrechiffre followed
            ' by " x". Example: nombrechiffre = 3 gives "3 x". Rows shown as "/" keep their labels
            ' unchanged.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = CStr(nombrechiffre) + " x"
                calcul1.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = CStr(nombrechiffre) + " x"
                    calcul1.m4.Text = CStr(nombrechiffre) + " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = CStr(nombrechiffre) + " x"
                    calcul1.m6.Text = CStr(nombrechiffre) + " x"
                End If
            End If


        End If


        '*****************************************************************************************
        'inverse en allant vers la droite
        '*****************************************************************************************

        If trg1 = 0 Then

            ' Rightward attempt. It is reached only when the leftward scan snapped nothing,
            ' because any refusal there has already ended the handler.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b ' donne valeur variable triangle sous forme "triangle1_1" par exemple
                    For Each ctrl In Panel1.Controls ' boucle parcourant tous les controles du panel 1  recherche du triangle 
                        If ctrl.Name = triangle Then ' controle dans le bouton cliquer triangle51_2_0 = nul + tous séries de controles du panel1 
                            If ctrl.Enabled = False And triangle51_2.Top < (socle1.Top - triangle1_1.Height) Then  ' si le premier triangle est dans la zone de résolution presence d un triangle desactivé et placé en dessous du socle)
                                ' The candidate's side is now read with the "g" suffix, because
                                ' the piece would sit on the candidate's other side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The target is 30 pixels left of the candidate, with ±10 pixels
                                ' on each axis. Example: candidate at Left 200 puts the target at
                                ' 170; a piece at Left 175 and the same Top matches and snaps to
                                ' 170.
                                If ((triangle51_2.Top) - (ctrl.Top) <= 10 And (triangle51_2.Top) - (ctrl.Top) >= -10) And ((triangle51_2.Left) - (ctrl.Left - 30) <= 10 And (triangle51_2.Left) - (ctrl.Left - 30) >= -10) Then ' tolérance de positionnement triangle à 10px
                                    ' Codes 3 and 4 are accepted here, the same pair the leftward
                                    ' attempt accepts on a "g" side.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle51_2.Top = ctrl.Top
                                        triangle51_2.Left = ctrl.Left - 30
                                        triangle51_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and never cleared in
                                        ' this handler, so it stays 1 after any rightward snap.
                                        gauche = 1
                                    Else ' on replace le triangle1 à sa place initiale
                                        triangle51_2.Top = triangle51_1.Top
                                        triangle51_2.Left = triangle51_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            'triangle vers la gauche et avec le triangle à droite
            If trg2 = 1 Then


                ' After a rightward snap the extra side neighbour is looked for on the left, at
                ' exactly Left − 30.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d ' donne valeur variable triangle sous forme "triangle1_1" par exemple
                        For Each ctrl2 In Panel1.Controls ' boucle parcourant tous les controles du panel 1  recherche du triangle 
                            If ctrl2.Name = triangle2 Then ' 2eme controle cliqué
                                If ctrl2.Enabled = False Then ' si le triangle est désactivé
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Example: a piece snapped at Left 170, Top 100 needs a
                                    ' disabled odd piece at Left 140, Top 100.
                                    If (triangle51_2.Left - 30) = ctrl2.Left And triangle51_2.Top = ctrl2.Top Then ' tolérance de positionnement triangle2
                                        ' This "d" side accepts codes 1 and 4, and a refusal
                                        ' restores position and Enabled as before.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle51_2.Top = triangle51_1.Top
                                            triangle51_2.Left = triangle51_1.Left
                                            triangle51_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' ajout du troisième triangle en haut si trg2 =1
            If trg2 = 1 Then

                ' The piece above is looked for exactly as in the leftward attempt: Top − 53, same
                ' Left, any code from 1 to 4.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g ' donne valeur variable triangle sous forme "triangle1_1" par exemple
                        For Each ctrl3 In Panel1.Controls ' boucle parcourant tous les controles du panel 1  recherche du triangle 
                            If ctrl3.Name = triangle3 Then ' 3eme controle cliqué
                                If ctrl3.Enabled = False Then ' si le triangle est désactivé
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If (triangle51_2.Top - 53) = ctrl3.Top And triangle51_2.Left = ctrl3.Left Then ' tolérance de positionnement triangle2
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle51_2.Top = triangle51_1.Top
                                            triangle51_2.Left = triangle51_1.Left
                                            triangle51_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'on remet le triangle51_2 en place si la place est occupée
            For h = 1 To 61
                ' This occupancy check runs after a rightward snap, or after no snap at all, and
                ' ends the handler the same way when the spot is taken.
                For i = 2 To 6 Step 2 ' (2;4;6)
                    triangle4 = "triangle" & h & "_" & i ' donne valeur variable triangle sous forme "triangle1_2" par exemple
                    For Each ctrl4 In Panel1.Controls ' boucle parcourant tous les controles du panel 1  recherche du triangle 
                        If ctrl4.Name = triangle4 Then ' 4ème controle cliqué
                            If ctrl4.Enabled = False Then
                                If triangle51_2.Top = ctrl4.Top And triangle51_2.Left = ctrl4.Left And ctrl4.Name <> "triangle51_2" Then
                                    triangle51_2.Enabled = True
                                    triangle51_2.Top = triangle51_1.Top
                                    triangle51_2.Left = triangle51_1.Left
                                    triangle51_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            '*****************************************************************************
            'on ajoute la somme résultante dans les calcul du calculseul
            '****************************************************************************
            If trg2 = 1 Then

                ' calcul2 pairs chiffre2g with chiffre1d in row one, chiffre3d with chiffre1g in
                ' row two and chiffre4b with chiffre1h in row three.
                calcul2 = New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = CStr(chiffre2g)
                    calcul2.chiffre2.Text = CStr(chiffre1d)
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If (chiffre2g > chiffre1d) Then
                        calcul2.chiffre1.Text = CStr(chiffre2g)
                        calcul2.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul2.chiffre1.Text = CStr(chiffre1d)
                        calcul2.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1)) ' aléatoirement la multiplication inverse ou non 
                    If mul = 1 Then
                        calcul2.chiffre1.Text = CStr(chiffre2g)
                        calcul2.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul2.chiffre1.Text = CStr(chiffre1d)
                        calcul2.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = CStr(chiffre2g)
                        calcul2.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul2.chiffre1.Text = CStr(chiffre1d)
                        calcul2.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcul2.signe1.Text = ":"
                End If
                ' Row two is filled only when the left neighbour was found; otherwise it gets the
                ' "/" treatment below.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = CStr(chiffre3d)
                        calcul2.chiffre4.Text = CStr(chiffre1g)
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If (chiffre3d > chiffre1g) Then
                            calcul2.chiffre3.Text = CStr(chiffre3d)
                            calcul2.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul2.chiffre3.Text = CStr(chiffre1g)
                            calcul2.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1)) ' aléatoirement la multiplication inverse ou non 
                        If mul = 1 Then
                            calcul2.chiffre3.Text = CStr(chiffre3d)
                            calcul2.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul2.chiffre3.Text = CStr(chiffre1g)
                            calcul2.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = CStr(chiffre3d)
                            calcul2.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul2.chiffre3.Text = CStr(chiffre1g)
                            calcul2.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = CStr(chiffre4b)
                        calcul2.chiffre6.Text = CStr(chiffre1h)
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If (chiffre4b > chiffre1h) Then
                            calcul2.chiffre5.Text = CStr(chiffre4b)
                            calcul2.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calcul2.chiffre5.Text = CStr(chiffre1h)
                            calcul2.chiffre6.Text = CStr(chiffre4b)
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1)) ' aléatoirement la multiplication inverse ou non 
                        If mul = 1 Then
                            calcul2.chiffre5.Text = CStr(chiffre4b)
                            calcul2.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calcul2.chiffre5.Text = CStr(chiffre1h)
                            calcul2.chiffre6.Text = CStr(chiffre4b)
                        End If
                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = CStr(chiffre4b)
                            calcul2.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calcul2.chiffre5.Text = CStr(chiffre1h)
                            calcul2.chiffre6.Text = CStr(chiffre4b)
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' The unused rows and the total follow the same "/" and disabling rules as
                ' calcul1.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' Same label prefixing as for calcul1; only filled rows get nombrechiffre.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = CStr(nombrechiffre) + " x"
                    calcul2.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = CStr(nombrechiffre) + " x"
                        calcul2.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = CStr(nombrechiffre) + " x"
                        calcul2.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If


            End If



            '*********************************************************************************************
            'TRIANGLE INVERSE vers la droite avec 3 triangles (en bas)
            '**********************************************************************************************
            If trg1 = 0 And trg2 = 0 Then

                ' Bottom attempt. It runs only when neither sideways attempt snapped, and it tries
                ' to put the piece directly under a placed odd piece.
                For a = 1 To 61
                    For b = 1 To 5 Step 2
                        triangle = "triangle" & a & "_" & b ' donne valeur variable triangle sous forme "triangle1_1" par exemple
                        For Each ctrl In Panel1.Controls ' boucle parcourant tous les controles du panel 1  recherche du triangle 
                            If ctrl.Name = triangle Then ' controle dans le bouton cliquer triangle51_2_0 = nul + tous séries de controles du panel1 
                                If ctrl.Enabled = False And triangle51_2.Top < (socle1.Top - triangle1_1.Height) Then  ' si le premier triangle est dans la zone de résolution presence d un triangle desactivé et placé en dessous du socle)
                                    ' The candidate is read with the "b" suffix.
                                    couleur1 = "coul" & Mid(triangle, 9, 12) + "b"
                                    couleur_triangle()
                                    ' The target is 53 pixels below the candidate, at the same
                                    ' Left, with ±10 pixels on each axis. Example: candidate at
                                    ' Top 100, Left 200 and piece at Top 158, Left 204 give 158 −
                                    ' 100 − 53 = 5 and 4, so it snaps to Top 153, Left 200.
                                    If ((triangle51_2.Top) - (ctrl.Top) - 53 <= 10 And (triangle51_2.Top) - (ctrl.Top) - 53 >= -10) And ((triangle51_2.Left) - (ctrl.Left) <= 10 And (triangle51_2.Left) - (ctrl.Left) >= -10) Then ' tolérance de positionnement triangle à 10px
                                        ' Any code from 1 to 4 is accepted underneath.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle, 9, 12) + "b"
                                            chiffrage()
                                            chiffre2b = chiffreb
                                            triangle51_2.Top = ctrl.Top + 53
                                            triangle51_2.Left = ctrl.Left
                                            triangle51_2.Enabled = False
                                            trg3 = 1
                                        Else ' on replace le triangle1 à sa place initiale
                                            triangle51_2.Top = triangle51_1.Top
                                            triangle51_2.Left = triangle51_1.Left
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

                'triangle vers la gauche et avec le triangle à droite
                If trg3 = 1 Then


                    For c = 1 To 61
                        For d = 1 To 5 Step 2
                            triangle2 = "triangle" & c & "_" & d ' donne valeur variable triangle sous forme "triangle1_1" par exemple
                            For Each ctrl2 In Panel1.Controls ' boucle parcourant tous les controles du panel 1  recherche du triangle 
                                If ctrl2.Name = triangle2 Then ' 2eme controle cliqué
                                    If ctrl2.Enabled = False Then ' si le triangle est désactivé
                                        couleur1 = "coul" & Mid(triangle2, 9, 12) + "d"
                                        couleur_triangle()
                                        ' Once the piece is under a candidate, its left neighbour
                                        ' must sit at exactly Left − 30 on the new row, and it is
                                        ' read with the "d" suffix into chiffre3d and trd3.
                                        If (triangle51_2.Left - 30) = ctrl2.Left And triangle51_2.Top = ctrl2.Top Then ' tolérance de positionnement triangle2
                                            If couleur = 1 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle2, 9, 12) + "d"
                                                chiffrage()
                                                chiffre3d = chiffred
                                                trd3 = 1
                                            Else
                                                triangle51_2.Top = triangle51_1.Top
                                                triangle51_2.Left = triangle51_1.Left
                                                triangle51_2.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If

                'triangle vers la gauche et sans triangle a droite
                If trg3 = 1 Then


                    For f = 1 To 61
                        For g = 1 To 5 Step 2
                            triangle3 = "triangle" & f & "_" & g ' donne valeur variable triangle sous forme "triangle1_1" par exemple
                            For Each ctrl3 In Panel1.Controls ' boucle parcourant tous les controles du panel 1  recherche du triangle 
                                If ctrl3.Name = triangle3 Then ' 2eme controle cliqué
                                    If ctrl3.Enabled = False Then ' si le triangle est désactivé
                                        couleur1 = "coul" & Mid(triangle3, 9, 12) + "g"
                                        couleur_triangle()
                                        ' Here trh3 records a neighbour exactly 30 pixels to the
                                        ' right on the same Top, read with "g" into chiffre4g, not
                                        ' a piece above. Example: a piece at Left 200 needs a
                                        ' candidate at Left 230.
                                        If (triangle51_2.Left + 30) = ctrl3.Left And triangle51_2.Top = ctrl3.Top Then ' tolérance de positionnement triangle2
                                            ' The right-hand side accepts codes 3 and 4, as in the
                                            ' other attempts.
                                            If couleur = 3 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle3, 9, 12) + "g"
                                                chiffrage()
                                                chiffre4g = chiffreg
                                                trh3 = 1
                                            Else
                                                triangle51_2.Top = triangle51_1.Top
                                                triangle51_2.Left = triangle51_1.Left
                                                triangle51_2.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If


                ' Last occupancy check, against disabled even pieces, run after a bottom snap or
                ' when nothing snapped at all.
                For h = 1 To 61
                    For i = 2 To 6 Step 2
                        triangle4 = "triangle" & h & "_" & i ' donne valeur variable triangle sous forme "triangle1_2" par exemple
                        For Each ctrl4 In Panel1.Controls ' boucle parcourant tous les controles du panel 1  recherche du triangle 
                            If ctrl4.Name = triangle4 Then ' 2eme controle cliqué
                                If ctrl4.Enabled = False Then ' si le triangle est désactivé
                                    If triangle51_2.Top = ctrl4.Top And triangle51_2.Left = ctrl4.Left And ctrl4.Name <> "triangle51_2" Then
                                        triangle51_2.Enabled = True
                                        triangle51_2.Top = triangle51_1.Top
                                        triangle51_2.Left = triangle51_1.Left
                                        triangle51_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                '*****************************************************************************
                'on ajoute la somme résultante dans les calcul du calculseul
                '****************************************************************************
                If trg3 = 1 Then

                    ' calcul3 pairs chiffre2b with chiffre1h in row one, chiffre3d with chiffre1g
                    ' in row two and chiffre4g with chiffre1d in row three.
                    calcul3 = New calculseul()
                    calcul3.Show()
                    If operation = 1 Then
                        calcul3.chiffre1.Text = CStr(chiffre2b)
                        calcul3.chiffre2.Text = CStr(chiffre1h)
                        calcul3.signe1.Text = "+"
                    ElseIf operation = 2 Then
                        If (chiffre2b > chiffre1h) Then
                            calcul3.chiffre1.Text = CStr(chiffre2b)
                            calcul3.chiffre2.Text = CStr(chiffre1h)
                        Else
                            calcul3.chiffre1.Text = CStr(chiffre1h)
                            calcul3.chiffre2.Text = CStr(chiffre2b)
                        End If
                        calcul3.signe1.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1)) ' aléatoirement la multiplication inverse ou non 
                        If mul = 1 Then
                            calcul3.chiffre1.Text = CStr(chiffre2b)
                            calcul3.chiffre2.Text = CStr(chiffre1h)
                        Else
                            calcul3.chiffre1.Text = CStr(chiffre1h)
                            calcul3.chiffre2.Text = CStr(chiffre2b)
                        End If
                        calcul3.signe1.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre2b > chiffre1h Then
                            calcul3.chiffre1.Text = CStr(chiffre2b)
                            calcul3.chiffre2.Text = CStr(chiffre1h)
                        Else
                            calcul3.chiffre1.Text = CStr(chiffre1h)
                            calcul3.chiffre2.Text = CStr(chiffre2b)
                        End If
                        calcul3.signe1.Text = ":"
                    End If
                    ' Row two is filled only when the left neighbour on the new row was found.
                    If trd3 = 1 Then
                        If operation = 1 Then
                            calcul3.chiffre3.Text = CStr(chiffre3d)
                            calcul3.chiffre4.Text = CStr(chiffre1g)
                            calcul3.signe2.Text = "+"
                        ElseIf operation = 2 Then
                            If (chiffre3d > chiffre1g) Then
                                calcul3.chiffre3.Text = CStr(chiffre3d)
                                calcul3.chiffre4.Text = CStr(chiffre1g)
                            Else
                                calcul3.chiffre3.Text = CStr(chiffre1g)
                                calcul3.chiffre4.Text = CStr(chiffre3d)
                            End If
                            calcul3.signe2.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = CInt(Int(2 * Rnd() + 1)) ' aléatoirement la multiplication inverse ou non 
                            If mul = 1 Then
                                calcul3.chiffre3.Text = CStr(chiffre3d)
                                calcul3.chiffre4.Text = CStr(chiffre1g)
                            Else
                                calcul3.chiffre3.Text = CStr(chiffre1g)
                                calcul3.chiffre4.Text = CStr(chiffre3d)
                            End If
                            calcul3.signe2.Text = "x"

                        ElseIf operation = 4 Then
                            If chiffre3d > chiffre1g Then
                                calcul3.chiffre3.Text = CStr(chiffre3d)
                                calcul3.chiffre4.Text = CStr(chiffre1g)
                            Else
                                calcul3.chiffre3.Text = CStr(chiffre1g)
                                calcul3.chiffre4.Text = CStr(chiffre3d)
                            End If
                            calcul3.signe2.Text = ":"
                        End If
                    End If
                    ' Row three uses the right neighbour from the last search, with the same sign
                    ' and ordering rules.
                    If trh3 = 1 Then
                        If operation = 1 Then
                            calcul3.chiffre5.Text = CStr(chiffre4g)
                            calcul3.chiffre6.Text = CStr(chiffre1d)
                            calcul3.signe3.Text = "+"
                        ElseIf operation = 2 Then
                            If (chiffre4g > chiffre1d) Then
                                calcul3.chiffre5.Text = CStr(chiffre4g)
                                calcul3.chiffre6.Text = CStr(chiffre1d)
                            Else
                                calcul3.chiffre5.Text = CStr(chiffre1d)
                                calcul3.chiffre6.Text = CStr(chiffre4g)
                            End If
                            calcul3.signe3.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = CInt(Int(2 * Rnd() + 1)) ' aléatoirement la multiplication inverse ou non 
                            If mul = 1 Then
                                calcul3.chiffre5.Text = CStr(chiffre4g)
                                calcul3.chiffre6.Text = CStr(chiffre1d)
                            Else
                                calcul3.chiffre5.Text = CStr(chiffre1d)
                                calcul3.chiffre6.Text = CStr(chiffre4g)
                            End If
                            calcul3.signe3.Text = "x"

                        ElseIf operation = 4 Then
                            If chiffre4g > chiffre1d Then
                                calcul3.chiffre5.Text = CStr(chiffre4g)
                                calcul3.chiffre6.Text = CStr(chiffre1d)
                            Else
                                calcul3.chiffre5.Text = CStr(chiffre1d)
                                calcul3.chiffre6.Text = CStr(chiffre4g)
                            End If
                            calcul3.signe3.Text = ":"
                        End If
                    End If

                    ' Missing rows and the total are marked "/" and disabled exactly as in the
                    ' other windows.
                    If trd3 = 0 Then
                        calcul3.chiffre3.Text = "/"
                        calcul3.chiffre4.Text = "/"
                        calcul3.resultat2.Text = "/"
                        calcul3.resultat2.Enabled = False
                    End If
                    If trh3 = 0 Then
                        calcul3.chiffre5.Text = "/"
                        calcul3.chiffre6.Text = "/"
                        calcul3.resultat3.Text = "/"
                        calcul3.resultat3.Enabled = False
                    End If
                    If trd3 = 0 And trh3 = 0 Then
                        calcul3.total.Text = "/"
                        calcul3.total.Enabled = False
                    End If

                    ' The label prefixing again depends only on chiffremultiple and on which rows
                    ' were filled.
                    If chiffremultiple = 1 Then
                        calcul3.m1.Text = CStr(nombrechiffre) + " x"
                        calcul3.m2.Text = CStr(nombrechiffre) + " x"
                        If trd3 = 1 Then
                            calcul3.m3.Text = CStr(nombrechiffre) + " x"
                            calcul3.m4.Text = CStr(nombrechiffre) + " x"
                        End If
                        If trh3 = 1 Then
                            calcul3.m5.Text = CStr(nombrechiffre) + " x"
                            calcul3.m6.Text = CStr(nombrechiffre) + " x"
                        End If
                    End If

                End If

            End If

        End If
        'on remet le triangle51_2 en haut si pas de bonne couleur
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' When no attempt snapped, the piece returns to triangle51_1's coordinates. This
            ' covers a drop above no candidate, a drop too close to socle1, and a drop that missed
            ' every tolerance.
            triangle51_2.Top = triangle51_1.Top
            triangle51_2.Left = triangle51_1.Left
        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then


            ' The counter of used pieces grows by exactly one, because at most one snap flag is 1.
            ' Every refusal path exits before reaching this line.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CStr(compteurtriangle) ' on indique le nombre de triangles utilisés de façon ascendante

        End If


    End Sub

End Class
