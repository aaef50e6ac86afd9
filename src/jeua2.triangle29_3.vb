' Handles the release of the draggable piece triangle29_3 on Panel1. A right click swaps it for
' triangle29_4; any other release tries to attach it to a piece already placed. Three anchor
' positions are tried in turn: about 30 px to the right of a placed piece, about 30 px to its
' left, then about 53 px above it. A snap happens only when the touching sides pass the colour
' test done through couleur1, couleur_triangle and couleur, and the same test then runs on exact
' neighbours on the other sides. A colour clash or an overlap sends the piece back to
' triangle29_2's position; after a snap a calculseul form is filled with pairs of numbers read
' through chiffre and chiffrage, and a placement counter rises.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle29_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_3.MouseUpEvent
        ' Up to three calculseul forms can exist, one per anchor branch. Each is a new instance,
        ' created and shown only when its own branch snaps, so at most one of them is built on a
        ' given release.
        Dim calculsousossecoulissant As calculseul
        Dim calculsousossecoulissant2 As calculseul
        Dim calculsousossecoulissant3 As calculseul

        ' Button value 2 hides this piece and shows triangle29_4 on top in its place. It returns
        ' before any flag is reset, so no snapping, form or counter update happens on a right
        ' click.
        If (e.button = 2) Then triangle29_3.Visible = False : triangle29_4.Visible = True : triangle29_4.BringToFront() : Exit Sub
        ' Only button 1 clears the shared _mouseDown flag, but every check below runs for any
        ' button other than 2.
        If (e.button = 1) Then _mouseDown = False

        'on remet les variables à 0
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are the piece's own numbers, paired with numbers read from neighbours in the forms
        ' below. For example, in the first branch chiffre1g (3) is paired with the number read
        ' with suffix d from the anchor, and chiffre1d (7) with the one read with suffix g.
        chiffre1g = 3 : chiffre1d = 7 : chiffre1b = 3 'nombres du socle
        'quand on relache on regarde si on est proche d'un triangle de la couleur du socle
        For a = 1 To 61 'on teste tous les triangles
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b) 'triangle aura le nom du triangle complet voulu (triangle de droite)
                'On regarde ensuite si le controle triangle correspondant à triangle descrimineur se trouve en dessous du socle, si oui on continue. Sinon, on recommence une boucle
                For Each ctrl In Panel1.Controls 'chaque ctrl sera un contrôle (ici des triangles image)
                    If ctrl.Name = triangle Then
                        ' Disabled is how this code marks a piece as placed. The Top test keeps
                        ' only anchors whose top lies more than one triangle1_1 height above
                        ' socle1's top. With socle1.Top = 500 and a height of 50, the limit is
                        ' 450: Top 449 qualifies and 450 does not.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8 letters of "triangle" and keeps the
                            ' suffix, so triangle12_4 gives the key "coul12_4d". The length 12
                            ' only caps the copy. The trailing letter selects which side of the
                            ' anchor is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) + "d" 'contient la couleur du triangle tourné situé sous le socle (par exemple couldeg12)
                            ' couleur_triangle works from couleur1, and its outcome is read from
                            ' couleur right after the call, so couleur1 must be assigned first.
                            couleur_triangle()
                            ' Snap window: both offsets must lie within ±10 px, bounds included.
                            ' With an anchor at Left 100, Top 200, the target Left is 130. A drop
                            ' at Left 137, Top 192 passes (7 and -8); a drop at Left 141 fails
                            ' (11).
                            If ((triangle29_3.Top - ctrl.Top <= 10) And (triangle29_3.Top - ctrl.Top >= -10)) And ((triangle29_3.Left - (ctrl.Left + 30) <= 10) And (triangle29_3.Left - (ctrl.Left + 30) >= -10)) Then
                                ' Only colour values 1 and 4 accept this contact; any other value
                                ' takes the Else path.
                                If (couleur = 1) Or (couleur = 4) Then 'couleur =(c) x correspond à la couleur du socle=1 et du triangle image=x
                                    ' The same key is handed to chiffrage through chiffre.
                                    chiffre = "coul" & Mid(triangle, 9, 12) + "d" 'chiffre contient la couleur à chiffrer pour chiffrage() (par exemple couldeg12)
                                    chiffrage()
                                    ' The side's number is read from chiffred right after
                                    ' chiffrage runs. It is kept in chiffre2d before any later
                                    ' chiffrage call can overwrite chiffred.
                                    chiffre2d = chiffred
                                    ' The piece is aligned exactly: same Top as the anchor and 30
                                    ' px to its right. Then it is disabled so it counts as placed.
                                    ' The neighbour checks below use exact equality, not a window,
                                    ' so they depend on this alignment.
                                    triangle29_3.Top = ctrl.Top
                                    triangle29_3.Left = ctrl.Left + 30
                                    triangle29_3.Enabled = False
                                    ' The scan keeps going after a snap instead of leaving the
                                    ' loops, and any later test uses the snapped coordinates.
                                    trg1 = 1
                                Else
                                    ' On a colour clash the piece goes back to triangle29_2's
                                    ' coordinates and the handler ends. The flags stay at 0 and
                                    ' the counter is untouched.
                                    triangle29_3.Top = triangle29_2.Top
                                    triangle29_3.Left = triangle29_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-neighbour check, run only after a first-branch snap: any placed piece whose Left
        ' is exactly 30 more than this piece's and whose Top is equal. Unlike the anchor search,
        ' no socle1 limit applies here.
        If trg1 = 1 Then
            For c = 1 To 61 'on teste tous les triangles
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    ' The same name-generation scan as above, over even suffixes only.
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Suffix g selects the neighbour's side key for this contact;
                                ' couleur 2 or 4 accepts it.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'couleur1 contient la couleur du triangle tourné situé sous le socle (par exemple couldeg12)
                                couleur_triangle()
                                ' The match is exact. A piece snapped at Left 130, Top 200 only
                                ' pairs with a neighbour at Left 160, Top 200; one at 161 is
                                ' ignored without any error.
                                If ((triangle29_3.Left + 30) = ctrl2.Left) And (triangle29_3.Top = ctrl2.Top) Then 'on regarde si et le meme que la case de droite du triangle couleur1
                                    If (couleur = 2) Or (couleur = 4) Then 'couleur =(c)x correspond à la couleur du socle=1 et du triangle image=x
                                        chiffre = "coul" & Mid(triangle2, 9, 12) + "g" 'chiffre contient la couleur à chiffrer pour chiffrage() (par exemple couldeg12)
                                        chiffrage()
                                        ' chiffre3g feeds row two of the first form, and trd1
                                        ' marks that row as filled.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash with this neighbour undoes the snap. The piece
                                        ' returns to triangle29_2, is re-enabled, and the handler
                                        ' ends before any form or counter update. trg1 was already
                                        ' set, but the early return means nothing reads it.
                                        triangle29_3.Top = triangle29_2.Top
                                        triangle29_3.Left = triangle29_2.Left
                                        triangle29_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Below-neighbour check: a placed piece exactly 53 px lower at the same Left, read with
        ' suffix h and accepted for couleur 3 or 4. Snapped at Top 200, the neighbour must be at
        ' Top 253.
        If trg1 = 1 Then
            For f = 1 To 61 'on teste tous les triangles
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) + "h" 'couleur1 contient la couleur du triangle tourné situé sous le socle (par exemple couldeg12)
                                couleur_triangle()
                                ' Exact equality again, so a neighbour at Top 254 does not count.
                                If ((triangle29_3.Top + 53) = ctrl3.Top) And (triangle29_3.Left = ctrl3.Left) Then
                                    If (couleur = 3) Or (couleur = 4) Then 'couleur =(c)x correspond à la couleur du socle=1 et du triangle image=x
                                        chiffre = "coul" & Mid(triangle3, 9, 12) + "h" 'chiffre contient la couleur à chiffrer pour chiffrage() (par exemple couldeg12)
                                        chiffrage()
                                        ' chiffre4h feeds row three, and trh1 marks it.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' A clash here undoes the snap the same way as a clash on
                                        ' the right side.
                                        triangle29_3.Top = triangle29_2.Top
                                        triangle29_3.Left = triangle29_2.Left
                                        triangle29_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard, run whether or not anything snapped. Any placed piece with an odd suffix
        ' (1, 3 or 5) at exactly this piece's Top and Left sends it back.
        For h = 1 To 61 'on teste tous les triangles
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because this piece itself has the odd suffix
                            ' 3. Once snapped and disabled, it would otherwise match its own
                            ' position and always be rejected.
                            If (triangle29_3.Top = ctrl4.Top) And (triangle29_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle29_3") Then
                                ' The guard also undoes a snap made above. The trg flags stay set,
                                ' but the early return skips the form and the counter.
                                triangle29_3.Enabled = True
                                triangle29_3.Top = triangle29_2.Top
                                triangle29_3.Left = triangle29_2.Left
                                triangle29_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Builds the first result form. It is shown first and filled afterwards. Each row pairs a
        ' neighbour's number with one of this piece's numbers, and operation picks the sign: 1
        ' "+", 2 "-", 3 "x", 4 ":". Any other value leaves row one unset by this code.
        If trg1 = 1 Then
            calculsousossecoulissant = New calculseul
            calculsousossecoulissant.Show()
            ' For addition the neighbour's number always comes first.
            If operation = 1 Then
                calculsousossecoulissant.chiffre1.Text = chiffre2d
                calculsousossecoulissant.chiffre2.Text = chiffre1g
                calculsousossecoulissant.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the operand that compares greater under > is written first. chiffre2d =
                ' 5 and chiffre1g = 3 give "5 - 3". When the two are equal, the Else branch puts
                ' chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calculsousossecoulissant.chiffre1.Text = chiffre2d
                    calculsousossecoulissant.chiffre2.Text = chiffre1g
                Else
                    calculsousossecoulissant.chiffre1.Text = chiffre1g
                    calculsousossecoulissant.chiffre2.Text = chiffre2d
                End If
                calculsousossecoulissant.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Because Rnd lies in [0, 1), Int(2 *
                ' Rnd() + 1) is 1 or 2: Rnd 0.3 gives Int(1.6) = 1, and Rnd 0.7 gives Int(2.4) =
                ' 2. The result only swaps the operand order for the product.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If (mul = 1) Then
                    calculsousossecoulissant.chiffre1.Text = chiffre2d
                    calculsousossecoulissant.chiffre2.Text = chiffre1g
                Else
                    calculsousossecoulissant.chiffre1.Text = chiffre1g
                    calculsousossecoulissant.chiffre2.Text = chiffre2d
                End If
                calculsousossecoulissant.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction, so chiffre2d = 2
                ' with chiffre1g = 3 becomes "3 : 2".
                If chiffre2d > chiffre1g Then
                    calculsousossecoulissant.chiffre1.Text = chiffre2d
                    calculsousossecoulissant.chiffre2.Text = chiffre1g
                Else
                    calculsousossecoulissant.chiffre1.Text = chiffre1g
                    calculsousossecoulissant.chiffre2.Text = chiffre2d
                End If
                calculsousossecoulissant.signe1.Text = ":"
            End If

            ' Row two pairs the right neighbour's chiffre3g with this piece's chiffre1d (7).
            If trd1 = 1 Then
                If operation = 1 Then
                    calculsousossecoulissant.chiffre3.Text = chiffre3g
                    calculsousossecoulissant.chiffre4.Text = chiffre1d
                    calculsousossecoulissant.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' chiffre3g = 9 gives "9 - 7", while chiffre3g = 4 gives "7 - 4".
                    If chiffre3g > chiffre1d Then
                        calculsousossecoulissant.chiffre3.Text = chiffre3g
                        calculsousossecoulissant.chiffre4.Text = chiffre1d
                    Else
                        calculsousossecoulissant.chiffre3.Text = chiffre1d
                        calculsousossecoulissant.chiffre4.Text = chiffre3g
                    End If
                    calculsousossecoulissant.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so row one and row two may show their
                    ' operands in different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If (mul = 1) Then
                        calculsousossecoulissant.chiffre3.Text = chiffre3g
                        calculsousossecoulissant.chiffre4.Text = chiffre1d
                    Else
                        calculsousossecoulissant.chiffre3.Text = chiffre1d
                        calculsousossecoulissant.chiffre4.Text = chiffre3g
                    End If
                    calculsousossecoulissant.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculsousossecoulissant.chiffre3.Text = chiffre3g
                        calculsousossecoulissant.chiffre4.Text = chiffre1d
                    Else
                        calculsousossecoulissant.chiffre3.Text = chiffre1d
                        calculsousossecoulissant.chiffre4.Text = chiffre3g
                    End If
                    calculsousossecoulissant.signe2.Text = ":"
                End If
            End If


            ' Row three pairs the lower neighbour's chiffre4h with this piece's chiffre1b (3).
            If trh1 = 1 Then
                If operation = 1 Then
                    calculsousossecoulissant.chiffre5.Text = chiffre4h
                    calculsousossecoulissant.chiffre6.Text = chiffre1b
                    calculsousossecoulissant.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculsousossecoulissant.chiffre5.Text = chiffre4h
                        calculsousossecoulissant.chiffre6.Text = chiffre1b
                    Else
                        calculsousossecoulissant.chiffre5.Text = chiffre1b
                        calculsousossecoulissant.chiffre6.Text = chiffre4h
                    End If
                    calculsousossecoulissant.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If (mul = 1) Then
                        calculsousossecoulissant.chiffre5.Text = chiffre4h
                        calculsousossecoulissant.chiffre6.Text = chiffre1b
                    Else
                        calculsousossecoulissant.chiffre5.Text = chiffre1b
                        calculsousossecoulissant.chiffre6.Text = chiffre4h
                    End If
                    calculsousossecoulissant.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculsousossecoulissant.chiffre5.Text = chiffre4h
                        calculsousossecoulissant.chiffre6.Text = chiffre1b
                    Else
                        calculsousossecoulissant.chiffre5.Text = chiffre1b
                        calculsousossecoulissant.chiffre6.Text = chiffre4h
                    End If
                    calculsousossecoulissant.signe3.Text = ":"
                End If
            End If

            ' A row without a neighbour shows "/" in both operands and in its result box, and that
            ' box is disabled. Only rows backed by a contact stay enabled.
            If trd1 = 0 Then
                calculsousossecoulissant.chiffre3.Text = "/"
                calculsousossecoulissant.chiffre4.Text = "/"
                calculsousossecoulissant.resultat2.Text = "/"
                calculsousossecoulissant.resultat2.Enabled = False
            End If

            ' The same treatment applies to row three when no lower neighbour was found.
            If trh1 = 0 Then
                calculsousossecoulissant.chiffre5.Text = "/"
                calculsousossecoulissant.chiffre6.Text = "/"
                calculsousossecoulissant.resultat3.Text = "/"
                calculsousossecoulissant.resultat3.Enabled = False
            End If

            ' When neither extra row was filled, total is also set to "/" and disabled, leaving
            ' row one as the only enabled result of those set here.
            If trd1 = 0 And trh1 = 0 Then
                calculsousossecoulissant.total.Text = "/"
                calculsousossecoulissant.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each filled row's two operand labels get nombrechiffre
            ' followed by " x". A nombrechiffre of 10 shows "10 x". Labels of unfilled rows are
            ' not written.
            If chiffremultiple = 1 Then
                calculsousossecoulissant.m1.Text = nombrechiffre & " x"
                calculsousossecoulissant.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculsousossecoulissant.m3.Text = nombrechiffre & " x"
                    calculsousossecoulissant.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculsousossecoulissant.m5.Text = nombrechiffre & " x"
                    calculsousossecoulissant.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Second branch, tried only when the first found no anchor. The piece is matched about 30
        ' px to the left of a placed piece, so the anchor is read with suffix g and the far
        ' neighbour with suffix d, mirroring the first branch.
        If trg1 = 0 Then

            For a = 1 To 61 'on teste tous les triangles
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b) 'triangle aura le nom du triangle complet voulu (triangle de droite)
                    'On regarde ensuite si le controle triangle correspondant à triangle descrimineur se trouve en dessous du socle, si oui on continue. Sinon, on recommence une boucle
                    For Each ctrl In Panel1.Controls 'chaque ctrl sera un contrôle (ici des triangles image)
                        If ctrl.Name = triangle Then
                            ' The anchor still has to clear the socle1 limit, exactly as in the
                            ' first branch.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) + "g" 'couleur1 contient la couleur du triangle tourné situé sous le socle (par exemple couldeg12)
                                couleur_triangle()
                                ' The target is ctrl.Left - 30. An anchor at Left 100 targets 70:
                                ' a drop at 64 gives -6 and passes, while a drop at 59 gives -11
                                ' and fails.
                                If ((triangle29_3.Top - ctrl.Top <= 10) And (triangle29_3.Top - ctrl.Top >= -10)) And ((triangle29_3.Left - (ctrl.Left - 30) <= 10) And (triangle29_3.Left - (ctrl.Left - 30) >= -10)) Then
                                    If (couleur = 2) Or (couleur = 4) Then 'couleur =(c)x correspond à la couleur du socle=1 et du triangle image=x
                                        chiffre = "coul" & Mid(triangle, 9, 12) + "g" 'chiffre contient la couleur à chiffrer pour chiffrage() (par exemple couldeg12)
                                        chiffrage()
                                        ' The anchor's number comes from chiffreg this time and
                                        ' goes into chiffre2g.
                                        chiffre2g = chiffreg
                                        triangle29_3.Top = ctrl.Top
                                        ' Aligned exactly 30 px left of the anchor and disabled as
                                        ' placed; gauche is set to 1 for this branch.
                                        triangle29_3.Left = ctrl.Left - 30
                                        triangle29_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle29_3.Top = triangle29_2.Top
                                        triangle29_3.Left = triangle29_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-neighbour check: a placed piece exactly 30 px further left, read with suffix d
            ' and accepted for couleur 1 or 4. Its number goes to chiffre3d and trd2 marks it.
            If trg2 = 1 Then
                For c = 1 To 61 'on teste tous les triangles
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'couleur1 contient la couleur du triangle tourné situé sous le socle (par exemple couldeg12)
                                    couleur_triangle()
                                    ' At Left 70 a neighbour must be at exactly Left 40 and the
                                    ' same Top.
                                    If ((triangle29_3.Left - 30) = ctrl2.Left) And (triangle29_3.Top = ctrl2.Top) Then
                                        If (couleur = 1) Or (couleur = 4) Then 'couleur =(c) x correspond à la couleur du socle=1 et du triangle image=x
                                            chiffre = "coul" & Mid(triangle2, 9, 12) + "d" 'chiffre contient la couleur à chiffrer pour chiffrage() (par exemple couldeg12)
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A clash re-enables the piece, sends it back to
                                            ' triangle29_2 and ends the handler before form two is
                                            ' built.
                                            triangle29_3.Top = triangle29_2.Top
                                            triangle29_3.Left = triangle29_2.Left
                                            triangle29_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Below-neighbour check, identical in geometry to the first branch's: exactly 53 px
            ' lower at the same Left, couleur 3 or 4, with chiffre4h and trh2 set.
            If trg2 = 1 Then
                For f = 1 To 61 'on teste tous les triangles
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) + "h" 'couleur1 contient la couleur du triangle tourné situé sous le socle (par exemple couldeg12)
                                    couleur_triangle()
                                    If ((triangle29_3.Top + 53) = ctrl3.Top) And (triangle29_3.Left = ctrl3.Left) Then
                                        If (couleur = 3) Or (couleur = 4) Then 'couleur =(c)x correspond à la couleur du socle=1 et du triangle image=x
                                            chiffre = "coul" & Mid(triangle3, 9, 12) + "h" 'chiffre contient la couleur à chiffrer pour chiffrage() (par exemple couldeg12)
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle29_3.Top = triangle29_2.Top
                                            triangle29_3.Left = triangle29_2.Left
                                            triangle29_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard, applied after the second branch's checks; the name test
            ' again keeps the piece from matching itself.
            For h = 1 To 61 'on teste tous les triangles
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle29_3.Top = ctrl4.Top) And (triangle29_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle29_3") Then
                                    triangle29_3.Enabled = True
                                    triangle29_3.Top = triangle29_2.Top
                                    triangle29_3.Left = triangle29_2.Left
                                    triangle29_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second form pairs chiffre2g with chiffre1d (7), chiffre3d with chiffre1g (3),
            ' and chiffre4h with chiffre1b (3), using the same operator rules as the first form.
            If trg2 = 1 Then
                calculsousossecoulissant2 = New calculseul
                calculsousossecoulissant2.Show()
                If operation = 1 Then
                    calculsousossecoulissant2.chiffre1.Text = chiffre2g
                    calculsousossecoulissant2.chiffre2.Text = chiffre1d
                    calculsousossecoulissant2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g = 12 gives "12 - 7", while chiffre2g = 4 gives "7 -
                    ' 4".
                    If chiffre2g > chiffre1d Then
                        calculsousossecoulissant2.chiffre1.Text = chiffre2g
                        calculsousossecoulissant2.chiffre2.Text = chiffre1d
                    Else
                        calculsousossecoulissant2.chiffre1.Text = chiffre1d
                        calculsousossecoulissant2.chiffre2.Text = chiffre2g
                    End If
                    calculsousossecoulissant2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If (mul = 1) Then
                        calculsousossecoulissant2.chiffre1.Text = chiffre2g
                        calculsousossecoulissant2.chiffre2.Text = chiffre1d
                    Else
                        calculsousossecoulissant2.chiffre1.Text = chiffre1d
                        calculsousossecoulissant2.chiffre2.Text = chiffre2g
                    End If
                    calculsousossecoulissant2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculsousossecoulissant2.chiffre1.Text = chiffre2g
                        calculsousossecoulissant2.chiffre2.Text = chiffre1d
                    Else
                        calculsousossecoulissant2.chiffre1.Text = chiffre1d
                        calculsousossecoulissant2.chiffre2.Text = chiffre2g
                    End If
                    calculsousossecoulissant2.signe1.Text = ":"
                End If

                ' Row two is filled only when the left neighbour was accepted.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculsousossecoulissant2.chiffre3.Text = chiffre3d
                        calculsousossecoulissant2.chiffre4.Text = chiffre1g
                        calculsousossecoulissant2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculsousossecoulissant2.chiffre3.Text = chiffre3d
                            calculsousossecoulissant2.chiffre4.Text = chiffre1g
                        Else
                            calculsousossecoulissant2.chiffre3.Text = chiffre1g
                            calculsousossecoulissant2.chiffre4.Text = chiffre3d
                        End If
                        calculsousossecoulissant2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If (mul = 1) Then
                            calculsousossecoulissant2.chiffre3.Text = chiffre3d
                            calculsousossecoulissant2.chiffre4.Text = chiffre1g
                        Else
                            calculsousossecoulissant2.chiffre3.Text = chiffre1g
                            calculsousossecoulissant2.chiffre4.Text = chiffre3d
                        End If
                        calculsousossecoulissant2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculsousossecoulissant2.chiffre3.Text = chiffre3d
                            calculsousossecoulissant2.chiffre4.Text = chiffre1g
                        Else
                            calculsousossecoulissant2.chiffre3.Text = chiffre1g
                            calculsousossecoulissant2.chiffre4.Text = chiffre3d
                        End If
                        calculsousossecoulissant2.signe2.Text = ":"
                    End If

                End If

                ' Row three is filled only when the lower neighbour was accepted.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculsousossecoulissant2.chiffre5.Text = chiffre4h
                        calculsousossecoulissant2.chiffre6.Text = chiffre1b
                        calculsousossecoulissant2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculsousossecoulissant2.chiffre5.Text = chiffre4h
                            calculsousossecoulissant2.chiffre6.Text = chiffre1b
                        Else
                            calculsousossecoulissant2.chiffre5.Text = chiffre1b
                            calculsousossecoulissant2.chiffre6.Text = chiffre4h
                        End If
                        calculsousossecoulissant2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If (mul = 1) Then
                            calculsousossecoulissant2.chiffre5.Text = chiffre4h
                            calculsousossecoulissant2.chiffre6.Text = chiffre1b
                        Else
                            calculsousossecoulissant2.chiffre5.Text = chiffre1b
                            calculsousossecoulissant2.chiffre6.Text = chiffre4h
                        End If
                        calculsousossecoulissant2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculsousossecoulissant2.chiffre5.Text = chiffre4h
                            calculsousossecoulissant2.chiffre6.Text = chiffre1b
                        Else
                            calculsousossecoulissant2.chiffre5.Text = chiffre1b
                            calculsousossecoulissant2.chiffre6.Text = chiffre4h
                        End If
                        calculsousossecoulissant2.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are marked "/" and disabled, as in the first form.
                If trd2 = 0 Then
                    calculsousossecoulissant2.chiffre3.Text = "/"
                    calculsousossecoulissant2.chiffre4.Text = "/"
                    calculsousossecoulissant2.resultat2.Text = "/"
                    calculsousossecoulissant2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculsousossecoulissant2.chiffre5.Text = "/"
                    calculsousossecoulissant2.chiffre6.Text = "/"
                    calculsousossecoulissant2.resultat3.Text = "/"
                    calculsousossecoulissant2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculsousossecoulissant2.total.Text = "/"
                    calculsousossecoulissant2.total.Enabled = False
                End If

                ' The same optional multiplier prefix is applied to the filled rows of form two.
                If chiffremultiple = 1 Then
                    calculsousossecoulissant2.m1.Text = nombrechiffre & " x"
                    calculsousossecoulissant2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculsousossecoulissant2.m3.Text = nombrechiffre & " x"
                        calculsousossecoulissant2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calculsousossecoulissant2.m5.Text = nombrechiffre & " x"
                        calculsousossecoulissant2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If

        End If

        ' Third branch, only when neither side anchor was found. The piece is matched about 53 px
        ' above a placed piece with about the same Left, and the anchor is read with suffix h.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 'on teste tous les triangles
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b) 'triangle aura le nom du triangle complet voulu (triangle de droite)
                    'On regarde ensuite si le controle triangle correspondant à triangle descrimineur se trouve en dessous du socle, si oui on continue. Sinon, on recommence une boucle
                    For Each ctrl In Panel1.Controls 'chaque ctrl sera un contrôle (ici des triangles image)
                        If ctrl.Name = triangle Then
                            ' The anchor must still clear the socle1 limit.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) + "h" 'couleur1 contient la couleur du triangle tourné situé sous le socle (par exemple couldeg12)
                                couleur_triangle()
                                ' The +53 shifts the target, so triangle29_3.Top must lie within
                                ' 10 of ctrl.Top - 53. An anchor at Top 300 targets 247: a drop at
                                ' Top 250 gives 250 - 300 + 53 = 3 and passes, and the piece then
                                ' snaps to Top 247.
                                If ((triangle29_3.Top - ctrl.Top + 53 <= 10) And (triangle29_3.Top - ctrl.Top + 53 >= -10)) And ((triangle29_3.Left - ctrl.Left <= 10) And (triangle29_3.Left - ctrl.Left >= -10)) Then
                                    If (couleur = 3) Or (couleur = 4) Then 'couleur =(c)x correspond à la couleur du socle=1 et du triangle image=x
                                        chiffre = "coul" & Mid(triangle, 9, 12) + "h" 'chiffre contient la couleur à chiffrer pour chiffrage() (par exemple couldeg12)
                                        chiffrage()
                                        ' The anchor's number comes from chiffreh and is kept in
                                        ' chiffre2h for row one of the third form.
                                        chiffre2h = chiffreh
                                        triangle29_3.Top = ctrl.Top - 53
                                        triangle29_3.Left = ctrl.Left
                                        triangle29_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle29_3.Top = triangle29_2.Top
                                        triangle29_3.Left = triangle29_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Left-neighbour check for the piece sitting on top: exactly 30 px left and the same
            ' Top, suffix d, couleur 1 or 4. It stores chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61 'on teste tous les triangles
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'couleur1 contient la couleur du triangle tourné situé sous le socle (par exemple couldeg12)
                                    couleur_triangle()
                                    If ((triangle29_3.Left - 30) = ctrl2.Left) And (triangle29_3.Top = ctrl2.Top) Then
                                        If (couleur = 1) Or (couleur = 4) Then 'couleur =(c) x correspond à la couleur du socle=1 et du triangle image=x
                                            chiffre = "coul" & Mid(triangle2, 9, 12) + "d" 'chiffre contient la couleur à chiffrer pour chiffrage() (par exemple couldeg12)
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle29_3.Top = triangle29_2.Top
                                            triangle29_3.Left = triangle29_2.Left
                                            triangle29_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right-neighbour check for the same position: exactly 30 px right and the same Top,
            ' suffix g, couleur 2 or 4. It stores chiffre3g and sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61 'on teste tous les triangles
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) + "g" 'couleur1 contient la couleur du triangle tourné situé sous le socle (par exemple couldeg12)
                                    couleur_triangle()
                                    ' At Left 100 a neighbour must be at exactly Left 130.
                                    If ((triangle29_3.Left + 30) = ctrl3.Left) And (triangle29_3.Top = ctrl3.Top) Then 'on regarde si et le meme que la case de droite du triangle couleur1
                                        If (couleur = 2) Or (couleur = 4) Then 'couleur =(c)x correspond à la couleur du socle=1 et du triangle image=x
                                            chiffre = "coul" & Mid(triangle3, 9, 12) + "g" 'chiffre contient la couleur à chiffrer pour chiffrage() (par exemple couldeg12)
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle29_3.Top = triangle29_2.Top
                                            triangle29_3.Left = triangle29_2.Left
                                            triangle29_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard once more, now after the third branch's checks.
            For h = 1 To 61 'on teste tous les triangles
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle29_3.Top = ctrl4.Top) And (triangle29_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle29_3") Then
                                    triangle29_3.Enabled = True
                                    triangle29_3.Top = triangle29_2.Top
                                    triangle29_3.Left = triangle29_2.Left
                                    triangle29_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The third form's row one pairs chiffre2h with chiffre1b (3). A chiffre2h of 8 under
            ' subtraction gives "8 - 3".
            If trg3 = 1 Then
                calculsousossecoulissant3 = New calculseul
                calculsousossecoulissant3.Show()
                If operation = 1 Then
                    calculsousossecoulissant3.chiffre1.Text = chiffre2h
                    calculsousossecoulissant3.chiffre2.Text = chiffre1b
                    calculsousossecoulissant3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculsousossecoulissant3.chiffre1.Text = chiffre2h
                        calculsousossecoulissant3.chiffre2.Text = chiffre1b
                    Else
                        calculsousossecoulissant3.chiffre1.Text = chiffre1b
                        calculsousossecoulissant3.chiffre2.Text = chiffre2h
                    End If
                    calculsousossecoulissant3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If (mul = 1) Then
                        calculsousossecoulissant3.chiffre1.Text = chiffre2h
                        calculsousossecoulissant3.chiffre2.Text = chiffre1b
                    Else
                        calculsousossecoulissant3.chiffre1.Text = chiffre1b
                        calculsousossecoulissant3.chiffre2.Text = chiffre2h
                    End If
                    calculsousossecoulissant3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculsousossecoulissant3.chiffre1.Text = chiffre2h
                        calculsousossecoulissant3.chiffre2.Text = chiffre1b
                    Else
                        calculsousossecoulissant3.chiffre1.Text = chiffre1b
                        calculsousossecoulissant3.chiffre2.Text = chiffre2h
                    End If
                    calculsousossecoulissant3.signe1.Text = ":"
                End If

                ' Row two of this form pairs chiffre3d with chiffre1g (3) and is gated by trd3.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculsousossecoulissant3.chiffre3.Text = chiffre3d
                        calculsousossecoulissant3.chiffre4.Text = chiffre1g
                        calculsousossecoulissant3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculsousossecoulissant3.chiffre3.Text = chiffre3d
                            calculsousossecoulissant3.chiffre4.Text = chiffre1g
                        Else
                            calculsousossecoulissant3.chiffre3.Text = chiffre1g
                            calculsousossecoulissant3.chiffre4.Text = chiffre3d
                        End If
                        calculsousossecoulissant3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If (mul = 1) Then
                            calculsousossecoulissant3.chiffre3.Text = chiffre3d
                            calculsousossecoulissant3.chiffre4.Text = chiffre1g
                        Else
                            calculsousossecoulissant3.chiffre3.Text = chiffre1g
                            calculsousossecoulissant3.chiffre4.Text = chiffre3d
                        End If
                        calculsousossecoulissant3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculsousossecoulissant3.chiffre3.Text = chiffre3d
                            calculsousossecoulissant3.chiffre4.Text = chiffre1g
                        Else
                            calculsousossecoulissant3.chiffre3.Text = chiffre1g
                            calculsousossecoulissant3.chiffre4.Text = chiffre3d
                        End If
                        calculsousossecoulissant3.signe2.Text = ":"
                    End If
                End If

                ' Row three of this form is gated by trh3.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculsousossecoulissant3.chiffre5.Text = chiffre4h
                        calculsousossecoulissant3.chiffre6.Text = chiffre1b
                        calculsousossecoulissant3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculsousossecoulissant3.chiffre5.Text = chiffre4h
                            calculsousossecoulissant3.chiffre6.Text = chiffre1b
                        Else
                            calculsousossecoulissant3.chiffre5.Text = chiffre1b
                            calculsousossecoulissant3.chiffre6.Text = chiffre4h
                        End If
                        calculsousossecoulissant3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If (mul = 1) Then
                            calculsousossecoulissant3.chiffre5.Text = chiffre4h
                            calculsousossecoulissant3.chiffre6.Text = chiffre1b
                        Else
                            calculsousossecoulissant3.chiffre5.Text = chiffre1b
                            calculsousossecoulissant3.chiffre6.Text = chiffre4h
                        End If
                        calculsousossecoulissant3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculsousossecoulissant3.chiffre5.Text = chiffre4h
                            calculsousossecoulissant3.chiffre6.Text = chiffre1b
                        Else
                            calculsousossecoulissant3.chiffre5.Text = chiffre1b
                            calculsousossecoulissant3.chiffre6.Text = chiffre4h
                        End If
                        calculsousossecoulissant3.signe3.Text = ":"
                    End If
                End If


                ' Unfilled rows of the third form get the same "/" and disabled treatment.
                If trd3 = 0 Then
                    calculsousossecoulissant3.chiffre3.Text = "/"
                    calculsousossecoulissant3.chiffre4.Text = "/"
                    calculsousossecoulissant3.resultat2.Text = "/"
                    calculsousossecoulissant3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculsousossecoulissant3.chiffre5.Text = "/"
                    calculsousossecoulissant3.chiffre6.Text = "/"
                    calculsousossecoulissant3.resultat3.Text = "/"
                    calculsousossecoulissant3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculsousossecoulissant3.total.Text = "/"
                    calculsousossecoulissant3.total.Enabled = False
                End If


                ' The same optional multiplier prefix is applied to the filled rows of form three.
                If chiffremultiple = 1 Then
                    calculsousossecoulissant3.m1.Text = nombrechiffre & " x"
                    calculsousossecoulissant3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculsousossecoulissant3.m3.Text = nombrechiffre & " x"
                        calculsousossecoulissant3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calculsousossecoulissant3.m5.Text = nombrechiffre & " x"
                        calculsousossecoulissant3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If

        End If

        ' The counter rises by one for each release that ends with a snap. Early returns above
        ' leave it unchanged. The new count is written into compteur.Text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor was found in any branch, so the piece returns to triangle29_2's position.
        ' Nothing on this path disabled it, so its Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle29_3.Top = triangle29_2.Top
            triangle29_3.Left = triangle29_2.Left
        End If

    End Sub

End Class
