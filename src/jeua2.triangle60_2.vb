' Handles the release of the piece triangle60_2: it tries to snap the piece beside an already
' placed, disabled piece in Panel1, checks the colour of the touching side, and on success opens a
' calculseul form with one arithmetic row per touching side. Three passes run in order (right of a
' placed piece, left of it, then below it), each only when the earlier ones found no contact, and
' each repeats steps T1 to T4 with its own flags. Side values pass through shared fields: couleur1
' and chiffre are set before couleur_triangle() and chiffrage() run, and couleur or chiffred,
' chiffreg, chiffreb are read after.
Partial Public Class jeua2
    Inherits Form


#Region "triangles 60"
    ''' <summary>
    ''' Runs on every mouse release over the piece. A right release only swaps the visible piece.
    ''' Any other release runs the snapping passes, then either returns the piece to triangle60_1's
    ''' position or fills a new calculseul form and raises the counter. Each rejection (wrong colour
    ''' or overlap) leaves through Exit Sub, so on those paths no form is opened and the counter
    ''' does not change.
    ''' </summary>
    Private Sub triangle60_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_2.MouseUpEvent

        ' Button 2 (right) swaps this piece for triangle60_3. The drop checks below do not run after
        ' a right release.
        If (e.button = 2) Then
            ' Only visibility and z-order change here: the piece keeps its position and Enabled
            ' state, and no flag, form or counter is touched, so a piece already snapped stays
            ' where it was, hidden.
            triangle60_2.Visible = False
            triangle60_3.Visible = True
            triangle60_3.BringToFront()
            Exit Sub
        End If
        If (e.button = 1) Then
            ' _mouseDown is cleared only for the left button; a release with a button other than 1
            ' or 2 keeps its value but still goes through all the drop checks below.
            _mouseDown = False
        End If


        ' valeurs triangles actifs
        trg1 = 0
        ' All nine flags start at 0 on each release, so a contact found on an earlier drop never
        ' counts again. In each pass, trg marks the first contact that fixes the piece's place,
        ' and trd and trh mark the two extra sides checked only after it.
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed values of this piece's three sides. In the form rows, chiffre1g is
        ' paired with a neighbour's d value, chiffre1d with a neighbour's g value, and chiffre1h
        ' with a b value.
        chiffre1g = 5
        chiffre1d = 7
        chiffre1h = 2

        ' *********************************************************************** T1
        ' triangle vertical haut collé au triangle du cadre
        For a = 1 To 61
            ' Candidates are built by name: a from 1 to 61 and b in 1, 3, 5 give 183 names such as
            ' triangle12_3. Each name is matched by a full scan of Panel1.Controls. Even suffixes
            ' are left to the overlap test T4.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count, and this piece disables itself when it
                        ' snaps. The height test uses the piece's current Top, so a drop at or
                        ' below that line finds no contact in the T1 of any pass and ends at the
                        ' reset near the end.
                        If ctrl.Enabled = False And triangle60_2.Top < socle1.Top - triangle1_1.Height Then ' socle1.Top - triangle1_1.Height => pas de prise en compte avant le 1er calcul
                            ' Mid from character 9 drops the eight-letter prefix "triangle" and
                            ' keeps the rest, so triangle12_3 gives coul12_3d. The d suffix is
                            ' used because in this pass the piece sits to the right of the placed
                            ' one.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read just after couleur_triangle() runs with couleur1.
                            ' The snap window is ±10 px on both axes around the point just right
                            ' of the placed piece (ctrl.Left + 30, same Top). Example: ctrl at
                            ' Left 100, Top 200 and a drop at Left 137, Top 195 give differences 7
                            ' and -5, both inside, so the piece snaps to Left 130, Top 200.
                            couleur_triangle()
                            ' collage
                            If triangle60_2.Top - ctrl.Top <= 10 And triangle60_2.Top - ctrl.Top >= -10 And
                                triangle60_2.Left - (ctrl.Left + 30) <= 10 And triangle60_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' couleur d ou g
                                If couleur = 2 Or couleur = 4 Then
                                    ' Only colour 2 or 4 is accepted on this side. chiffrage()
                                    ' then runs on the same coul name, and its chiffred result is
                                    ' kept in chiffre2d for row 1 of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved onto the exact snap point so that the
                                    ' later T2, T3 and T4 tests can compare positions with plain
                                    ' equality. Disabling it makes it count as placed in the
                                    ' Enabled = False tests, including T4 below.
                                    triangle60_2.Top = ctrl.Top
                                    triangle60_2.Left = ctrl.Left + 30
                                    triangle60_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A piece inside the window of a side with another colour is
                                    ' sent back to triangle60_1's Top and Left, and the handler
                                    ' ends: no later pass, form or counter update runs.
                                    triangle60_2.Top = triangle60_1.Top
                                    triangle60_2.Left = triangle60_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' **************************************************************** T2
        ' triangle à coté de T1
        If trg1 = 1 Then
            ' T2 runs only after a T1 snap and needs exact equality: a placed piece whose Left is
            ' 30 more than this piece's and whose Top is the same. With the piece snapped at Left
            ' 130, Top 200, that is a piece at Left 160, Top 200, whose g side touches this
            ' piece's right side.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' collage
                                If triangle60_2.Left + 30 = ctrl2.Left And triangle60_2.Top = ctrl2.Top Then
                                    ' couleur d ou g
                                    If couleur = 3 Or couleur = 4 Then
                                        ' Colour 3 or 4 is accepted on a g side, mirroring 2 or 4
                                        ' for d sides. The value goes to chiffre3g and is paired
                                        ' with chiffre1d in row 2.
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A bad colour here undoes the whole drop even though T1
                                        ' already snapped. The piece goes back to triangle60_1's
                                        ' spot, and Enabled = True reverses the Enabled = False
                                        ' set at the snap.
                                        triangle60_2.Top = triangle60_1.Top
                                        triangle60_2.Left = triangle60_1.Left
                                        triangle60_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' ******************************************************** T3
        If trg1 = 1 Then
            ' T3 looks for a placed piece straight above: same Left and a Top exactly 53 smaller,
            ' so with this piece at Top 200 the match must be at Top 147. Its b side is read, and
            ' any colour from 1 to 4 is accepted.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' collage
                                If triangle60_2.Top - 53 = ctrl3.Top And triangle60_2.Left = ctrl3.Left Then
                                    ' couleur b
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        ' chiffre4b feeds row 3 of the form, paired with
                                        ' chiffre1h. The second pass writes the same field, but
                                        ' only one pass's form is built in one release.
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle60_2.Top = triangle60_1.Top
                                        triangle60_2.Left = triangle60_1.Left
                                        triangle60_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' ********************************************************************* T4
        For h = 1 To 61
            ' T4 rejects a drop that lands exactly on another placed piece with an even suffix (2,
            ' 4 or 6), and in this pass it runs whether or not T1 snapped. The name test is needed
            ' because this piece is triangle60_2, which is inside the even set and disabled after
            ' a snap, so it would match itself.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle60_2.Top = ctrl4.Top And triangle60_2.Left = ctrl4.Left And ctrl4.Name <> "triangle60_2" Then
                                ' The piece is re-enabled and returned to triangle60_1's spot, and
                                ' the handler ends without a form or a counter change.
                                triangle60_2.Enabled = True
                                triangle60_2.Top = triangle60_1.Top
                                triangle60_2.Left = triangle60_1.Left
                                triangle60_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' *********************************************************************** calcul étoile

        If trg1 = 1 Then
            ' This is reached only when T1 snapped and no later step rejected the drop. A new
            ' calculseul form is created and shown on each accepted drop; Show does not wait, so
            ' the fields below are filled after the form is already on screen.
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' env image
            ' *************************************************************************** multi
            If operation = 1 Then
                ' Row 1 pairs the placed piece's d value with this piece's g value. operation
                ' selects the sign: 1 is addition in the order found, 2 subtraction, 3
                ' multiplication and 4 division. Any other value leaves row 1's fields as the form
                ' has them.
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first by the > test, so with chiffre2d = 3 and
                ' chiffre1g = 5 the row reads 5 - 3. Equal values take the Else branch, which
                ' gives the same display.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd is in [0, 1), so 2 * Rnd() + 1 is
                ' in [1, 3) and Int gives 1 or 2. Example: Rnd 0.73 gives 2.46 and Int gives 2, so
                ' this piece's value comes first. Only the display order changes, not the product.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division follows the same larger-first order as subtraction, with ":" as the
                ' sign label.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when T2 found a right neighbour. It pairs that neighbour's g
            ' value, chiffre3g, with this piece's chiffre1d under the same operation rules as row
            ' 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when T3 found a piece above. It pairs chiffre4b, from that
            ' piece's b side, with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If

            ' affichage "/"
            If trd1 = 0 Then
                ' A missing row is blanked with "/" and its result box is disabled. Rows filled
                ' above are never overwritten, since each test here is the exact opposite of the
                ' one that filled the row.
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
            ' The total box is blanked only when both extra rows are missing; with just one of
            ' them present, it stays enabled alongside row 1.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If


            'mutliplication par un seul nombre
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each shown operand gets a prefix label, such as "4 x"
                ' for nombrechiffre = 4. m1 and m2 need no flag test because this block runs only
                ' after a T1 snap; m3 to m6 follow the row flags.
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' *************************************************************************** multi
        If trg1 = 0 Then

            ' ************************************************************************* T1
            ' triangle vertical haut collé au triangle du cadre
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle60_2.Top < socle1.Top - triangle1_1.Height Then
                                ' This is the second pass, tried only when the first found no
                                ' contact. It repeats the same steps with the piece placed to the
                                ' left of a placed piece, so that piece's g side is read and the
                                ' window is centred on ctrl.Left - 30.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' collage
                                If triangle60_2.Top - ctrl.Top <= 10 And triangle60_2.Top - ctrl.Top >= -10 And
                                    triangle60_2.Left - (ctrl.Left - 30) <= 10 And triangle60_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' couleur d ou g
                                    If couleur = 3 Or couleur = 4 Then
                                        ' Example: ctrl at Left 100, Top 200 and a drop at Left
                                        ' 64, Top 206 give 64 - 70 = -6 and 6, both within 10, so
                                        ' the piece snaps to Left 70, Top 200. A g side accepts
                                        ' colour 3 or 4, as in the first pass's T2.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle60_2.Top = ctrl.Top
                                        triangle60_2.Left = ctrl.Left - 30
                                        triangle60_2.Enabled = False
                                        trg2 = 1

                                        ' gauche is set to 1 only in this pass, and this handler
                                        ' never sets it back to 0, so it keeps that value across
                                        ' later releases.
                                        gauche = 1

                                    Else
                                        triangle60_2.Top = triangle60_1.Top
                                        triangle60_2.Left = triangle60_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' ************************************************************************* T2
            If trg2 = 1 Then
                ' T2 here looks to the left: a placed piece whose Left is exactly 30 less than
                ' this piece's, with the same Top. With the piece snapped at Left 70, Top 200,
                ' that is a piece at Left 40, whose d value (colour 2 or 4) goes to chiffre3d and
                ' is paired with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' collage
                                    If triangle60_2.Left - 30 = ctrl2.Left And triangle60_2.Top = ctrl2.Top Then
                                        ' couleur d ou g
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle60_2.Top = triangle60_1.Top
                                            triangle60_2.Left = triangle60_1.Left
                                            triangle60_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' ************************************************************************* T3
            If trg2 = 1 Then
                ' T3 is the same test as in the first pass: a placed piece 53 px higher at the
                ' same Left, any colour from 1 to 4, value into chiffre4b, flag trh2.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' collage
                                    If triangle60_2.Top - 53 = ctrl3.Top And triangle60_2.Left = ctrl3.Left Then
                                        ' couleur b
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle60_2.Top = triangle60_1.Top
                                            triangle60_2.Left = triangle60_1.Left
                                            triangle60_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' ********************************************************************** T4
            For h = 1 To 61
                ' This overlap check runs only when the first pass found no contact, since it sits
                ' inside the trg1 = 0 branch. The first pass's T4 has already run, but the piece
                ' may have moved since then through the snap above.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_2.Top = ctrl4.Top And triangle60_2.Left = ctrl4.Left And ctrl4.Name <> "triangle60_2" Then
                                    triangle60_2.Enabled = True
                                    triangle60_2.Top = triangle60_1.Top
                                    triangle60_2.Left = triangle60_1.Left
                                    triangle60_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' ************************************************************************** calcul étoile
            If trg2 = 1 Then
                ' The form is filled as in the first pass, but with the left-side pairs: chiffre2g
                ' with chiffre1d in row 1, chiffre3d with chiffre1g in row 2, and chiffre4b with
                ' chiffre1h in row 3.
                Dim calcul2 As New calculseul
                calcul2.Show()

                ' multi
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger-first order for subtraction: with chiffre2g = 9 and chiffre1d = 7,
                    ' the row reads 9 - 7.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' affichage "/"
                If trd2 = 0 Then
                    ' Row blanking and the total rule match the first pass, keyed on trd2 and
                    ' trh2.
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

                'mutliplication par un seul nombre

                If chiffremultiple = 1 Then
                    ' As in the first pass, m1 and m2 are labelled whenever chiffremultiple is 1,
                    ' because trg2 is 1 in this block.
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' **************************************************************************************** multi
        If trg1 = 0 And trg2 = 0 Then

            ' ************************************************************************************* T1
            ' triangle vertical haut collé au triangle du cadre
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle60_2.Top < socle1.Top - triangle1_1.Height Then
                                ' This is the third pass, run only when neither horizontal pass
                                ' found a contact. The piece is tried directly below a placed
                                ' piece, so that piece's b side is read and any colour from 1 to 4
                                ' is accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' collage
                                If triangle60_2.Top - ctrl.Top - 53 <= 10 And triangle60_2.Top - ctrl.Top - 53 >= -10 And
                                    triangle60_2.Left - ctrl.Left <= 10 And triangle60_2.Left - ctrl.Left >= -10 Then
                                    ' couleur
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        ' The window is centred 53 px below the placed piece, at
                                        ' the same Left. Example: ctrl at Left 100, Top 200 and a
                                        ' drop at Left 96, Top 258 give 258 - 200 - 53 = 5 and -4,
                                        ' so the piece snaps to Left 100, Top 253, and chiffre2b
                                        ' is paired with chiffre1h in row 1.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle60_2.Top = ctrl.Top + 53
                                        triangle60_2.Left = ctrl.Left
                                        triangle60_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle60_2.Top = triangle60_1.Top
                                        triangle60_2.Left = triangle60_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' ********************************************************************* T2
            If trg3 = 1 Then
                ' With the piece below, T2 looks left: a placed piece at Left - 30 with the same
                ' Top, whose d value (colour 2 or 4) goes into chiffre3d and is paired with
                ' chiffre1g in row 2.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' collage
                                    If triangle60_2.Left - 30 = ctrl2.Left And triangle60_2.Top = ctrl2.Top Then
                                        ' couleur d ou g
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle60_2.Top = triangle60_1.Top
                                            triangle60_2.Left = triangle60_1.Left
                                            triangle60_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' ******************************************************************* T3
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    ' T3 here is a horizontal test, not a vertical one. It checks
                                    ' the right neighbour at Left + 30, whose g value (colour 3 or
                                    ' 4) goes to chiffre4g and is paired with chiffre1d in row 3,
                                    ' under the flag trh3.
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' collage
                                    If triangle60_2.Left + 30 = ctrl3.Left And triangle60_2.Top = ctrl3.Top Then
                                        ' couleur d ou g
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle60_2.Top = triangle60_1.Top
                                            triangle60_2.Left = triangle60_1.Left
                                            triangle60_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' ********************************************************************* T4
            For h = 1 To 61
                ' This is the overlap check for the third pass; it runs only when both earlier
                ' passes found no contact.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_2.Top = ctrl4.Top And triangle60_2.Left = ctrl4.Left And ctrl4.Name <> "triangle60_2" Then
                                    triangle60_2.Enabled = True
                                    triangle60_2.Top = triangle60_1.Top
                                    triangle60_2.Left = triangle60_1.Left
                                    triangle60_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' ************************************************************************ calcul étoile
            If trg3 = 1 Then
                ' Row 1 pairs chiffre2b with chiffre1h; rows 2 and 3 use chiffre3d with chiffre1g
                ' and chiffre4g with chiffre1d.
                Dim calcul3 As New calculseul
                calcul3.Show()
                ' multi
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' affichage "/"
                If trd3 = 0 Then
                    ' Blanking follows the same rules as the other passes, keyed on trd3 and trh3.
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

                'mutliplication par un seul nombre
                If chiffremultiple = 1 Then
                    ' m1 and m2 are labelled whenever chiffremultiple is 1, because trg3 is 1 in
                    ' this block; the other labels follow trd3 and trh3.
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' avec aucun collage, retour à la position initiale
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' This is reached when none of the three passes snapped and nothing rejected the drop,
            ' including a drop at or below the height limit tested in every T1. Only the position
            ' is restored; Enabled keeps its current value, which no pass changed on this path.
            triangle60_2.Top = triangle60_1.Top
            triangle60_2.Left = triangle60_1.Left
        End If

        ' si collage, compteur avance
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' One accepted drop adds 1 however many sides matched; for example, a drop with a
            ' right neighbour and a piece above still counts once. Every Exit Sub above leaves
            ' before this line, so rejected drops are not counted. The new value is shown in
            ' compteur.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

#End Region

End Class
