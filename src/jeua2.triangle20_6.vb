' Handles the release of a dragged triangle piece on the board. A right click swaps it back for
' triangle20_1. Otherwise it tries to snap the piece beside a placed, disabled piece: first to
' that piece's right, then to its left, then below it. After a snap it looks for a second and a
' third neighbour at exact offsets and refuses the drop if one sits on the same spot. It then
' fills a new calculseul window with up to three operations. Each side is matched by calling
' couleur_triangle and chiffrage through shared form fields, and the flags are cleared on every
' release.
Option Strict Off
Option Explicit On
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' eventArgs.Button is compared with 2 for the right button and 1 for the left one; every other
    ''' value takes the placement path.
    ''' </summary>
    Private Sub triangle20_6_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_6.MouseUpEvent

        ' *********  Si on relâche le bouton de la souris avec un clic droit on renvoie le triangle devant *********

        If eventArgs.Button = 2 Then

            ' Hides this piece and shows triangle20_1 in its place, so the swap depends on both
            ' controls being declared on the form.
            triangle20_6.Visible = False
            triangle20_1.Visible = True
            ' Brings triangle20_1 to the top of the z-order so that, where controls overlap in
            ' Panel1, it is drawn over them and can be clicked again.
            triangle20_1.BringToFront()
            ' Leaves before any placement check, so a right click never snaps, never opens a
            ' calculation window and never changes the counter.
            Exit Sub

        End If

        ' *********  Relever la gauche de la souris **********

        If eventArgs.Button = 1 Then

            ' The placement checks below run for any button but the right one.
            _mouseDown = False

        End If

        ' These flags are form-level fields that keep their values from the last release, so they
        ' are cleared here. The trg flags say which anchor the piece snapped to. The trd and trh
        ' flags say whether a second or third neighbour was found for that anchor.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed operand values for this piece's own g, d and h sides. They are paired with a
        ' neighbour's value in the calculation window: chiffre1g for a neighbour on the left,
        ' chiffre1d for one on the right and chiffre1h for one above.
        chiffre1g = 1
        chiffre1d = 7
        chiffre1h = 7

        ' *********  On verifie si le trinagle peut venir se placer à gauche ou bien le trinagle cliqué est en pleine d'autres *********

        ' Boucle de verif si le triangle est placé à droite

        For a = 1 To 61 Step 1

            ' Only odd suffixes 1, 3 and 5 are scanned as anchors, giving 61 × 3 = 183 candidate
            ' names. Each name walks the whole Panel1.Controls collection, so one search costs 183
            ' full passes.
            For b = 1 To 5 Step 2

                ' Builds a control name such as "triangle12_3" for a = 12 and b = 3. A control
                ' with that name may or may not exist; a missing name simply never matches.
                triangle = "triangle" & a & "_" & b

                ' Matching by Name on every control in the panel is what ties the string built
                ' above to an actual control.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control is taken to be a placed piece, because a successful
                        ' snap below sets Enabled to False on this piece too. The piece must also
                        ' sit above socle1 by at least one triangle1_1 height. For example, with
                        ' socle1.Top = 500 and a height of 50, Top must be below 450 for any snap
                        ' to be tried.
                        If ctrl.Enabled = False And triangle20_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight-character "triangle" prefix and
                            ' keeps the rest of the name. "triangle12_3" becomes "12_3", so
                            ' couleur1 becomes "coul12_3d" and names the d side of that anchor.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur_triangle is called with couleur1 already set, and the field
                            ' couleur is read right after it, so this assignment must come first.
                            Call couleur_triangle()

                            ' Accepts a drop within 10 pixels in each direction of the spot 30
                            ' pixels right of the anchor. With the anchor at Left 100 and Top 200,
                            ' a drop at Left 135 and Top 195 gives 135 − 130 = 5 and 195 − 200 =
                            ' −5, so both are inside the ±10 range.
                            If triangle20_6.Top - ctrl.Top <= 10 And triangle20_6.Top - ctrl.Top >= -10 And (triangle20_6.Left - (ctrl.Left + 30)) <= 10 And (triangle20_6.Left - (ctrl.Left + 30)) >= -10 Then
                                ' The anchor's d side accepts only couleur 2 or 4. Value 4 is also
                                ' accepted on the g and b sides below, so it matches any side.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage reads chiffre set to the same side name, and its
                                    ' result for a d side is taken from chiffred, which is copied
                                    ' into chiffre2d before another call can overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    Call chiffrage()

                                    chiffre2d = chiffred
                                    ' Snaps to exact coordinates rather than the loose drop
                                    ' position. The second and third neighbour checks use exact
                                    ' equality and only work after this snap. Disabling the piece
                                    ' marks it as placed for later drops.
                                    triangle20_6.Top = ctrl.Top
                                    triangle20_6.Left = ctrl.Left + 30
                                    triangle20_6.Enabled = False
                                    ' pour rappeler le triangle
                                    trg1 = 1
                                Else
                                    ' A neighbour within reach whose side does not match sends the
                                    ' piece back to triangle20_1's position and stops. The counter
                                    ' stays unchanged and no calculation window opens.
                                    triangle20_6.Top = triangle20_1.Top
                                    triangle20_6.Left = triangle20_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' With the piece snapped to the right of an anchor, this looks for a placed piece exactly
        ' one 30-pixel step further right, whose g side would touch this piece's d side.
        If trg1 = 1 Then

            ' On relève le triangle à droite on cherche les cases vides à droite sous le premier triangle

            For c = 1 To 61 Step 1

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' The g suffix is used here because the neighbour on the right
                                ' presents its left side to this piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                Call couleur_triangle()

                                ' Exact equality is used with no tolerance. With this piece at
                                ' Left 130 and Top 200, only a placed piece at exactly Left 160
                                ' and Top 200 counts.
                                If triangle20_6.Left + 30 = ctrl2.Left And triangle20_6.Top = ctrl2.Top Then

                                    ' A g side accepts couleur 1 or 4; any other value on a
                                    ' touching piece rejects the whole drop.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        Call chiffrage()

                                        ' chiffre3g is kept for the second operation row, where it
                                        ' is paired with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                        ' enregistrer valeur chiffre3

                                    Else
                                        ' The piece was disabled by the snap, so a rejection here
                                        ' must re-enable it. Otherwise it would stay marked as
                                        ' placed while sitting back at triangle20_1's position.
                                        triangle20_6.Top = triangle20_1.Top
                                        triangle20_6.Left = triangle20_1.Left
                                        triangle20_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next ctrl2
                Next d
            Next c

        End If

        ' Recherche une case vide au dessus du premier triangle et du deuxieme

        If trg1 = 1 Then

            ' The third check looks for a placed piece one row higher, whose b side would meet
            ' this piece's h side.
            For f = 1 To 61 Step 1

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                Call couleur_triangle()

                                ' A row is 53 pixels tall. With this piece at Top 200 and Left
                                ' 130, a piece at exactly Top 147 and Left 130 is the one above.
                                If triangle20_6.Top - 53 = ctrl3.Top And triangle20_6.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        Call chiffrage()

                                        ' The above neighbour's value goes to chiffre4b and fills
                                        ' the third operation row against chiffre1h.
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        triangle20_6.Top = triangle20_1.Top
                                        triangle20_6.Left = triangle20_1.Left
                                        triangle20_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next ctrl3
                Next g
            Next f

        End If

        ' On vas replacer le triangle qui à été cliqué au centre on cherche une case vide 

        For h = 1 To 61 Step 1

            ' Even suffixes 2, 4 and 6 are checked here, unlike the odd anchors. A disabled
            ' even-suffix piece at exactly this piece's position means the spot is already taken.
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name test excludes this piece itself. It is named triangle20_6,
                            ' is disabled after a snap and always matches its own position, so
                            ' without the test every successful snap would be refused.
                            If triangle20_6.Top = ctrl4.Top And triangle20_6.Left = ctrl4.Left And ctrl4.Name <> "triangle20_6" Then

                                triangle20_6.Enabled = True

                                ' Enabled is set before and after the move, so the piece is usable
                                ' again wherever it ends up. Exit Sub then stops before the window
                                ' and the counter.
                                triangle20_6.Top = triangle20_1.Top
                                triangle20_6.Left = triangle20_1.Left
                                triangle20_6.Enabled = True

                                Exit Sub

                            End If

                        End If

                    End If

                Next ctrl4
            Next i

        Next h

        ' ************  Ici on a trouvé les cases vides **********

        ' ************  Ici on a trouvé les cases vides à droite à gauche et au dessus donc on calcule le déplacement possible au centre *************

        If trg1 = 1 Then

            ' A new calculseul window is created on each successful drop, and the earlier ones are
            ' not closed here.
            Dim vente_calcul As New calculseul()

            vente_calcul.Show()

            ' operation selects the sign for every row: 1 +, 2 −, 3 x, 4 :. The first row always
            ' pairs the anchor's value with this piece's facing side. With any other value of
            ' operation, no row text is written.
            If operation = 1 Then 'addition

                vente_calcul.chiffre1.Text = chiffre2d

                vente_calcul.chiffre2.Text = chiffre1g

                vente_calcul.signe1.Text = "+"

            ElseIf operation = 2 Then 'soustraction

                ' Subtraction puts the larger value first. With chiffre2d = 3 and chiffre1g = 1
                ' the row reads 3 − 1. When the two are equal, the Else branch runs and gives the
                ' same text.
                If chiffre2d > chiffre1g Then

                    vente_calcul.chiffre1.Text = chiffre2d

                    vente_calcul.chiffre2.Text = chiffre1g
                Else
                    vente_calcul.chiffre1.Text = chiffre1g

                    vente_calcul.chiffre2.Text = chiffre2d

                End If

                vente_calcul.signe1.Text = "-"

            ElseIf operation = 3 Then 'multiplication

                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. That picks which operand is shown first for a product.
                mul = Int(2 * Rnd() + 1) ' pour choisir les quotients en première place ou deuxième place

                If mul = 1 Then

                    vente_calcul.chiffre1.Text = chiffre2d

                    vente_calcul.chiffre2.Text = chiffre1g
                Else
                    vente_calcul.chiffre1.Text = chiffre1g

                    vente_calcul.chiffre2.Text = chiffre2d

                End If
                vente_calcul.signe1.Text = "x"

            ElseIf operation = 4 Then 'division

                ' Division uses the same larger-first order as subtraction, with ":" as the sign.
                If chiffre2d > chiffre1g Then

                    vente_calcul.chiffre1.Text = chiffre2d

                    vente_calcul.chiffre2.Text = chiffre1g
                Else
                    vente_calcul.chiffre1.Text = chiffre1g

                    vente_calcul.chiffre2.Text = chiffre2d

                End If
                vente_calcul.signe1.Text = ":"

            End If

            ' ici on calcule les opérations pour trd1

            If trd1 = 1 Then
                ' The second row is filled only when a right-hand neighbour was found. It uses
                ' that neighbour's chiffre3g against this piece's chiffre1d.
                If operation = 1 Then 'addition

                    vente_calcul.chiffre3.Text = chiffre3g

                    vente_calcul.chiffre4.Text = chiffre1d

                    vente_calcul.signe2.Text = "+"

                ElseIf operation = 2 Then 'soustraction

                    If chiffre3g > chiffre1d Then

                        vente_calcul.chiffre3.Text = chiffre3g

                        vente_calcul.chiffre4.Text = chiffre1d
                    Else
                        vente_calcul.chiffre3.Text = chiffre1d

                        vente_calcul.chiffre4.Text = chiffre3g

                    End If

                    vente_calcul.signe2.Text = "-"

                ElseIf operation = 3 Then 'multiplication

                    Randomize()
                    mul = Int(2 * Rnd() + 1) ' pour choisir les quotients en première place ou deuxième place

                    If mul = 1 Then

                        vente_calcul.chiffre3.Text = chiffre3g

                        vente_calcul.chiffre4.Text = chiffre1d
                    Else
                        vente_calcul.chiffre3.Text = chiffre1d

                        vente_calcul.chiffre4.Text = chiffre3g

                    End If
                    vente_calcul.signe2.Text = "x"

                ElseIf operation = 4 Then 'division

                    If chiffre3g > chiffre1d Then

                        vente_calcul.chiffre3.Text = chiffre3g

                        vente_calcul.chiffre4.Text = chiffre1d
                    Else
                        vente_calcul.chiffre3.Text = chiffre1d

                        vente_calcul.chiffre4.Text = chiffre3g

                    End If
                    vente_calcul.signe2.Text = ":"
                End If
            End If

            ' ici on calcule les opérations pour trh1

            If trh1 = 1 Then

                ' The third row is filled only when a piece above was found. It uses chiffre4b
                ' against chiffre1h.
                If operation = 1 Then 'addition

                    vente_calcul.chiffre5.Text = chiffre4b

                    vente_calcul.chiffre6.Text = chiffre1h

                    vente_calcul.signe3.Text = "+"

                ElseIf operation = 2 Then 'soustraction

                    If chiffre4b > chiffre1h Then

                        vente_calcul.chiffre5.Text = chiffre4b

                        vente_calcul.chiffre6.Text = chiffre1h
                    Else
                        vente_calcul.chiffre5.Text = chiffre1h

                        vente_calcul.chiffre6.Text = chiffre4b

                    End If

                    vente_calcul.signe3.Text = "-"

                ElseIf operation = 3 Then 'multiplication

                    Randomize()
                    mul = Int(2 * Rnd() + 1) ' pour choisir les quotients en première place ou deuxième place

                    If mul = 1 Then

                        vente_calcul.chiffre5.Text = chiffre4b

                        vente_calcul.chiffre6.Text = chiffre1h
                    Else
                        vente_calcul.chiffre5.Text = chiffre1h

                        vente_calcul.chiffre6.Text = chiffre4b

                    End If
                    vente_calcul.signe3.Text = "x"

                ElseIf operation = 4 Then 'division

                    If chiffre4b > chiffre1h Then

                        vente_calcul.chiffre5.Text = chiffre4b

                        vente_calcul.chiffre6.Text = chiffre1h
                    Else
                        vente_calcul.chiffre5.Text = chiffre1h

                        vente_calcul.chiffre6.Text = chiffre4b

                    End If
                    vente_calcul.signe3.Text = ":"
                End If
            End If

            ' ici on dégrise les cases vides

            If trd1 = 0 Then
                ' A row with no neighbour gets "/" in both operand boxes and its result box, and
                ' that result box is disabled.
                vente_calcul.chiffre3.Text = "/"
                vente_calcul.chiffre4.Text = "/"
                vente_calcul.resultat2.Text = "/"
                vente_calcul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                vente_calcul.chiffre5.Text = "/"
                vente_calcul.chiffre6.Text = "/"
                vente_calcul.resultat3.Text = "/"
                vente_calcul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both optional rows are missing; with at least
            ' one of them present it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                vente_calcul.total.Text = "/"
                vente_calcul.total.Enabled = False
            End If

            ' ici on calcule les chiffres multiples

            If chiffremultiple = 1 Then
                ' With chiffremultiple = 1, each filled row's m labels get a prefix. For
                ' nombrechiffre = 3 each label reads "3 x". Labels m3 to m6 are set only for rows
                ' that actually have a neighbour.
                vente_calcul.m1.Text = nombrechiffre & " x"
                vente_calcul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    vente_calcul.m3.Text = nombrechiffre & " x"
                    vente_calcul.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    vente_calcul.m5.Text = nombrechiffre & " x"
                    vente_calcul.m6.Text = nombrechiffre & " x"
                End If
            End If

            ' ici on vas calculer quoi faire si les cases ne sont pas vides 

        End If
        ' Runs only when no right-side snap happened, and tries to attach the piece on the left of
        ' an anchor instead.
        If trg1 = 0 Then

            ' boucle de recherche à gauche

            For a = 1 To 61 Step 1

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' Uses the same conditions as the first search: the anchor must be
                            ' disabled and the piece must be above socle1 by one triangle1_1
                            ' height.
                            If ctrl.Enabled = False And triangle20_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                Call couleur_triangle()

                                ' The target is 30 pixels left of the anchor. With the anchor at
                                ' Left 100, a drop at Left 65 gives 65 − 70 = −5, which is inside
                                ' the ±10 range.
                                If triangle20_6.Top - ctrl.Top <= 10 And triangle20_6.Top - ctrl.Top >= -10 And (triangle20_6.Left - (ctrl.Left - 30)) <= 10 And (triangle20_6.Left - (ctrl.Left - 30)) >= -10 Then
                                    ' The anchor's g side is checked, accepting couleur 1 or 4.
                                    ' Its value becomes chiffre2g, to be paired with this piece's
                                    ' chiffre1d.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        Call chiffrage()

                                        chiffre2g = chiffreg
                                        triangle20_6.Top = ctrl.Top
                                        ' The snap to exact coordinates here is what the
                                        ' exact-offset checks below depend on.
                                        triangle20_6.Left = ctrl.Left - 30
                                        triangle20_6.Enabled = False
                                        ' pour rappeler le triangle
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle20_6.Top = triangle20_1.Top
                                        triangle20_6.Left = triangle20_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' Si trg2 = 1 on vient relever le triangle à droite si la case est vide 

            If trg2 = 1 Then

                ' Looks for a placed piece one step further left, whose d side faces this piece's
                ' g side.
                For c = 1 To 61 Step 1

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    ' Exact match on one step left: with this piece at Left 70,
                                    ' only a piece at Left 40 on the same Top counts.
                                    If triangle20_6.Left - 30 = ctrl2.Left And triangle20_6.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

                                            ' enregistrer valeur chiffre3

                                        Else
                                            triangle20_6.Top = triangle20_1.Top
                                            triangle20_6.Left = triangle20_1.Left
                                            triangle20_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next ctrl2
                    Next d
                Next c

            End If

            ' suite des vérif des cases vides à droite

            If trg2 = 1 Then

                ' Recherche une case vide au dessus du premier triangle et du deuxieme

                For f = 1 To 61 Step 1

                    ' Same above-neighbour test as in the first path, using the b side at Top −
                    ' 53. It writes chiffre4b and trh2.
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    Call couleur_triangle()

                                    If triangle20_6.Top - 53 = ctrl3.Top And triangle20_6.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            Call chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle20_6.Top = triangle20_1.Top
                                            triangle20_6.Left = triangle20_1.Left
                                            triangle20_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next ctrl3
                    Next g
                Next f

            End If

            ' On vas replacer le triangle qui à été cliqué au centre on cherche une case vide 

            For h = 1 To 61 Step 1

                ' Same occupancy check on even suffixes as before, for the position reached
                ' through the left snap.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle20_6.Top = ctrl4.Top And triangle20_6.Left = ctrl4.Left And ctrl4.Name <> "triangle20_6" Then

                                    triangle20_6.Enabled = True

                                    triangle20_6.Top = triangle20_1.Top
                                    triangle20_6.Left = triangle20_1.Left
                                    triangle20_6.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next ctrl4
                Next i

            Next h

            ' trg2 can only be 1 here if the left snap succeeded. The window layout mirrors the
            ' first path, with left and right operands swapped.
            If trg2 = 1 Then

                ' ************  Ici on a trouvé les cases vides à droite à gauche et au dessus donc on calcule le déplacement possible au centre *************

                Dim vente_calcul As New calculseul()

                vente_calcul.Show()

                If operation = 1 Then 'addition

                    ' The first row pairs the anchor's g value chiffre2g with this piece's d value
                    ' chiffre1d.
                    vente_calcul.chiffre1.Text = chiffre2g

                    vente_calcul.chiffre2.Text = chiffre1d

                    vente_calcul.signe1.Text = "+"

                ElseIf operation = 2 Then 'soustraction

                    If chiffre2g > chiffre1d Then

                        vente_calcul.chiffre1.Text = chiffre2g

                        vente_calcul.chiffre2.Text = chiffre1d
                    Else
                        vente_calcul.chiffre1.Text = chiffre1d

                        vente_calcul.chiffre2.Text = chiffre2g

                    End If

                    vente_calcul.signe1.Text = "-"

                ElseIf operation = 3 Then 'multiplication

                    Randomize()
                    mul = Int(2 * Rnd() + 1) ' pour choisir les quotients en première place ou deuxième place

                    If mul = 1 Then

                        vente_calcul.chiffre1.Text = chiffre2g

                        vente_calcul.chiffre2.Text = chiffre1d
                    Else
                        vente_calcul.chiffre1.Text = chiffre1d

                        vente_calcul.chiffre2.Text = chiffre2g

                    End If
                    vente_calcul.signe1.Text = "x"

                ElseIf operation = 4 Then 'division

                    If chiffre2g > chiffre1d Then

                        vente_calcul.chiffre1.Text = chiffre2g

                        vente_calcul.chiffre2.Text = chiffre1d
                    Else
                        vente_calcul.chiffre1.Text = chiffre1d

                        vente_calcul.chiffre2.Text = chiffre2g

                    End If
                    vente_calcul.signe1.Text = ":"

                End If

                ' ici on calcule les opérations pour trd2

                If trd2 = 1 Then

                    ' The second row pairs the left neighbour's chiffre3d with this piece's
                    ' chiffre1g.
                    If operation = 1 Then 'addition

                        vente_calcul.chiffre3.Text = chiffre3d

                        vente_calcul.chiffre4.Text = chiffre1g

                        vente_calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then 'soustraction

                        If chiffre3d > chiffre1g Then

                            vente_calcul.chiffre3.Text = chiffre3d

                            vente_calcul.chiffre4.Text = chiffre1g
                        Else
                            vente_calcul.chiffre3.Text = chiffre1g

                            vente_calcul.chiffre4.Text = chiffre3d

                        End If

                        vente_calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then 'multiplication

                        Randomize()
                        mul = Int(2 * Rnd() + 1) ' pour choisir les quotients en première place ou deuxième place

                        If mul = 1 Then

                            vente_calcul.chiffre3.Text = chiffre3d

                            vente_calcul.chiffre4.Text = chiffre1g
                        Else
                            vente_calcul.chiffre3.Text = chiffre1g

                            vente_calcul.chiffre4.Text = chiffre3d

                        End If
                        vente_calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then 'division

                        If chiffre3d > chiffre1g Then

                            vente_calcul.chiffre3.Text = chiffre3d

                            vente_calcul.chiffre4.Text = chiffre1g
                        Else
                            vente_calcul.chiffre3.Text = chiffre1g

                            vente_calcul.chiffre4.Text = chiffre3d

                        End If
                        vente_calcul.signe2.Text = ":"
                    End If
                End If

                ' ici on calcule les opérations pour trh2

                If trh2 = 1 Then

                    ' The third row is filled exactly as in the first path, from chiffre4b and
                    ' chiffre1h.
                    If operation = 1 Then 'addition

                        vente_calcul.chiffre5.Text = chiffre4b

                        vente_calcul.chiffre6.Text = chiffre1h

                        vente_calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then 'soustraction

                        If chiffre4b > chiffre1h Then

                            vente_calcul.chiffre5.Text = chiffre4b

                            vente_calcul.chiffre6.Text = chiffre1h
                        Else
                            vente_calcul.chiffre5.Text = chiffre1h

                            vente_calcul.chiffre6.Text = chiffre4b

                        End If

                        vente_calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then 'multiplication

                        Randomize()
                        mul = Int(2 * Rnd() + 1) ' pour choisir les quotients en première place ou deuxième place

                        If mul = 1 Then

                            vente_calcul.chiffre5.Text = chiffre4b

                            vente_calcul.chiffre6.Text = chiffre1h
                        Else
                            vente_calcul.chiffre5.Text = chiffre1h

                            vente_calcul.chiffre6.Text = chiffre4b

                        End If
                        vente_calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then 'division

                        If chiffre4b > chiffre1h Then

                            vente_calcul.chiffre5.Text = chiffre4b

                            vente_calcul.chiffre6.Text = chiffre1h
                        Else
                            vente_calcul.chiffre5.Text = chiffre1h

                            vente_calcul.chiffre6.Text = chiffre4b

                        End If
                        vente_calcul.signe3.Text = ":"
                    End If
                End If

                ' ici on dégrise les cases vides

                If trd2 = 0 Then
                    ' Missing rows are greyed out with "/" in the same way as in the first path.
                    vente_calcul.chiffre3.Text = "/"
                    vente_calcul.chiffre4.Text = "/"
                    vente_calcul.resultat2.Text = "/"
                    vente_calcul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    vente_calcul.chiffre5.Text = "/"
                    vente_calcul.chiffre6.Text = "/"
                    vente_calcul.resultat3.Text = "/"
                    vente_calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    vente_calcul.total.Text = "/"
                    vente_calcul.total.Enabled = False
                End If

                ' ici on calcule les chiffres multiples

                If chiffremultiple = 1 Then
                    vente_calcul.m1.Text = nombrechiffre & " x"
                    vente_calcul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        vente_calcul.m3.Text = nombrechiffre & " x"
                        vente_calcul.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        vente_calcul.m5.Text = nombrechiffre & " x"
                        vente_calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Si trg1 = 0 et trg2 = 0, on relève le triangle à drote pour vérifier si une case est vide

        If trg1 = 0 And trg2 = 0 Then

            ' Runs only when neither side snap worked, and tries to place the piece directly below
            ' an anchor.
            For a = 1 To 61 Step 1

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle20_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                Call couleur_triangle()

                                ' The target is 53 pixels below the anchor, on the same Left. With
                                ' the anchor at Top 200, a drop at Top 260 gives 260 − 200 − 53 =
                                ' 7, which is inside the ±10 range.
                                If triangle20_6.Top - ctrl.Top - 53 <= 10 And triangle20_6.Top - ctrl.Top - 53 >= -10 And (triangle20_6.Left - ctrl.Left <= 10 And triangle20_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        Call chiffrage()

                                        chiffre2b = chiffreb
                                        ' Snaps exactly one row below the anchor. The anchor's b
                                        ' value, kept in chiffre2b, is paired with this piece's h
                                        ' side.
                                        triangle20_6.Top = ctrl.Top + 53
                                        triangle20_6.Left = ctrl.Left
                                        triangle20_6.Enabled = False
                                        ' pour rappeler le triangle
                                        trg3 = 1
                                    Else
                                        triangle20_6.Top = triangle20_1.Top
                                        triangle20_6.Left = triangle20_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' Si trg3 = 1 on vient relever le triangle à droite si la case est vide 

            If trg3 = 1 Then

                ' With the piece below an anchor, this looks for a placed piece exactly one step
                ' to its left, whose d side faces it.
                For c = 1 To 61 Step 1

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    If triangle20_6.Left - 30 = ctrl2.Left And triangle20_6.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1

                                            ' enregistrer valeur chiffre3

                                        Else
                                            triangle20_6.Top = triangle20_1.Top
                                            triangle20_6.Left = triangle20_1.Left
                                            triangle20_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next ctrl2
                    Next d
                Next c

            End If

            ' suite des vérif des cases vides à droite

            If trg3 = 1 Then

                ' Looks for a placed piece one step to the right, whose g side faces this piece.
                ' It uses the trh3 flag and the third row, not an above neighbour.
                For f = 1 To 61 Step 1

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    Call couleur_triangle()

                                    If triangle20_6.Left + 30 = ctrl3.Left And triangle20_6.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            Call chiffrage()

                                            ' chiffre4g goes to the third row against chiffre1d,
                                            ' unlike the other paths where the third row holds the
                                            ' above neighbour.
                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            triangle20_6.Top = triangle20_1.Top
                                            triangle20_6.Left = triangle20_1.Left
                                            triangle20_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next ctrl3
                    Next g
                Next f

            End If

            ' On vas replacer le triangle qui à été cliqué au centre on cherche une case vide 

            For h = 1 To 61 Step 1

                ' The occupancy check is repeated for the position reached by the downward snap,
                ' with the same exclusion of the piece's own name.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle20_6.Top = ctrl4.Top And triangle20_6.Left = ctrl4.Left And ctrl4.Name <> "triangle20_6" Then

                                    triangle20_6.Enabled = True

                                    triangle20_6.Top = triangle20_1.Top
                                    triangle20_6.Left = triangle20_1.Left
                                    triangle20_6.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next ctrl4
                Next i

            Next h

            ' Opens the window for the downward snap. The first row pairs chiffre2b with
            ' chiffre1h, the second pairs the left neighbour with chiffre1g, and the third pairs
            ' the right neighbour with chiffre1d.
            If trg3 = 1 Then

                ' ************  Ici on a trouvé les cases vides à droite à gauche et au dessus donc on calcule le déplacement possible au centre *************

                Dim vente_calcul As New calculseul()

                vente_calcul.Show()

                If operation = 1 Then 'addition

                    ' For operation 1 the first row reads anchor value + chiffre1h, with the
                    ' anchor's b value shown first.
                    vente_calcul.chiffre1.Text = chiffre2b

                    vente_calcul.chiffre2.Text = chiffre1h

                    vente_calcul.signe1.Text = "+"

                ElseIf operation = 2 Then 'soustraction

                    If chiffre2b > chiffre1h Then

                        vente_calcul.chiffre1.Text = chiffre2b

                        vente_calcul.chiffre2.Text = chiffre1h
                    Else
                        vente_calcul.chiffre1.Text = chiffre1h

                        vente_calcul.chiffre2.Text = chiffre2b

                    End If

                    vente_calcul.signe1.Text = "-"

                ElseIf operation = 3 Then 'multiplication

                    Randomize()
                    mul = Int(2 * Rnd() + 1) ' pour choisir les quotients en première place ou deuxième place

                    If mul = 1 Then

                        vente_calcul.chiffre1.Text = chiffre2b

                        vente_calcul.chiffre2.Text = chiffre1h
                    Else
                        vente_calcul.chiffre1.Text = chiffre1h

                        vente_calcul.chiffre2.Text = chiffre2b

                    End If
                    vente_calcul.signe1.Text = "x"

                ElseIf operation = 4 Then 'division

                    If chiffre2b > chiffre1h Then

                        vente_calcul.chiffre1.Text = chiffre2b

                        vente_calcul.chiffre2.Text = chiffre1h
                    Else
                        vente_calcul.chiffre1.Text = chiffre1h

                        vente_calcul.chiffre2.Text = chiffre2b

                    End If
                    vente_calcul.signe1.Text = ":"

                End If

                ' ici on calcule les opérations pour trd3

                If trd3 = 1 Then

                    If operation = 1 Then 'addition

                        vente_calcul.chiffre3.Text = chiffre3d

                        vente_calcul.chiffre4.Text = chiffre1g

                        vente_calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then 'soustraction

                        If chiffre3d > chiffre1g Then

                            vente_calcul.chiffre3.Text = chiffre3d

                            vente_calcul.chiffre4.Text = chiffre1g
                        Else
                            vente_calcul.chiffre3.Text = chiffre1g

                            vente_calcul.chiffre4.Text = chiffre3d

                        End If

                        vente_calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then 'multiplication

                        Randomize()
                        mul = Int(2 * Rnd() + 1) ' pour choisir les quotients en première place ou deuxième place

                        If mul = 1 Then

                            vente_calcul.chiffre3.Text = chiffre3d

                            vente_calcul.chiffre4.Text = chiffre1g
                        Else
                            vente_calcul.chiffre3.Text = chiffre1g

                            vente_calcul.chiffre4.Text = chiffre3d

                        End If
                        vente_calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then 'division

                        If chiffre3d > chiffre1g Then

                            vente_calcul.chiffre3.Text = chiffre3d

                            vente_calcul.chiffre4.Text = chiffre1g
                        Else
                            vente_calcul.chiffre3.Text = chiffre1g

                            vente_calcul.chiffre4.Text = chiffre3d

                        End If
                        vente_calcul.signe2.Text = ":"
                    End If
                End If

                ' ici on calcule les opérations pour trh3

                If trh3 = 1 Then

                    ' The third row in this path uses the right-hand neighbour's chiffre4g rather
                    ' than chiffre4b.
                    If operation = 1 Then 'addition

                        vente_calcul.chiffre5.Text = chiffre4g

                        vente_calcul.chiffre6.Text = chiffre1d

                        vente_calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then 'soustraction

                        If chiffre4g > chiffre1d Then

                            vente_calcul.chiffre5.Text = chiffre4g

                            vente_calcul.chiffre6.Text = chiffre1d
                        Else
                            vente_calcul.chiffre5.Text = chiffre1d

                            vente_calcul.chiffre6.Text = chiffre4g

                        End If

                        vente_calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then 'multiplication

                        Randomize()
                        mul = Int(2 * Rnd() + 1) ' pour choisir les quotients en première place ou deuxième place

                        If mul = 1 Then

                            vente_calcul.chiffre5.Text = chiffre4g

                            vente_calcul.chiffre6.Text = chiffre1d
                        Else
                            vente_calcul.chiffre5.Text = chiffre1d

                            vente_calcul.chiffre6.Text = chiffre4g

                        End If
                        vente_calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then 'division

                        If chiffre4g > chiffre1d Then

                            vente_calcul.chiffre5.Text = chiffre4g

                            vente_calcul.chiffre6.Text = chiffre1d
                        Else
                            vente_calcul.chiffre5.Text = chiffre1d

                            vente_calcul.chiffre6.Text = chiffre4g

                        End If
                        vente_calcul.signe3.Text = ":"
                    End If
                End If

                ' ici on dégrise les cases vides

                If trd3 = 0 Then
                    ' Greys out the left-neighbour row when trd3 is 0.
                    vente_calcul.chiffre3.Text = "/"
                    vente_calcul.chiffre4.Text = "/"
                    vente_calcul.resultat2.Text = "/"
                    vente_calcul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    vente_calcul.chiffre5.Text = "/"
                    vente_calcul.chiffre6.Text = "/"
                    vente_calcul.resultat3.Text = "/"
                    vente_calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    vente_calcul.total.Text = "/"
                    vente_calcul.total.Enabled = False
                End If

                ' ici on calcule les chiffres multiples

                If chiffremultiple = 1 Then
                    vente_calcul.m1.Text = nombrechiffre & " x"
                    vente_calcul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        vente_calcul.m3.Text = nombrechiffre & " x"
                        vente_calcul.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        vente_calcul.m5.Text = nombrechiffre & " x"
                        vente_calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' When no snap succeeded, the piece goes back to triangle20_1's position. Its Enabled
        ' state is not changed, since no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle20_6.Top = triangle20_1.Top
            triangle20_6.Left = triangle20_1.Left
        End If

        ' The counter goes up by one only for a drop that snapped and passed every check. Any
        ' earlier rejection leaves through Exit Sub before this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1

            ' Shows the new count in the compteur control. Option Strict Off lets the number be
            ' assigned to its text without an explicit conversion.
            compteur.Text = compteurtriangle

        End If

    End Sub

End Class
