' Handles the release of the draggable triangle piece triangle6_5 on the jeua3 form. It tries to
' snap the piece against a triangle already on the board, checks the colours of the faces that
' touch, and then opens a calculseul form filled with arithmetic pairs built from the numbers on
' those faces. Placed pieces are found by their Enabled = False state and by their names of the
' form triangleN_M, which the code rebuilds in loops and looks up in Panel1.Controls. Three
' placements are tried in order: to the right of a piece, to its left, and above it. Each is tried
' only if the earlier ones did not snap, and each runs a snap, neighbour scans and an overlap
' check; any failure sends the piece back to the spot of triangle6_2 and leaves. Data moves
' through shared class fields: couleur1 and couleur around couleur_triangle; chiffre and chiffreg,
' chiffred and chiffreh around chiffrage; and operation, chiffremultiple, nombrechiffre and
' compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse-up over triangle6_5. The right button is handled first and ends the
    ''' handler. Every other button falls through to the placement logic, but only button 1 clears
    ''' the shared _mouseDown field.
    ''' </summary>
    Private Sub triangle6_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_5.MouseUpEvent
        ' The right button swaps this piece for triangle6_6 and brings it to the front. The matching
        ' below does not run after a right release.
        If e.button = 2 Then
            triangle6_5.Visible = False
            triangle6_6.Visible = True
            triangle6_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            _mouseDown = False
        End If

        'on balaie tous les triangles gauche du chiffre au dessus sans conditions
        '(les triangles de la rangee du dessous n'ont pas ete bouges) et on teste si on trouve le meme espace dans
        'les deux triangles, parmi ceux-là on teste si la meme couleur se repete

        trg1 = 0
        ' All nine flags are reset on each release. trg1, trg2 and trg3 record which of the three
        ' placements snapped. The trd and trh flags of the same index record that the second and
        ' third neighbour scans found a matching face. Together they decide which rows of the
        ' calculseul form are filled and whether the counter moves.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers of this piece's own faces. Each one is later paired with the
        ' facing number of a neighbour: chiffre1g with a right face (d), chiffre1d with a left
        ' face (g), and chiffre1b with a top face (h).
        chiffre1g = 8
        chiffre1d = 5
        chiffre1b = 8


        '---------------------------RANGEE QUI MONTE------------------------------------
        For a = 1 To 61
            ' The two outer loops rebuild 61 x 3 = 183 names, from triangle1_2 to triangle61_6,
            ' using only even second indexes. For each name they walk every control in Panel1, so
            ' only even-numbered pieces can act as the anchor of a placement.
            For b = 2 To 6 Step 2
                ' Names are plain strings; for example a = 12 and b = 4 give triangle12_4. A name
                ' with no matching control simply finds nothing in the inner loop.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled piece counts as placed, because this handler sets Enabled =
                        ' False on a snap and back to True when it undoes one. Pieces whose Top is
                        ' not above socle1.Top minus one piece height are never used as anchors.
                        If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter prefix triangle, so
                            ' triangle12_4 gives couleur1 = coul12_4d; the length argument 12 only
                            ' caps the slice. couleur1 is set before couleur_triangle is called,
                            ' and couleur is tested after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'on balaye le triangle droit
                            couleur_triangle()
                            ' The drop is accepted when the piece lies within 10 pixels, in both
                            ' directions, of the slot 30 pixels to the right of the anchor.
                            ' Example: an anchor at Left 100, Top 200 and a release at Left 135,
                            ' Top 195 give 135 - 130 = 5 and 195 - 200 = -5. The piece therefore
                            ' snaps to Left 130, Top 200.
                            If triangle6_5.Top - ctrl.Top <= 10 And triangle6_5.Top - ctrl.Top >= -10 And triangle6_5.Left - (ctrl.Left + 30) <= 10 And triangle6_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' The accepted colour sets are 3 or 4 here, 1 or 4 for left faces
                                ' and 2 or 4 for top faces. Code 4 is in every set, so a face with
                                ' code 4 joins any side.
                                If couleur = 3 Or couleur = 4 Then 'le triangle passe juste a gauche



                                    ' chiffre is built the same way as couleur1. chiffred is read
                                    ' back after chiffrage and gives the anchor number that faces
                                    ' this piece, which is used in row one of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    triangle6_5.Top = ctrl.Top
                                    triangle6_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed under the same
                                    ' Enabled test this handler applies to other pieces. Later
                                    ' rejections set it back to True.
                                    triangle6_5.Enabled = False
                                    ' The scan does not stop after a snap. Later anchors are
                                    ' tested against the new, snapped position, and a colour
                                    ' mismatch on any of them still rejects the drop.
                                    trg1 = 1

                                Else
                                    ' On a colour mismatch the piece returns to the spot of
                                    ' triangle6_2 and the handler ends. No form opens and the
                                    ' counter is left unchanged.
                                    triangle6_5.Top = triangle6_2.Top
                                    triangle6_5.Left = triangle6_2.Left
                                    Exit Sub


                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' Second scan, run only after a snap. It looks for a placed piece exactly 30 pixels
        ' further right at the same Top, with no tolerance, and checks that piece's left face for
        ' colour 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'on balaye le triangle gauche
                                couleur_triangle()
                                If triangle6_5.Left + 30 = ctrl2.Left And triangle6_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds row two of the form (chiffre3 and
                                        ' chiffre4), and trd1 = 1 allows that row to be filled.
                                        chiffre3g = chiffreg


                                        trd1 = 1

                                    Else
                                        ' A mismatch here undoes the snap: the piece goes back to
                                        ' the spot of triangle6_2, and Enabled returns to True so
                                        ' the Enabled tests no longer treat it as placed.
                                        triangle6_5.Top = triangle6_2.Top
                                        triangle6_5.Left = triangle6_2.Left
                                        triangle6_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third scan: a placed piece whose Top is exactly 53 pixels lower at the same Left. Its
        ' top face (h) must show colour 2 or 4, and its number goes to chiffre4h for row three.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" 'on balaye le triangle superieur
                                couleur_triangle()
                                If triangle6_5.Top + 53 = ctrl3.Top And triangle6_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh


                                        trh1 = 1


                                    Else
                                        triangle6_5.Top = triangle6_2.Top
                                        triangle6_5.Left = triangle6_2.Left
                                        triangle6_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check, run whether or not a snap happened. If any disabled odd-numbered piece
        ' (second index 1, 3 or 5) sits at exactly the same Top and Left, the drop is undone. The
        ' name test is needed because triangle6_5 is odd-numbered, may now be disabled, and would
        ' otherwise match itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            If triangle6_5.Top = ctrl4.Top And triangle6_5.Left = ctrl4.Left And ctrl4.Name <> "triangle6_5" Then
                                triangle6_5.Enabled = True
                                triangle6_5.Top = triangle6_2.Top
                                triangle6_5.Left = triangle6_2.Left
                                triangle6_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only a snap in the first placement opens this form. y4 is a new calculseul each time,
        ' and it is shown before its labels are filled.
        If trg1 = 1 Then

            Dim y4 As New calculseul
            y4.Show()

            ' Row one pairs the anchor's right-face number chiffre2d with chiffre1g. For operation
            ' 1 (plus) the anchor's number stays first. For 2 (minus) and 4 (divide) the larger
            ' number goes first, so chiffre2d = 3 against chiffre1g = 8 shows 8 - 3. If operation
            ' is outside 1 to 4, the row is left as the form created it.
            If operation = 1 Then

                y4.chiffre1.Text = chiffre2d

                y4.chiffre2.Text = chiffre1g
                y4.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    y4.chiffre1.Text = chiffre2d
                    y4.chiffre2.Text = chiffre1g
                Else

                    y4.chiffre1.Text = chiffre1g
                    y4.chiffre2.Text = chiffre2d
                End If
                y4.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Int(2 * Rnd() + 1) gives 1 or 2. Rnd lies in [0, 1), so 2 * Rnd + 1 lies in [1,
                ' 3). For example, Rnd = 0.7 gives Int(2.4) = 2, which puts this piece's number
                ' first. Randomize reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    y4.chiffre1.Text = chiffre2d
                    y4.chiffre2.Text = chiffre1g
                Else

                    y4.chiffre1.Text = chiffre1g
                    y4.chiffre2.Text = chiffre2d
                End If
                y4.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    y4.chiffre1.Text = chiffre2d
                    y4.chiffre2.Text = chiffre1g
                Else

                    y4.chiffre1.Text = chiffre1g
                    y4.chiffre2.Text = chiffre2d
                End If
                y4.signe1.Text = ":"
            End If
            ' Rows two and three are filled only when their scans matched. Otherwise the blanking
            ' further down replaces them with slashes.
            If trd1 = 1 Then
                '/////////////////////--RESULTAT DES DIZAINES//////////////////////////////
                If operation = 1 Then

                    y4.chiffre3.Text = chiffre3g
                    y4.chiffre4.Text = chiffre1d
                    y4.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        y4.chiffre3.Text = chiffre3g
                        y4.chiffre4.Text = chiffre1d
                    Else

                        y4.chiffre3.Text = chiffre1d
                        y4.chiffre4.Text = chiffre3g
                    End If
                    y4.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row makes its own random draw, so in a multiplication the order can
                    ' differ from row to row.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        y4.chiffre3.Text = chiffre3g
                        y4.chiffre4.Text = chiffre1d
                    Else

                        y4.chiffre3.Text = chiffre1d
                        y4.chiffre4.Text = chiffre3g
                    End If

                    '/////////////////prendre une proposition au hasard entre les deux!!!!!!!!!!!!!!!!!!!!!!!!!!
                    y4.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        y4.chiffre3.Text = chiffre3g
                        y4.chiffre4.Text = chiffre1d
                    Else

                        y4.chiffre3.Text = chiffre1d
                        y4.chiffre4.Text = chiffre3g
                    End If
                    y4.signe2.Text = ":"
                End If
            End If
            If trh1 = 1 Then
                '/////////////////////--RESULTAT DES CENTAINES//////////////////////////////
                If operation = 1 Then
                    ' Row three pairs the lower piece's top-face number chiffre4h with chiffre1b,
                    ' using the same ordering rules as the other rows.
                    y4.chiffre5.Text = chiffre4h
                    y4.chiffre6.Text = chiffre1b
                    y4.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        y4.chiffre5.Text = chiffre4h
                        y4.chiffre6.Text = chiffre1b
                    Else

                        y4.chiffre5.Text = chiffre1b
                        y4.chiffre6.Text = chiffre4h
                    End If
                    y4.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        y4.chiffre5.Text = chiffre4h
                        y4.chiffre6.Text = chiffre1b
                    Else

                        y4.chiffre5.Text = chiffre1b
                        y4.chiffre6.Text = chiffre4h
                    End If

                    y4.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        y4.chiffre5.Text = chiffre4h
                        y4.chiffre6.Text = chiffre1b

                    Else

                        y4.chiffre5.Text = chiffre1b
                        y4.chiffre6.Text = chiffre4h

                    End If
                    y4.signe3.Text = ":"
                End If
            End If


            ' With no second neighbour, row two shows slashes, and its answer box resultat2 shows
            ' a slash and is disabled.
            If trd1 = 0 Then 'cela revient a dire que le mot fait 1 lettres 
                y4.chiffre3.Text = "/"
                y4.chiffre4.Text = "/"
                y4.resultat2.Text = "/"
                y4.resultat2.Enabled = False

            End If
            If trh1 = 0 Then 'cela revient a dire que le mot fait 2 lettres
                y4.chiffre5.Text = "/"
                y4.chiffre6.Text = "/"
                y4.resultat3.Text = "/"
                y4.resultat3.Enabled = False

            End If
            ' The total box is blanked only when both extra rows are missing, that is, when the
            ' form holds a single calculation.
            If trd1 = 0 And trh1 = 0 Then
                y4.total.Text = "/"
                y4.total.Enabled = False
            End If
            '/////////gerer ici le cas des chiffres multiples////////////////////////
            If chiffremultiple = 1 Then

                ' When chiffremultiple is 1, each filled row gets a multiplier label built from
                ' nombrechiffre; for example, nombrechiffre = 3 gives 3 x. Row one always gets
                ' labels, and rows two and three only when their flags are set.
                y4.m1.Text = nombrechiffre & " x"
                y4.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    y4.m3.Text = nombrechiffre & " x"
                    y4.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    y4.m5.Text = nombrechiffre & " x"
                    y4.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        '////////////////////////////////////////// cas 2 //////////////////////////////////////////////////


        If trg1 = 0 Then


            ' Second placement, tried only when the first did not snap. It uses the same anchor
            ' scan, but matches the piece against the slot 30 pixels to the left of the anchor and
            ' checks the anchor's left face for colour 1 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'on balaye le triangle gauche
                                couleur_triangle()
                                ' Example: an anchor at Left 100, Top 200 and a piece at Left 75,
                                ' Top 204 give 75 - 70 = 5 and 204 - 200 = 4. The piece therefore
                                ' snaps to Left 70, Top 200.
                                If triangle6_5.Top - ctrl.Top <= 10 And triangle6_5.Top - ctrl.Top >= -10 And triangle6_5.Left - (ctrl.Left - 30) <= 10 And triangle6_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle6_5.Top = ctrl.Top
                                        triangle6_5.Left = ctrl.Left - 30
                                        triangle6_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        triangle6_5.Top = triangle6_2.Top
                                        triangle6_5.Left = triangle6_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The neighbour scan continues leftwards: a placed piece exactly 30 pixels further
            ' left is checked on its right face for colour 3 or 4, and its number becomes
            ' chiffre3d for row two.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'on balaye le triangle droit
                                    couleur_triangle()
                                    If triangle6_5.Left - 30 = ctrl2.Left And triangle6_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred


                                            trd2 = 1

                                        Else
                                            triangle6_5.Top = triangle6_2.Top
                                            triangle6_5.Left = triangle6_2.Left
                                            triangle6_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same top-face scan as in the first placement: 53 pixels lower, colour 2 or 4. It
            ' writes chiffre4h and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" 'on balaye le triangle superieur
                                    couleur_triangle()
                                    If triangle6_5.Top + 53 = ctrl3.Top And triangle6_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh


                                            trh2 = 1


                                        Else
                                            triangle6_5.Top = triangle6_2.Top
                                            triangle6_5.Left = triangle6_2.Left
                                            triangle6_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as after the first placement. It also runs when this placement
            ' found no anchor, in which case the piece is still at its release position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle6_5.Top = ctrl4.Top And triangle6_5.Left = ctrl4.Left And ctrl4.Name <> "triangle6_5" Then
                                    triangle6_5.Enabled = True
                                    triangle6_5.Top = triangle6_2.Top
                                    triangle6_5.Left = triangle6_2.Left
                                    triangle6_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then

                Dim y5 As New calculseul
                ' y5 is separate from y4. At most one of the three forms opens per release,
                ' because each placement runs only when the earlier ones did not snap.
                y5.Show()

                If operation = 1 Then
                    ' Row one here pairs the anchor's left-face number chiffre2g with chiffre1d,
                    ' the mirror of the first placement.
                    y5.chiffre1.Text = chiffre2g
                    y5.chiffre2.Text = chiffre1d
                    y5.signe1.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre2g > chiffre1d Then
                        y5.chiffre1.Text = chiffre2g
                        y5.chiffre2.Text = chiffre1d
                    Else
                        y5.chiffre1.Text = chiffre1d
                        y5.chiffre2.Text = chiffre2g
                    End If

                    y5.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        y5.chiffre1.Text = chiffre2g
                        y5.chiffre2.Text = chiffre1d
                    Else

                        y5.chiffre1.Text = chiffre1d
                        y5.chiffre2.Text = chiffre2g
                    End If
                    y5.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' For division the larger number is also put first; for example, 2 and 8 are
                    ' shown as 8 : 2.
                    If chiffre2g > chiffre1d Then
                        y5.chiffre1.Text = chiffre2g
                        y5.chiffre2.Text = chiffre1d
                    Else

                        y5.chiffre1.Text = chiffre1d
                        y5.chiffre2.Text = chiffre2g
                    End If
                    y5.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    '/////////////////////--RESULTAT DES DIZAINES//////////////////////////////
                    If operation = 1 Then
                        ' Row two pairs chiffre3d, from the piece found 30 pixels further left,
                        ' with chiffre1g.
                        y5.chiffre3.Text = chiffre3d
                        y5.chiffre4.Text = chiffre1g

                        y5.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            y5.chiffre3.Text = chiffre3d
                            y5.chiffre4.Text = chiffre1g
                        Else

                            y5.chiffre3.Text = chiffre1g
                            y5.chiffre4.Text = chiffre3d
                        End If
                        y5.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            y5.chiffre3.Text = chiffre3d
                            y5.chiffre4.Text = chiffre1g
                        Else

                            y5.chiffre3.Text = chiffre1g
                            y5.chiffre4.Text = chiffre3d
                        End If

                        y5.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            y5.chiffre3.Text = chiffre3d
                            y5.chiffre4.Text = chiffre1g
                        Else

                            y5.chiffre3.Text = chiffre1g
                            y5.chiffre4.Text = chiffre3d
                        End If
                        y5.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    '/////////////////////--RESULTAT DES CENTAINES//////////////////////////////
                    If operation = 1 Then
                        y5.chiffre5.Text = chiffre4h
                        y5.chiffre6.Text = chiffre1b
                        y5.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            y5.chiffre5.Text = chiffre4h
                            y5.chiffre6.Text = chiffre1b
                        Else

                            y5.chiffre5.Text = chiffre1b
                            y5.chiffre6.Text = chiffre4h
                        End If
                        y5.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            y5.chiffre5.Text = chiffre4h
                            y5.chiffre6.Text = chiffre1b
                        Else

                            y5.chiffre5.Text = chiffre1b
                            y5.chiffre6.Text = chiffre4h
                        End If

                        y5.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            y5.chiffre5.Text = chiffre4h
                            y5.chiffre6.Text = chiffre1b

                        Else

                            y5.chiffre5.Text = chiffre1b
                            y5.chiffre6.Text = chiffre4h

                        End If
                        y5.signe3.Text = ":"
                    End If
                End If


                ' Same blanking as for y4: a missing row shows slashes and its answer box is
                ' disabled.
                If trd2 = 0 Then 'cela revient a dire que le mot fait 1 lettre
                    y5.chiffre3.Text = "/"
                    y5.chiffre4.Text = "/"
                    y5.resultat2.Text = "/"
                    y5.resultat2.Enabled = False

                End If
                If trh2 = 0 Then 'cela revient a dire que le mot fait 2 lettres
                    y5.chiffre5.Text = "/"
                    y5.chiffre6.Text = "/"
                    y5.resultat3.Text = "/"
                    y5.resultat3.Enabled = False

                End If
                ' The total is blanked only when neither extra row matched.
                If trd2 = 0 And trh2 = 0 Then
                    y5.total.Text = "/"
                    y5.total.Enabled = False
                End If
                '/////////gerer ici le cas des chiffres multiples////////////////////////
                If chiffremultiple = 1 Then

                    y5.m1.Text = nombrechiffre & " x"
                    y5.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        y5.m3.Text = nombrechiffre & " x"
                        y5.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        y5.m5.Text = nombrechiffre & " x"
                        y5.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Third placement, tried only when neither side join snapped. The anchor must sit one row
        ' below the piece, and its top face must show colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            '///////////////////////triangle placé///////////////////////////////////////////////////
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" 'on balaye le triangle du haut
                                couleur_triangle()
                                ' Example: an anchor at Top 300, Left 100 and a piece at Top 250,
                                ' Left 104 give 250 - 300 + 53 = 3 and 104 - 100 = 4, both within
                                ' 10. The piece therefore snaps to Top 247, Left 100.
                                If triangle6_5.Top - ctrl.Top + 53 <= 10 And triangle6_5.Top - ctrl.Top + 53 >= -10 And triangle6_5.Left - ctrl.Left <= 10 And triangle6_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' Top - 53 puts the piece one row above the anchor, the
                                        ' same 53-pixel step the other placements use in their
                                        ' top-face scans.
                                        triangle6_5.Top = ctrl.Top - 53
                                        triangle6_5.Left = ctrl.Left

                                        triangle6_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle6_5.Top = triangle6_2.Top
                                        triangle6_5.Left = triangle6_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After this join, both side scans set trd3. A piece 30 pixels to the left is checked
            ' on its right face for colour 3 or 4, and a piece 30 pixels to the right is checked
            ' on its left face for colour 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'on balaye le triangle droit
                                    couleur_triangle()
                                    If triangle6_5.Left - 30 = ctrl2.Left And triangle6_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred


                                            trd3 = 1

                                        Else
                                            ' A rejection here undoes the snap and restores
                                            ' Enabled, like the rejections in the other
                                            ' placements.
                                            triangle6_5.Top = triangle6_2.Top
                                            triangle6_5.Left = triangle6_2.Left
                                            triangle6_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" 'on balaye le triangle gauche
                                    couleur_triangle()
                                    If triangle6_5.Left + 30 = ctrl3.Left And triangle6_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg


                                            trd3 = 1


                                        Else
                                            triangle6_5.Top = triangle6_2.Top
                                            triangle6_5.Left = triangle6_2.Left
                                            triangle6_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check against odd-numbered placed pieces, excluding triangle6_5 itself.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle6_5.Top = ctrl4.Top And triangle6_5.Left = ctrl4.Left And ctrl4.Name <> "triangle6_5" Then
                                    triangle6_5.Enabled = True
                                    triangle6_5.Top = triangle6_2.Top
                                    triangle6_5.Left = triangle6_2.Left
                                    triangle6_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then

                Dim y6 As New calculseul
                y6.Show()

                If operation = 1 Then

                    ' Row one pairs the anchor's top-face number chiffre2h with chiffre1b.
                    y6.chiffre1.Text = chiffre2h

                    y6.chiffre2.Text = chiffre1b
                    y6.signe1.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre2h > chiffre1b Then
                        y6.chiffre1.Text = chiffre2h
                        y6.chiffre2.Text = chiffre1b
                    Else
                        y6.chiffre1.Text = chiffre1b
                        y6.chiffre2.Text = chiffre2h
                    End If
                    y6.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        y6.chiffre1.Text = chiffre2h
                        y6.chiffre2.Text = chiffre1b
                    Else

                        y6.chiffre1.Text = chiffre1b
                        y6.chiffre2.Text = chiffre2h
                    End If
                    y6.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        y6.chiffre1.Text = chiffre2h
                        y6.chiffre2.Text = chiffre1b
                    Else

                        y6.chiffre1.Text = chiffre1b
                        y6.chiffre2.Text = chiffre2h
                    End If
                    y6.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    '/////////////////////--RESULTAT DES DIZAINES//////////////////////////////
                    If operation = 1 Then

                        ' Row two pairs chiffre3d with chiffre1g, under the same ordering and
                        ' random rules as row one.
                        y6.chiffre3.Text = chiffre3d
                        y6.chiffre4.Text = chiffre1g
                        y6.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            y6.chiffre3.Text = chiffre3d
                            y6.chiffre4.Text = chiffre1g
                        Else

                            y6.chiffre3.Text = chiffre1g
                            y6.chiffre4.Text = chiffre3d
                        End If
                        y6.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            y6.chiffre3.Text = chiffre3d
                            y6.chiffre4.Text = chiffre1g
                        Else

                            y6.chiffre3.Text = chiffre1g
                            y6.chiffre4.Text = chiffre3d
                        End If
                        y6.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            y6.chiffre3.Text = chiffre3d
                            y6.chiffre4.Text = chiffre1g
                        Else

                            y6.chiffre3.Text = chiffre1g
                            y6.chiffre4.Text = chiffre3d
                        End If
                        y6.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    '/////////////////////--RESULTAT DES CENTAINES//////////////////////////////
                    If operation = 1 Then
                        y6.chiffre5.Text = chiffre4h
                        y6.chiffre6.Text = chiffre1b
                        y6.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            y6.chiffre5.Text = chiffre4h
                            y6.chiffre6.Text = chiffre1b
                        Else

                            y6.chiffre5.Text = chiffre1b
                            y6.chiffre6.Text = chiffre4h
                        End If
                        y6.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            y6.chiffre5.Text = chiffre4h
                            y6.chiffre6.Text = chiffre1b
                        Else

                            y6.chiffre5.Text = chiffre1b
                            y6.chiffre6.Text = chiffre4h
                        End If

                        y6.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            y6.chiffre5.Text = chiffre4h
                            y6.chiffre6.Text = chiffre1b

                        Else

                            y6.chiffre5.Text = chiffre1b
                            y6.chiffre6.Text = chiffre4h

                        End If
                        y6.signe3.Text = ":"
                    End If
                End If


                ' Row two shows slashes and its answer box is disabled when neither side scan
                ' matched.
                If trd3 = 0 Then 'cela revient a dire que le mot fait 1 lettres
                    y6.chiffre3.Text = "/"
                    y6.chiffre4.Text = "/"
                    y6.resultat2.Text = "/"
                    y6.resultat2.Enabled = False

                End If
                If trh3 = 0 Then 'cela revient a dire que le mot fait 2 lettres
                    y6.chiffre5.Text = "/"
                    y6.chiffre6.Text = "/"
                    y6.resultat3.Text = "/"
                    y6.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    y6.total.Text = "/"
                    y6.total.Enabled = False
                End If
                '/////////gerer ici le cas des chiffres multiples////////////////////////
                If chiffremultiple = 1 Then

                    ' Multiplier labels follow the same rule as for y4 and y5.
                    y6.m1.Text = nombrechiffre & " x"
                    y6.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        y6.m3.Text = nombrechiffre & " x"
                        y6.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        y6.m5.Text = nombrechiffre & " x"
                        y6.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If


        '/////////////////////////////////////traitement du compteur/////////////////////////////////
        'est seulement quand un triangle est place que j'incremente
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' When nothing snapped, the piece goes back to the spot of triangle6_2. Enabled is not
            ' touched, because no snap in this pass has disabled it.
            triangle6_5.Top = triangle6_2.Top
            triangle6_5.Left = triangle6_2.Left


        End If

        ' Each accepted placement adds one to compteurtriangle, and compteur shows the new value;
        ' for example, a display of 2 becomes 3. Rejected drops have already left through Exit Sub
        ' and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle



        End If


    End Sub

End Class
