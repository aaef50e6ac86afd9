' Handles the mouse release on the draggable piece triangle50_5 and decides whether it can stay
' where it was dropped, next to pieces already set down on Panel1. A right click only swaps it for
' triangle50_6. Otherwise three placements are tried in order: to the right of a set piece, then
' to its left, then above it. Each later placement runs only when the earlier ones matched
' nothing. A match snaps and disables the piece, then exact-offset searches collect numbers from
' its other neighbours through couleur_triangle and chiffrage, and a new calculseul form shows one
' exercise row per touching side using the shared operation setting. A colour mismatch or an
' overlap sends the piece back to triangle50_2's spot, and a successful placement increments the
' shared piece counter.
Option Strict Off
Option Explicit On

Partial Public Class jeua3
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' The flags trg1 to trh3, the chiffre values, operation and the loop variables are not
    ''' declared here, so they live outside this method and keep their values between releases;
    ''' couleur_triangle and chiffrage exchange data with this handler only through such shared
    ''' variables.
    ''' </summary>
    Private Sub triangle50_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_5.MouseUpEvent
        ' One form variable per placement path. The three paths exclude each other through the trg
        ' flags, so at most one of these forms is created per release.
        Dim calcul, calcul1, calcul2 As calculseul

        ' In this ActiveX mouse event, button 2 is the right button. A right click does no
        ' placement and exchanges this piece for triangle50_6 at whatever spot triangle50_6
        ' already has.
        If e.button = 2 Then
            triangle50_5.Visible = False
            triangle50_6.Visible = True
            ' BringToFront puts the swapped-in piece above any control it overlaps inside the
            ' panel.
            triangle50_6.BringToFront()
            Exit Sub

        End If

        ' Only a left release clears _mouseDown, which ends any dragging keyed on that flag. Other
        ' buttons leave it unchanged.
        If e.button = 1 Then 'si on coupe le click de la souris
            _mouseDown = False

        End If

        ' Every result flag is reset on each release. trg1, trg2 and trg3 record which
        ' first-neighbour placement took (right, left or above). The trd and trh flags record
        ' whether a side neighbour and a lower neighbour were found for that path. The blocks
        ' below test these flags to pick the next search and the form to fill.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0

        ' The numbers on this piece's own faces. Each exercise row pairs one of them with the
        ' touching face of a neighbour: g with a neighbour's d face, d with a g face, and b with
        ' an h face.
        chiffre1g = 6 : chiffre1d = 5 : chiffre1b = 2

        ''''''''''''''''''''''''''''''''''POINTE VERS LA DROITE

        For a = 1 To 61 Step 1
            ' Only the even second indices 2, 4 and 6 are scanned for neighbours. The odd ones are
            ' looked at only by the overlap check further down.
            For b = 2 To 6 Step 2
                ' Builds a name such as triangle12_4 and walks the whole Panel1 control list to
                ' find it. Each search therefore costs 61 x 3 names times the number of controls.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a piece already set down, the same state
                        ' this piece takes when it snaps. The Top test keeps only candidates at
                        ' least one triangle1_1 height above socle1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives coul12_4d. couleur1 must be set before
                            ' couleur_triangle is called, and couleur is read right after that
                            ' call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'variable utile pour la sub couleur_triangle
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels either way of the spot 30 pixels
                            ' right of the candidate, at the same height. For example, a candidate
                            ' at Left 200, Top 100 accepts Left 220 to 240 and Top 90 to 110.
                            If triangle50_5.Top - ctrl.Top <= 10 And triangle50_5.Top - ctrl.Top >= -10 And triangle50_5.Left - (ctrl.Left + 30) <= 10 And triangle50_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' On the candidate's d face only colour codes 3 and 4 accept this
                                ' piece. Any other code ends the whole release at once, so no left
                                ' or upper placement is tried afterwards.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the name just put in chiffre, and the
                                    ' resulting value is then taken from chiffred.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset is required, because the
                                    ' searches that follow compare positions with equality instead
                                    ' of a tolerance.
                                    triangle50_5.Top = ctrl.Top
                                    triangle50_5.Left = ctrl.Left + 30
                                    triangle50_5.Enabled = False

                                    ' The scan does not stop at a match. Later candidates are
                                    ' measured against the snapped position, so another candidate
                                    ' within 10 pixels of that spot would be processed as well.
                                    trg1 = 1

                                Else
                                    ' A candidate that is close enough but has the wrong colour
                                    ' sends the piece back to triangle50_2's position and leaves
                                    ' the method.
                                    triangle50_5.Top = triangle50_2.Top
                                    triangle50_5.Left = triangle50_2.Left
                                    Exit Sub

                                End If

                            End If

                        End If


                    End If
                Next ctrl

            Next b

        Next a

        ' The side neighbour is only looked for after the first neighbour has fixed the piece's
        ' exact spot.
        If trg1 = 1 Then

            ''''''''''''''''''''''''''''''''''TROISIEME CARRE

            For c = 1 To 61 Step 1

                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The piece exactly 30 pixels to the right touches this piece's
                                ' right side with its g face, so that face's colour is read.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'variable utile pour la sub couleur_triangle
                                couleur_triangle()
                                ' Exact equality is enough here, because this piece's position was
                                ' just snapped to a whole offset from a set piece.
                                If triangle50_5.Left + 30 = ctrl2.Left And triangle50_5.Top = ctrl2.Top Then

                                    ' A g face accepts codes 1 and 4, the counterpart of 3 and 4
                                    ' on a d face.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg

                                        ' trd1 makes the second exercise row appear in the form.
                                        trd1 = 1

                                    Else

                                        ' The piece was disabled when it snapped, so it is enabled
                                        ' again as it returns to triangle50_2's spot.
                                        triangle50_5.Top = triangle50_2.Top
                                        triangle50_5.Left = triangle50_2.Left
                                        triangle50_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If
                    Next ctrl2

                Next d

            Next c

        End If

        ' Same condition as the side search. The lower neighbour is looked for whether or not a
        ' right-hand one was found.
        If trg1 = 1 Then

            '''''''''''''''''''''''''''''''''DERNIER CARRE POINTE VERS LE HAUT
            For f = 1 To 61 Step 1

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" 'variable utile pour la sub couleur_triangle
                                couleur_triangle()
                                ' The lower neighbour sits exactly 53 pixels lower at the same
                                ' Left, and its h face is the one that meets this piece.
                                If triangle50_5.Top + 53 = ctrl3.Top And triangle50_5.Left = ctrl3.Left Then

                                    ' An h face accepts any code from 1 to 4. Only other codes
                                    ' send the piece back.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle50_5.Top = triangle50_2.Top
                                        triangle50_5.Left = triangle50_2.Left
                                        triangle50_5.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If


                        End If
                    Next ctrl3

                Next g

            Next f

        End If

        ''''''''''''''''''''''''''''''''''CALCUL POU LE BAS
        For h = 1 To 61 Step 1
            ' The odd indices 1, 3 and 5 are the names skipped by the neighbour searches. This
            ' pass checks only that no disabled one occupies exactly the same spot as this piece.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' This check runs even when trg1 is 0, while the piece is still at its
                            ' raw drop point, so an exact overlap there sends it back before the
                            ' left and upper placements are tried. The name test stops the piece
                            ' from matching itself, since triangle50_5 is among the odd names
                            ' scanned.
                            If triangle50_5.Top = ctrl4.Top And triangle50_5.Left = ctrl4.Left And ctrl4.Name <> "triangle50_5" Then
                                triangle50_5.Enabled = True
                                triangle50_5.Top = triangle50_2.Top
                                triangle50_5.Left = triangle50_2.Left
                                triangle50_5.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If
                Next ctrl4

            Next i

        Next h

        ' A calculseul form is opened only when the right-side placement took. The method keeps no
        ' reference to it after returning.
        If trg1 = 1 Then

            calcul = New calculseul()
            calcul.Show()

            ''CALCUL TAB BLEU A DROITE GT1
            If operation = 1 Then
                ' Row 1 pairs the left neighbour's d number with this piece's left number, 6.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the operand that compares greater goes first. For example,
                ' chiffre2d = 3 gives 6 - 3, and chiffre2d = 9 gives 9 - 6, so the row never asks
                ' for a negative result.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then 'multiplication
                ' Randomize reseeds from the timer. Rnd is in the range [0, 1), so Int(2 * Rnd() +
                ' 1) is either 1 or 2, and that picks the order of the two factors at random.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then 'division
                ' Division also puts the greater operand first. For example, chiffre2d = 2 gives 6
                ' : 2.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ''CALCUL TAB BLEU BAS GT2
            'reponse de la GT1 + reponse de la GT2

            If trd1 = 1 Then

                ' Row 2 pairs the right neighbour's g number with this piece's right number, 5. It
                ' uses the same ordering rules as row 1.
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"

                ElseIf operation = 4 Then 'division
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"

                End If

            End If

            'reponse de gt2 (gauche) + reponse de gt3 0´(haut)

            If trh1 = 1 Then


                ' Row 3 pairs the lower neighbour's h number with this piece's bottom number, 2.
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"

                ElseIf operation = 4 Then 'division
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"

                End If

            End If

            ' A side with no neighbour shows "/" in both operands and in its result box. The box
            ' is also disabled, so nothing can be entered for that row.
            If trd1 = 0 Then

                calcul.chiffre3.Text = "/"

                calcul.chiffre4.Text = "/"

                calcul.resultat2.Text = "/"

                calcul.resultat2.Enabled = False

            End If

            If trh1 = 0 Then

                calcul.chiffre5.Text = "/"

                calcul.chiffre6.Text = "/"

                calcul.resultat3.Text = "/"

                calcul.resultat3.Enabled = False

            End If

            ' The total is blanked only when row 1 is the only exercise shown.
            If trd1 = 0 And trh1 = 0 Then

                calcul.total.Text = "/"

                calcul.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each operand of a filled row gets nombrechiffre followed
            ' by " x" as a prefix. Rows showing "/" get no prefix.
            If chiffremultiple = 1 Then

                calcul.m1.Text = nombrechiffre & " x"

                calcul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    calcul.m3.Text = nombrechiffre & " x"


                    calcul.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    calcul.m5.Text = nombrechiffre & " x"

                    calcul.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If

        ' The left placement is reached only when the right one did not take; a colour failure on
        ' the right has already left the method.
        If trg1 = 0 Then

            ''''''''''''''''''''''''''''''''PREMIER CARRE pointe pointe VERS LA GAUCHE

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'variable utile pour la sub couleur_triangle
                                couleur_triangle()
                                ' A 10-pixel window around the spot 30 pixels left of the
                                ' candidate. For example, a candidate at Left 200 accepts Left 160
                                ' to 180, within 10 of its Top.
                                If triangle50_5.Top - ctrl.Top <= 10 And triangle50_5.Top - ctrl.Top >= -10 And triangle50_5.Left - (ctrl.Left - 30) <= 10 And triangle50_5.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Here the candidate's g face touches this piece, so codes 1
                                    ' and 4 are the accepted ones.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle50_5.Top = ctrl.Top
                                        triangle50_5.Left = ctrl.Left - 30
                                        triangle50_5.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only on this left-placement path.
                                        gauche = 1

                                    Else
                                        triangle50_5.Top = triangle50_2.Top
                                        triangle50_5.Left = triangle50_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If


                        End If
                    Next ctrl
                Next b
            Next a

            If trg2 = 1 Then


                ''''''''''''''''''''''''''''''''''TROISIEME CARRE POINTES VERS LA DROITE
                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'variable utile pour la sub couleur_triangle
                                    couleur_triangle()
                                    ' With this piece left of its first neighbour, the other side
                                    ' neighbour sits exactly 30 pixels further left, and its d
                                    ' face is read into chiffre3d.
                                    If triangle50_5.Left - 30 = ctrl2.Left And triangle50_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle50_5.Top = triangle50_2.Top
                                            triangle50_5.Left = triangle50_2.Left
                                            triangle50_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If

                            End If
                        Next ctrl2

                    Next d

                Next c

            End If

            If trg2 = 1 Then

                '''''''''''''''''''''''''''''''''QUATRIEME CARRE POINTE VERS LE HAUT
                For f = 1 To 61 Step 1

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" 'variable utile pour la sub couleur_triangle
                                    couleur_triangle()
                                    ' The same lower-neighbour test as on the right path: exactly
                                    ' 53 pixels down, same Left, h face.
                                    If triangle50_5.Top + 53 = ctrl3.Top And triangle50_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else
                                            triangle50_5.Top = triangle50_2.Top
                                            triangle50_5.Left = triangle50_2.Left
                                            triangle50_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If
                        Next ctrl3

                    Next g

                Next f

            End If


            ''''''''''''''''''''''''''''''''''CALCUL POUR LE BAS
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                ' When trg2 is 0 the piece is still at its drop point, so an exact
                                ' overlap there sends it back before the upper placement is tried.
                                If triangle50_5.Top = ctrl4.Top And triangle50_5.Left = ctrl4.Left And ctrl4.Name <> "triangle50_5" Then
                                    triangle50_5.Enabled = True
                                    triangle50_5.Top = triangle50_2.Top
                                    triangle50_5.Left = triangle50_2.Left
                                    triangle50_5.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                    Next ctrl4

                Next i

            Next h



            ' calcul1 mirrors the first form with the faces swapped. Row 1 pairs the right
            ' neighbour's g number with this piece's right number, 5. Row 2 pairs the far-left
            ' neighbour's d number with the left number, 6.
            If trg2 = 1 Then

                calcul1 = New calculseul()
                calcul1.Show()

                If operation = 1 Then
                    calcul1.chiffre1.Text = chiffre2g
                    calcul1.chiffre2.Text = chiffre1d
                    calcul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g = 8 gives 8 - 5, and chiffre2g = 3 gives 5 - 3.
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "x"

                ElseIf operation = 4 Then 'division
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = ":"
                End If

                'reponse de la GT1 + reponse de la GT2
                If trd2 = 1 Then
                    ' Row 2 uses chiffre3d from the far-left neighbour against this piece's left
                    ' number, 6.
                    If operation = 1 Then
                        calcul1.chiffre3.Text = chiffre3d
                        calcul1.chiffre4.Text = chiffre1g
                        calcul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "x"

                    ElseIf operation = 4 Then 'division
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = ":"

                    End If
                End If

                'reponse de gt2 (gauche) + reponse de gt3 0´(haut)

                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                        calcul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = "x"

                    ElseIf operation = 4 Then 'division
                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = ":"

                    End If

                End If

                ' An empty side shows "/" and a disabled result box, the same as in the first
                ' form.
                If trd2 = 0 Then


                    calcul1.chiffre3.Text = "/"

                    calcul1.chiffre4.Text = "/"

                    calcul1.resultat2.Text = "/"

                    calcul1.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    calcul1.chiffre5.Text = "/"

                    calcul1.chiffre6.Text = "/"

                    calcul1.resultat3.Text = "/"

                    calcul1.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then

                    calcul1.total.Text = "/"

                    calcul1.total.Enabled = False

                End If

                ' The nombrechiffre prefix applies only to rows that were actually filled.
                If chiffremultiple = 1 Then

                    calcul1.m1.Text = nombrechiffre & " x"

                    calcul1.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        calcul1.m3.Text = nombrechiffre & " x"


                        calcul1.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        calcul1.m5.Text = nombrechiffre & " x"

                        calcul1.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If

        End If


        ' The placement above a set piece is tried only after both side placements found nothing.
        If trg1 = 0 And trg2 = 0 Then

            ''''''''''''''''''''''''''''''''''PREMIER CARRE
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" 'variable utile pour la sub couleur_triangle
                                couleur_triangle()
                                ' Adding 53 makes the sum near zero when Top is near ctrl.Top -
                                ' 53, so the target is 53 pixels above the candidate. For example,
                                ' a candidate at Top 300 accepts Top 237 to 257, with Left within
                                ' 10 of its own.
                                If triangle50_5.Top - ctrl.Top + 53 <= 10 And triangle50_5.Top - ctrl.Top + 53 >= -10 And triangle50_5.Left - ctrl.Left <= 10 And triangle50_5.Left - ctrl.Left >= -10 Then

                                    ' The candidate's h face is the one under this piece, and any
                                    ' code from 1 to 4 is accepted.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snapping to 53 pixels above the candidate lets the side
                                        ' searches below use exact equality.
                                        triangle50_5.Top = ctrl.Top - 53
                                        triangle50_5.Left = ctrl.Left
                                        triangle50_5.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle50_5.Top = triangle50_2.Top
                                        triangle50_5.Left = triangle50_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If


                        End If
                    Next ctrl
                Next b
            Next a

            If trg3 = 1 Then

                ''''''''''''''''''''''''''''''''''TROISIEME CARRE

                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'variable utile pour la sub couleur_triangle
                                    couleur_triangle()
                                    ' The neighbour exactly 30 pixels to the left is read through
                                    ' its d face into chiffre3d.
                                    If triangle50_5.Left - 30 = ctrl2.Left And triangle50_5.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle50_5.Top = triangle50_2.Top
                                            triangle50_5.Left = triangle50_2.Left
                                            triangle50_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If

                            End If
                        Next ctrl2

                    Next d

                Next c

            End If

            If trg3 = 1 Then

                '''''''''''''''''''''''''''''''''DERNIER CARRE POINTE VERS LE HAUT
                For f = 1 To 61 Step 1

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" 'variable utile pour la sub couleur_triangle
                                    couleur_triangle()
                                    ' The neighbour exactly 30 pixels to the right is read through
                                    ' its g face, with codes 1 and 4 accepted.
                                    If triangle50_5.Left + 30 = ctrl3.Left And triangle50_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg

                                            ' This side reports through trd3, the same flag the
                                            ' left-hand search sets.
                                            trd3 = 1

                                        Else
                                            triangle50_5.Top = triangle50_2.Top
                                            triangle50_5.Left = triangle50_2.Left
                                            triangle50_5.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If


                            End If
                        Next ctrl3

                    Next g

                Next f

            End If

            ''''''''''''''''''''''''''''''''''CALCUL POU LE BAS
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle50_5.Top = ctrl4.Top And triangle50_5.Left = ctrl4.Left And ctrl4.Name <> "triangle50_5" Then
                                    triangle50_5.Enabled = True
                                    triangle50_5.Top = triangle50_2.Top
                                    triangle50_5.Left = triangle50_2.Left
                                    triangle50_5.Enabled = True
                                    Exit Sub

                                End If


                            End If
                        End If
                    Next ctrl4

                Next i

            Next h

            ' calcul2 pairs the lower piece's h number with this piece's bottom number, 2, in row
            ' 1. Row 2 pairs chiffre3d with this piece's left number, 6.
            If trg3 = 1 Then

                calcul2 = New calculseul()
                calcul2.Show()

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2h
                    calcul2.chiffre2.Text = chiffre1b
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2h = 7 gives 7 - 2.
                    If chiffre2h > chiffre1b Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then 'division
                    If chiffre2h > chiffre1b Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = ":"
                End If

                If trd3 = 1 Then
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
                    ElseIf operation = 3 Then 'multiplication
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

                    ElseIf operation = 4 Then 'division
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
                'reponse de gt2 (gauche) + reponse de gt3 0´(haut)

                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then 'division
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"

                    End If

                End If

                ' Empty rows are blanked and their result boxes disabled as in the other two
                ' forms.
                If trd3 = 0 Then


                    calcul2.chiffre3.Text = "/"

                    calcul2.chiffre4.Text = "/"

                    calcul2.resultat2.Text = "/"

                    calcul2.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    calcul2.chiffre5.Text = "/"

                    calcul2.chiffre6.Text = "/"

                    calcul2.resultat3.Text = "/"

                    calcul2.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then

                    calcul2.total.Text = "/"

                    calcul2.total.Enabled = False

                End If

                ' The nombrechiffre prefix is added only to rows whose flags show a neighbour.
                If chiffremultiple = 1 Then

                    calcul2.m1.Text = nombrechiffre & " x"

                    calcul2.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        calcul2.m3.Text = nombrechiffre & " x"


                        calcul2.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then

                        calcul2.m5.Text = nombrechiffre & " x"

                        calcul2.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If
        ''''''''''''''''''''''''''''''''''compter le nombre de triangles tout sauf 50_5
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' Adds one to the shared count per successful placement and echoes the new value to
            ' the compteur control.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
        '''''''''''''''''''''''''''''''''ramener a la position d'origine
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            ' No placement took, so the piece returns to triangle50_2's position. This also covers
            ' a drop far from every set piece, where no search left the method early.
            triangle50_5.Top = triangle50_2.Top
            triangle50_5.Left = triangle50_2.Left

        End If

    End Sub
End Class
