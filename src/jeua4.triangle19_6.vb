' Handles the mouse release on the piece triangle19_6 of the jeua4 form. A right click swaps it
' for triangle19_1. Any other release tries to attach it to a piece already placed (disabled) in
' Panel1, testing three positions in order: right of a placed piece, then left of one, then under
' one. A match snaps the piece in place; a wrong colour or an occupied slot sends it back to
' triangle19_1's position. After an attachment it looks for more neighbours, gathers their digits
' through chiffrage and opens a calculseul form with the equations for the chosen operation. All
' steps share class-level state: the tr* flags, couleur1 and couleur around couleur_triangle,
' chiffre and the chiffre* digits around chiffrage, and the operation, chiffremultiple and
' nombrechiffre settings.
Imports AxTransPicture

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

   ''' <summary>
   ''' Every rejection moves the piece to triangle19_1's position and returns before the end of the
   ''' method, so compteurtriangle rises only when a placement passes all checks. Lookups go by
   ''' control name, not by reference, so renaming a piece in the designer silently removes it from
   ''' every scan.
   ''' </summary>
   Private Sub triangle19_6_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle19_6.MouseUpEvent
        ' The right button swaps this piece for triangle19_1: this one is hidden, the other is
        ' shown and brought to the front so no other control covers it. The handler returns here, so
        ' the placement checks below do not run on this release.
        If e.button = 2 Then
            triangle19_6.Visible = False
            triangle19_1.Visible = True
            triangle19_1.BringToFront()
            Return
        End If
        If e.button = 1 Then
            ' The left button ends the drag by clearing _mouseDown. The checks below run for any
            ' button but the right one.
            _mouseDown = False
        End If

        ' These nine flags are not local to the handler, so they are cleared on every release; the
        ' branches below read each one as 0 or 1, and a value left from an earlier drop would open
        ' a form line for a neighbour that is not there. The g flags record which attachment was
        ' made (right, left, below). The d and h flags record the extra neighbours found after it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        'Comparaison avec les triangles portant le chiffre 9 gauche ou 2 droite
        chiffre1g = 9
        ' With chiffre1g just above, these are the digits this piece brings to each equation.
        ' chiffre1g is paired with a neighbour's right-side digit, chiffre1d with a left-side
        ' digit, and chiffre1h with the digit of the piece above or below.
        chiffre1d = 2
        chiffre1h = 2

        ' Nous allons commencer à lister les triangles
        ' Comme ils sont nombreux, nous allons utiliser une boucle pour gagner du temps
        ' Pour savoir s'il y a un triangle a droite de couleur 4

        For a = 1 To 61 Step 1
            ' Il faut faire subire cette premiere boucle à en moyenne 61 autres boucles mais pas tout à fait
            ' Il y a 4 boucles du type de la  premiere qui ont 60 autres boucles, une ayant 29 et une autre 21
            ' Nous aurons donc sur les 61 boucles premieres : 4X60+29+21= 300 autres boucles au total

            For b = 1 To 5 Step 2
                ' Builds a candidate name; for example a = 7, b = 3 gives "triangle7_3". Only the
                ' odd suffixes 1, 3 and 5 are visited, so the 61 × 3 = 183 names never include
                ' this piece's own name, triangle19_6.
                triangle = "triangle" + a.ToString() + "_" + b.ToString()

                ' The whole Panel1 collection is scanned once per generated name, so one pass
                ' makes 183 full scans. A name with no matching control is simply skipped.
                For Each ctrl In Panel1.Controls
                    ' Les triangles possibles ont soit un 9 soit un 2 a gauche, il nous faut donc trouver
                    ' Les triangles jaunes et verts ( rose ne peut etre combiné au trianle orange)

                    If ctrl.Name = triangle Then
                        ' Il y a 60+61=121 triangles dans la Forme. La bande étant en bas et le socle crée une surface opaque avec la bande, 
                        ' nous constatons que les triangles encore présents doivent avoir un Top inferieur à celui du socle moins la Hauteur d'un triangle


                        If ctrl.Enabled = False And triangle19_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Only disabled controls are tested, the same state this handler gives
                            ' triangle19_6 when it snaps. The height test is on the dragged piece,
                            ' not on ctrl: with socle1.Top = 500 and a triangle height of 50, only
                            ' a drop whose Top is below 450 can attach. Mid(triangle, 9, 12) drops
                            ' the eight letters of "triangle", so "triangle7_3" gives the key
                            ' "coul7_3d".
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur1 is set first and couleur is tested afterwards, so this call
                            ' must stay between the two.
                            couleur_triangle()
                            ' Snap zone: the drop counts when the piece is within 10 pixels, on
                            ' both axes, of the slot 30 pixels right of ctrl. Example: ctrl at
                            ' Left 100, Top 200; a drop at Left 136, Top 193 gives 136 − 130 = 6
                            ' and 193 − 200 = −7, both inside ±10, so the piece is attached. The
                            ' scan continues after a match, so another placed piece near the new
                            ' position is tested too.
                            If (triangle19_6.Top - ctrl.Top) <= 10 And (triangle19_6.Top - ctrl.Top) >= -10 And (triangle19_6.Left - (ctrl.Left + 30)) <= 10 And (triangle19_6.Left - (ctrl.Left + 30)) >= -10 Then
                                ' Il faut absolument savoir si nous utilisons ce triangle en couleur 2 ou couleur 4. Nous avons donc besoin de verifier les couleurs des triangles à gauche

                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre gets the same key as couleur1. After chiffrage the
                                    ' result is read from chiffred, so the neighbour's right-side
                                    ' digit becomes chiffre2d, the first operand of the first
                                    ' equation.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The exact slot coordinates are copied here. The follow-up
                                    ' scans compare with = and no tolerance, so they find
                                    ' neighbours only if the snap is exact.
                                    triangle19_6.Top = ctrl.Top
                                    triangle19_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same state the
                                    ' scans look for in other pieces.
                                    triangle19_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A neighbour whose right-side colour is neither 2 nor 4
                                    ' rejects the drop. The piece goes back to triangle19_1's
                                    ' position and the handler stops, so no form opens and the
                                    ' counter does not change.
                                    triangle19_6.Top = triangle19_1.Top
                                    triangle19_6.Left = triangle19_1.Left
                                    Return
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        '*******************************************************************************************************************************************************

        ' Calculs a droite de couleur 1

        If trg1 = 1 Then

            ' Runs only after a right-side attachment, because it relies on the snapped
            ' coordinates. It looks for a placed piece directly to the right of this one.
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" + c.ToString() + "_" + d.ToString()

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Les triangles possibles ont soit un 2 ou un 4 a droite
                            If ctrl2.Enabled = False Then

                                ' Suffix g reads that piece's left-side colour, the side that
                                ' touches this piece's right side.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                ' ctrl2 must sit exactly 30 pixels further right on the same Top.
                                ' Example: with this piece snapped at Left 130, Top 200, a piece
                                ' at Left 160, Top 200 is the right neighbour, while one at Left
                                ' 161 is ignored.
                                If (triangle19_6.Left + 30) = ctrl2.Left And triangle19_6.Top = ctrl2.Top Then

                                    ' Every accepted colour pair in this handler contains 4 (2 or
                                    ' 4, 1 or 4, 3 or 4).
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffreg, read after chiffrage, becomes chiffre3g; the
                                        ' second equation pairs it with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A wrong colour undoes the whole attachment. Besides
                                        ' moving the piece home, Enabled is set back to True
                                        ' because the first pass had disabled the piece. The
                                        ' return comes before any form is created.
                                        triangle19_6.Top = triangle19_1.Top
                                        triangle19_6.Left = triangle19_1.Left
                                        triangle19_6.Enabled = True
                                        Return
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Calculs a droite de couleur 3

        If trg1 = 1 Then

            ' The same pattern is used for the piece above: it must sit exactly 53 pixels higher
            ' at the same Left. For example, when this piece has Top 200, the piece above has Top
            ' 147.
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" + f.ToString() + "_" + g.ToString()

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            ' Les triangles possibles ont soit un 5 ou un 6 a droite
                            If ctrl3.Enabled = False Then

                                ' Suffix b is the key read for that upper piece. Only 3 or 4 is
                                ' accepted, and its digit goes to chiffre4b for the third
                                ' equation, paired with chiffre1h.
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If (triangle19_6.Top - 53) = ctrl3.Top And triangle19_6.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle19_6.Top = triangle19_1.Top
                                        triangle19_6.Left = triangle19_1.Left
                                        triangle19_6.Enabled = True
                                        Return
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' On agit en fonction de l'opération choisie par le professeur , il faut pouvoir comparer les chiffres

        For h = 1 To 61 Step 1
            ' Occupancy check over the even suffixes 2, 4 and 6. That set includes this piece's
            ' own name, hence the Name <> "triangle19_6" test. Another placed piece at exactly
            ' this Top and Left means the slot is taken. The loop runs whether or not an
            ' attachment was made, so an exact drop onto a taken slot is rejected even without a
            ' neighbour.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString() + "_" + i.ToString()

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' On a hit the piece is re-enabled and sent home before the return,
                            ' which undoes any snap made earlier in this call.
                            If triangle19_6.Top = ctrl4.Top And triangle19_6.Left = ctrl4.Left And ctrl4.Name <> "triangle19_6" Then
                                triangle19_6.Enabled = True
                                triangle19_6.Top = triangle19_1.Top
                                triangle19_6.Left = triangle19_1.Left
                                triangle19_6.Enabled = True
                                Return
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only a right-side attachment opens this form. The form is shown before its boxes are
        ' filled, and it is reached through its public controls chiffre1..6, signe1..3, resultat2,
        ' resultat3, total and m1..m6.
        If trg1 = 1 Then
            ' le triangle choisi doit avoir une couleur rose ,jaune ou verte, le chiffre 9 ou le 2 a gauche
            Dim calculrose As New calculseul

            calculrose.Show()

            ' operation sets the sign and order of each pair. With 1 the neighbour digit comes
            ' first and + is shown. With 2 and 4, whichever value compares greater comes first, so
            ' 4 and 9 become 9 - 4 or 9 : 4. With 3 the order is random.
            If operation = 1 Then
                calculrose.chiffre1.Text = chiffre2d
                calculrose.chiffre2.Text = chiffre1g
                calculrose.signe1.Text = ("+")
            ElseIf operation = 2 Then
                ' Putting the greater value first keeps a subtraction from going below zero and
                ' puts the dividend before the divisor.
                If chiffre2d > chiffre1g Then
                    calculrose.chiffre1.Text = chiffre2d
                    calculrose.chiffre2.Text = chiffre1g
                Else
                    calculrose.chiffre1.Text = chiffre1g
                    calculrose.chiffre2.Text = chiffre2d
                End If
                calculrose.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. Example: Rnd = 0.7 gives 2.4, Int gives 2, and 9 is shown first. Randomize
                ' is called just before so the sequence is reseeded.
                mul = Int((2) * Rnd() + 1)
                If mul = 1 Then
                    calculrose.chiffre1.Text = chiffre2d
                    calculrose.chiffre2.Text = chiffre1g
                Else
                    calculrose.chiffre1.Text = chiffre1g
                    calculrose.chiffre2.Text = chiffre2d
                End If

                calculrose.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculrose.chiffre1.Text = chiffre2d
                    calculrose.chiffre2.Text = chiffre1g
                Else
                    calculrose.chiffre1.Text = chiffre1g
                    calculrose.chiffre2.Text = chiffre2d
                End If

                calculrose.signe1.Text = ":"
            End If

            ' The second line is filled only when a right neighbour was found. It pairs that
            ' neighbour's left digit chiffre3g with this piece's right digit chiffre1d, using the
            ' same order rules as the first line.
            If trd1 = 1 Then
                'test des différentes opérations,si trd1=1 ,trh1=1,trd2=0,trh2=0,etc.....
                If operation = 1 Then
                    calculrose.chiffre3.Text = chiffre3g
                    calculrose.chiffre4.Text = chiffre1d
                    calculrose.signe2.Text = ("+")
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculrose.chiffre3.Text = chiffre3g
                        calculrose.chiffre4.Text = chiffre1d
                    Else
                        calculrose.chiffre3.Text = chiffre1d
                        calculrose.chiffre4.Text = chiffre3g
                    End If
                    calculrose.signe2.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calculrose.chiffre3.Text = chiffre3g
                        calculrose.chiffre4.Text = chiffre1d
                    Else
                        calculrose.chiffre3.Text = chiffre1d
                        calculrose.chiffre4.Text = chiffre3g
                    End If
                    calculrose.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculrose.chiffre3.Text = chiffre3g
                        calculrose.chiffre4.Text = chiffre1d
                    Else
                        calculrose.chiffre3.Text = chiffre1d
                        calculrose.chiffre4.Text = chiffre3g
                    End If
                    calculrose.signe2.Text = (":")
                End If
            End If
            ' The third line uses the piece above, pairing its digit chiffre4b with chiffre1h.
            If trh1 = 1 Then
                'test des différentes opérations,si trd1=1 ,trh1=1,trd2=0,trh2=0,etc.....

                If operation = 1 Then
                    calculrose.chiffre5.Text = chiffre4b
                    calculrose.chiffre6.Text = chiffre1h
                    calculrose.signe3.Text = ("+")
                ElseIf operation = 2 Then
                    'operation de la soustraction
                    If chiffre4b > chiffre1h Then
                        calculrose.chiffre5.Text = chiffre4b
                        calculrose.chiffre6.Text = chiffre1h
                    Else
                        calculrose.chiffre5.Text = chiffre1h
                        calculrose.chiffre6.Text = chiffre4b
                    End If
                    calculrose.signe3.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calculrose.chiffre5.Text = chiffre4b
                        calculrose.chiffre6.Text = chiffre1h
                    Else
                        calculrose.chiffre5.Text = chiffre1h
                        calculrose.chiffre6.Text = chiffre4b
                    End If
                    calculrose.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculrose.chiffre5.Text = chiffre4b
                        calculrose.chiffre6.Text = chiffre1h
                    Else
                        calculrose.chiffre5.Text = chiffre1h
                        calculrose.chiffre6.Text = chiffre4b
                    End If
                    calculrose.signe3.Text = (":")
                End If
            End If

            ' A line with no neighbour shows "/" and its answer box is disabled, so only the
            ' equations that exist can be answered.
            If trd1 = 0 Then
                calculrose.chiffre3.Text = "/"
                calculrose.chiffre4.Text = "/"
                calculrose.resultat2.Text = "/"
                calculrose.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculrose.chiffre5.Text = "/"
                calculrose.chiffre6.Text = "/"
                calculrose.resultat3.Text = "/"
                calculrose.resultat3.Enabled = False
            End If

            ' With neither extra neighbour only the first equation remains, so the total box is
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculrose.total.Text = "/"
                calculrose.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each shown operand gets a prefix label built from
            ' nombrechiffre; for example nombrechiffre = 3 gives "3 x". m1 and m2 belong to the
            ' first line, m3 and m4 to the second, and m5 and m6 to the third, following the same
            ' flags that filled those lines.
            If chiffremultiple = 1 Then
                'les cases doivent contenir les differents calculs du jeu
                ' TrD1 et trh1 sont des variables qui ont une valeur 0 ou 1,
                'elles interviennent pour savoir si le triangle existe à droite ou en haut
                calculrose.m1.Text = nombrechiffre.ToString & " x"
                calculrose.m2.Text = nombrechiffre.ToString & " x"

                If trd1 = 1 Then
                    calculrose.m3.Text = nombrechiffre.ToString & " x"
                    calculrose.m4.Text = nombrechiffre.ToString & " x"
                End If

                If trh1 = 1 Then
                    calculrose.m5.Text = nombrechiffre.ToString & " x"
                    calculrose.m6.Text = nombrechiffre.ToString & " x"
                End If
            End If

        End If


        '************************************************************************************************************************
        '*************************************************************************************************************************
        '*************************************************************************************************************************

        ' Nous allons commencer à lister les triangles gauche
        '  En partant du postulat que le triangle19_6 a au moins un voisin direct
        ' Nous allons controler que le triangle a gauche a une couleur,, et si c'est le cas, nous allons pouvoir faire un test pour savoir si nous pouvons nous en servir
        ' Dans l'affirmative , nous allons controler ce triangle s'il a un triangle en dessous ou au dessus et reporter les couleurs desdits triangles

        ' Chiffres composés a droite et a gauche

        ' ************************************************************************************************************************************************************

        If trg1 = 0 Then
            ' The left-side attachment is tried only when no right-side attachment was made. It
            ' mirrors the first pass, but the target slot is 30 pixels left of the placed piece
            ' and the key uses that piece's left side.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString() + "_" + b.ToString()

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            ' Il y a 60+61=121 triangles dans la Forme. La bande étant en bas et le socle crée une surface opaque avec la bande, 
                            ' nous constatons que les triangles encore présents doivent avoir un Top inferieur à celui du socle moins la Hauteur d'un triangle

                            If ctrl.Enabled = False And triangle19_6.Top < socle1.Top - triangle1_1.Height Then
                                ' Suffix g reads the placed piece's left side, the side this piece
                                ' touches when it sits to its left.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()


                                ' Example: ctrl at Left 100, Top 200; a drop at Left 75, Top 204
                                ' gives 75 − 70 = 5 and 4, both within ±10, so the piece snaps to
                                ' Left 70, Top 200.
                                If (triangle19_6.Top - ctrl.Top) <= 10 And (triangle19_6.Top - ctrl.Top) >= -10 And (triangle19_6.Left - (ctrl.Left - 30)) <= 10 And (triangle19_6.Left - (ctrl.Left - 30)) >= -10 Then
                                    ' Colour 1 or 4 is accepted. Its digit becomes chiffre2g, and
                                    ' gauche is set to 1 along with trg2.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle19_6.Top = ctrl.Top
                                        triangle19_6.Left = ctrl.Left - 30
                                        triangle19_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' A rejection here sends the piece home and stops the
                                        ' handler. Enabled is not touched because this branch
                                        ' never disabled the piece.
                                        triangle19_6.Top = triangle19_1.Top
                                        triangle19_6.Left = triangle19_1.Left
                                        Return
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next

            ' ************************************************************************************************************************************************************
            '*************************************************************************************************************************************************************

            ' Calculs a droite de couleur 2

            If trg2 = 1 Then
                ' After a left attachment, this looks for a placed piece exactly 30 pixels further
                ' left on the same Top. Its right-side colour (suffix d) must be 2 or 4, and its
                ' digit becomes chiffre3d.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString() + "_" + d.ToString()

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                ' Les triangles possibles ont soit un 2 ou un 4 a droite

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' The exact equality works only because the piece was just
                                    ' snapped to ctrl.Left − 30. Example: snapped at Left 70, the
                                    ' neighbour must be at Left 40.
                                    If (triangle19_6.Left - 30) = ctrl2.Left And triangle19_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle19_6.Top = triangle19_1.Top
                                            triangle19_6.Left = triangle19_1.Left
                                            triangle19_6.Enabled = True
                                            Return
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '**********************************************************************************************************************************************************

            ' Calculs a droite de couleur 3

            If trg2 = 1 Then
                ' The piece above is handled as after a right attachment: exactly 53 pixels
                ' higher, colour 3 or 4, digit into chiffre4b, and trh2 set to 1.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString() + "_" + g.ToString()

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                ' Les triangles possibles ont soit un 5 ou un 6 a droite

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"

                                    couleur_triangle()
                                    If (triangle19_6.Top - 53) = ctrl3.Top And triangle19_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle19_6.Top = triangle19_1.Top
                                            triangle19_6.Left = triangle19_1.Left
                                            triangle19_6.Enabled = True
                                            Return
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' *************************************************************************************************************************************************

            For h = 1 To 61 Step 1
                ' The occupancy check is repeated because the left-side pass may have moved the
                ' piece to a new slot since the first check.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString() + "_" + i.ToString()

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle19_6.Top = ctrl4.Top And triangle19_6.Left = ctrl4.Left And ctrl4.Name <> "triangle19_6" Then
                                    triangle19_6.Enabled = True
                                    triangle19_6.Top = triangle19_1.Top
                                    triangle19_6.Left = triangle19_1.Left
                                    triangle19_6.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for a left attachment. The first line pairs chiffre2g with chiffre1d, the
            ' second chiffre3d with chiffre1g, and the third chiffre4b with chiffre1h. Order and
            ' sign follow the same rules as the right-side form.
            If trg2 = 1 Then
                Dim calculcouleedefaultrouge As New calculseul

                calculcouleedefaultrouge.Show()

                '************************************Script de selection ********************************************************************************
                If operation = 1 Then
                    calculcouleedefaultrouge.chiffre1.Text = chiffre2g
                    calculcouleedefaultrouge.chiffre2.Text = chiffre1d
                    calculcouleedefaultrouge.signe1.Text = ("+")
                ElseIf operation = 2 Then
                    'operation de la soustraction
                    If chiffre2g > chiffre1d Then
                        calculcouleedefaultrouge.chiffre1.Text = chiffre2g
                        calculcouleedefaultrouge.chiffre2.Text = chiffre1d
                    Else
                        calculcouleedefaultrouge.chiffre1.Text = chiffre1d
                        calculcouleedefaultrouge.chiffre2.Text = chiffre2g
                    End If
                    calculcouleedefaultrouge.signe1.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    ' Same coin flip as above: Int(2 * Rnd() + 1) is 1 or 2 and decides which
                    ' operand is shown first for the multiplication.
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calculcouleedefaultrouge.chiffre1.Text = chiffre2g
                        calculcouleedefaultrouge.chiffre2.Text = chiffre1d
                    Else
                        calculcouleedefaultrouge.chiffre1.Text = chiffre1d
                        calculcouleedefaultrouge.chiffre2.Text = chiffre2g
                    End If
                    calculcouleedefaultrouge.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculcouleedefaultrouge.chiffre1.Text = chiffre2g
                        calculcouleedefaultrouge.chiffre2.Text = chiffre1d
                    Else
                        calculcouleedefaultrouge.chiffre1.Text = chiffre1d
                        calculcouleedefaultrouge.chiffre2.Text = chiffre2g
                    End If
                    calculcouleedefaultrouge.signe1.Text = (":")
                End If
                '************************************ FIN du Script de selection *******************************************************************************

                If trd2 = 1 Then
                    ' Operations effectuées à "doite"( c'est a dire en avançant)
                    If operation = 1 Then
                        calculcouleedefaultrouge.chiffre3.Text = chiffre3d
                        calculcouleedefaultrouge.chiffre4.Text = chiffre1g
                        calculcouleedefaultrouge.signe2.Text = ("+")
                    ElseIf operation = 2 Then
                        'operation de la soustraction
                        If chiffre3d > chiffre1g Then
                            calculcouleedefaultrouge.chiffre3.Text = chiffre3d
                            calculcouleedefaultrouge.chiffre4.Text = chiffre1g
                        Else

                            calculcouleedefaultrouge.chiffre3.Text = chiffre1g
                            calculcouleedefaultrouge.chiffre4.Text = chiffre3d
                        End If
                        calculcouleedefaultrouge.signe2.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calculcouleedefaultrouge.chiffre3.Text = chiffre3d
                            calculcouleedefaultrouge.chiffre4.Text = chiffre1g
                        Else
                            calculcouleedefaultrouge.chiffre3.Text = chiffre1g
                            calculcouleedefaultrouge.chiffre4.Text = chiffre3d
                        End If
                        calculcouleedefaultrouge.signe2.Text = ("x")
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculcouleedefaultrouge.chiffre3.Text = chiffre3d
                            calculcouleedefaultrouge.chiffre4.Text = chiffre1g
                        Else
                            calculcouleedefaultrouge.chiffre3.Text = chiffre1g
                            calculcouleedefaultrouge.chiffre4.Text = chiffre3d
                        End If
                        calculcouleedefaultrouge.signe2.Text = (":")
                    End If

                End If

                If trh2 = 1 Then
                    '**************************touches operations pour monter vers le haut

                    If operation = 1 Then
                        calculcouleedefaultrouge.chiffre5.Text = chiffre4b
                        calculcouleedefaultrouge.chiffre6.Text = chiffre1h
                        calculcouleedefaultrouge.signe3.Text = ("+")
                    ElseIf operation = 2 Then
                        'operation de la soustraction
                        If chiffre4b > chiffre1h Then
                            calculcouleedefaultrouge.chiffre5.Text = chiffre4b
                            calculcouleedefaultrouge.chiffre6.Text = chiffre1h
                        Else
                            calculcouleedefaultrouge.chiffre5.Text = chiffre1h
                            calculcouleedefaultrouge.chiffre6.Text = chiffre4b
                        End If
                        calculcouleedefaultrouge.signe3.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calculcouleedefaultrouge.chiffre5.Text = chiffre4b
                            calculcouleedefaultrouge.chiffre6.Text = chiffre1h
                        Else
                            calculcouleedefaultrouge.chiffre5.Text = chiffre1h
                            calculcouleedefaultrouge.chiffre6.Text = chiffre4b
                        End If
                        calculcouleedefaultrouge.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculcouleedefaultrouge.chiffre5.Text = chiffre4b
                            calculcouleedefaultrouge.chiffre6.Text = chiffre1h
                        Else
                            calculcouleedefaultrouge.chiffre5.Text = chiffre1h
                            calculcouleedefaultrouge.chiffre6.Text = chiffre4b
                        End If
                        calculcouleedefaultrouge.signe3.Text = (":")
                    End If
                End If


                ' Same "/" marking as in the first form, driven here by trd2 and trh2.
                If trd2 = 0 Then
                    calculcouleedefaultrouge.chiffre3.Text = "/"

                    calculcouleedefaultrouge.chiffre4.Text = "/"
                    calculcouleedefaultrouge.resultat2.Text = "/"
                    calculcouleedefaultrouge.resultat2.Enabled = False
                End If

                If trh2 = 0 Then

                    calculcouleedefaultrouge.chiffre5.Text = "/"
                    calculcouleedefaultrouge.chiffre6.Text = "/"
                    calculcouleedefaultrouge.resultat3.Text = "/"
                    calculcouleedefaultrouge.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculcouleedefaultrouge.total.Text = "/"
                    calculcouleedefaultrouge.total.Enabled = False
                End If
                ' The multiplier labels again follow the flags, so m3..m6 stay unchanged when
                ' their line shows "/".
                If chiffremultiple = 1 Then
                    'les cases doivent contenir les differents calculs du jeu
                    ' trd2 et trh2 sont des variables qui ont une valeur 0 ou 1,
                    'elles interviennent pour savoir si le triangle existe à droite ou en haut
                    calculcouleedefaultrouge.m1.Text = nombrechiffre.ToString & " x"
                    calculcouleedefaultrouge.m2.Text = nombrechiffre.ToString & " x"
                    If trd2 = 1 Then
                        calculcouleedefaultrouge.m3.Text = nombrechiffre.ToString & " x"
                        calculcouleedefaultrouge.m4.Text = nombrechiffre.ToString & " x"
                    End If

                    If trh2 = 1 Then
                        calculcouleedefaultrouge.m5.Text = nombrechiffre.ToString & " x"
                        calculcouleedefaultrouge.m6.Text = nombrechiffre.ToString & " x"
                    End If
                End If
            End If
        End If

        '*************************************************************************************************************************************
        ' Dans le Cas ou aucun triangle a gauche n'existait travail en bas à partir du triangle19_6
        '*************************************************************************************************************************************

        If trg1 = 0 And trg2 = 0 Then
            ' Last option, used only when neither side attachment happened: the piece attaches
            ' under a placed piece, 53 pixels below it in the same column.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2

                    triangle = "triangle" + a.ToString() + "_" + b.ToString()
                    For Each ctrl In Panel1.Controls

                        ' Controle des triangles grace au VOIR EN HAUT le haut devrait etre le triangle19_6.Top -53

                        If ctrl.Name = triangle Then

                            ' nous constatons que les triangles encore présents doivent avoir un Top inferieur à celui du socle moins la Hauteur d'un triangle
                            If ctrl.Enabled = False And triangle19_6.Top < socle1.Top - triangle1_1.Height Then

                                ' Suffix b is the key read for the placed piece above, the same
                                ' key the upper-neighbour checks use.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The window is ±10 around Top + 53 on the same Left. Example:
                                ' ctrl at Left 100, Top 147; a drop at Left 94, Top 206 gives 206
                                ' − 147 − 53 = 6 and 94 − 100 = −6, so the piece snaps to Top 200,
                                ' Left 100.
                                If (triangle19_6.Top - ctrl.Top) - 53 <= 10 And (triangle19_6.Top - ctrl.Top) - 53 >= -10 And (triangle19_6.Left - ctrl.Left) <= 10 And (triangle19_6.Left - ctrl.Left) >= -10 Then


                                    'avec ces critères, il nous faut trouver le chiffre du triangle

                                    If couleur = 3 Or couleur = 4 Then
                                        ' Colour 3 or 4 is accepted. The upper piece's digit
                                        ' becomes chiffre2b, the first operand paired with
                                        ' chiffre1h.
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle19_6.Top = ctrl.Top + 53
                                        triangle19_6.Left = ctrl.Left
                                        ' The piece is disabled after snapping, as in the other
                                        ' two passes, so later scans by other pieces treat it as
                                        ' placed.
                                        triangle19_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle19_6.Top = triangle19_1.Top
                                        triangle19_6.Left = triangle19_1.Left
                                        Return
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' ************************************************************************************************************************************************************

            '*****************************************************************************************************************************************************************

            ' Calculs a droite de couleur 2

            If trg3 = 1 Then
                ' Left neighbour after a downward attachment: exactly 30 pixels left on the same
                ' Top, colour 2 or 4 on its right side, digit into chiffre3d.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString() + "_" + d.ToString()

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                ' Les triangles possibles ont soit un 2 ou un 4 a droit

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If (triangle19_6.Left - 30) = ctrl2.Left And triangle19_6.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle19_6.Top = triangle19_1.Top
                                            triangle19_6.Left = triangle19_1.Left
                                            triangle19_6.Enabled = True
                                            Return
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '**********************************************************************************************************************************************************

            ' arrivée vers la droite de couleur 1
            'Au travers de l'enchainement verticale

            If trg3 = 1 Then
                ' Right neighbour after a downward attachment: exactly 30 pixels right on the same
                ' Top, colour 1 or 4 on its left side. A match sets chiffre4g and trd3.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString() + "_" + g.ToString()

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                ' Les triangles possibles ont soit un 1 ou un 4 a gauche

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If (triangle19_6.Left + 30) = ctrl3.Left And triangle19_6.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle19_6.Top = triangle19_1.Top
                                            triangle19_6.Left = triangle19_1.Left
                                            triangle19_6.Enabled = True
                                            Return
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '******************************************************************************************************************************************************************

            For h = 1 To 61 Step 1
                ' The occupancy check is repeated for the slot chosen by the downward pass.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString() + "_" + i.ToString()

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle19_6.Top = ctrl4.Top And triangle19_6.Left = ctrl4.Left And ctrl4.Name <> "triangle19_6" Then
                                    triangle19_6.Enabled = True
                                    triangle19_6.Top = triangle19_1.Top
                                    triangle19_6.Left = triangle19_1.Left
                                    triangle19_6.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for a downward attachment. The first line pairs chiffre2b with chiffre1h, and
            ' the second pairs chiffre3d with chiffre1g. Order and sign follow the same rules as
            ' the other forms.
            If trg3 = 1 Then
                Dim calculcouleedefautbleu As New calculseul

                calculcouleedefautbleu.Show()

                '************************************Script de selection ********************************************************************************
                If operation = 1 Then
                    calculcouleedefautbleu.chiffre1.Text = chiffre2b
                    calculcouleedefautbleu.chiffre2.Text = chiffre1h
                    calculcouleedefautbleu.signe1.Text = ("+")
                ElseIf operation = 2 Then
                    'operation de la soustraction

                    If chiffre2b > chiffre1h Then
                        calculcouleedefautbleu.chiffre1.Text = chiffre2b
                        calculcouleedefautbleu.chiffre2.Text = chiffre1h
                    Else
                        calculcouleedefautbleu.chiffre1.Text = chiffre1h
                        calculcouleedefautbleu.chiffre2.Text = chiffre2b
                    End If
                    calculcouleedefautbleu.signe1.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calculcouleedefautbleu.chiffre1.Text = chiffre2b
                        calculcouleedefautbleu.chiffre2.Text = chiffre1h

                    Else
                        calculcouleedefautbleu.chiffre1.Text = chiffre1h
                        calculcouleedefautbleu.chiffre2.Text = chiffre2b
                    End If
                    calculcouleedefautbleu.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculcouleedefautbleu.chiffre1.Text = chiffre2b
                        calculcouleedefautbleu.chiffre2.Text = chiffre1h
                    Else
                        calculcouleedefautbleu.chiffre1.Text = chiffre1h
                        calculcouleedefautbleu.chiffre2.Text = chiffre2b
                    End If
                    calculcouleedefautbleu.signe1.Text = (":")
                End If
                '************************************ FIN du Script de selection *******************************************************************************

                If trd3 = 1 Then
                    ' Operations effectuées à "gauche"( c'est a dire en avançant)

                    If operation = 1 Then
                        calculcouleedefautbleu.chiffre3.Text = chiffre3d
                        calculcouleedefautbleu.chiffre4.Text = chiffre1g
                        calculcouleedefautbleu.signe2.Text = ("+")
                    ElseIf operation = 2 Then
                        'operation de la soustraction
                        If chiffre3d > chiffre1g Then
                            calculcouleedefautbleu.chiffre3.Text = chiffre3d
                            calculcouleedefautbleu.chiffre4.Text = chiffre1g
                        Else
                            calculcouleedefautbleu.chiffre3.Text = chiffre1g
                            calculcouleedefautbleu.chiffre4.Text = chiffre3d
                        End If
                        calculcouleedefautbleu.signe2.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)

                        If mul = 1 Then
                            calculcouleedefautbleu.chiffre3.Text = chiffre3d
                            calculcouleedefautbleu.chiffre4.Text = chiffre1g
                        Else
                            calculcouleedefautbleu.chiffre3.Text = chiffre1g
                            calculcouleedefautbleu.chiffre4.Text = chiffre3d
                        End If
                        calculcouleedefautbleu.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculcouleedefautbleu.chiffre3.Text = chiffre3d
                            calculcouleedefautbleu.chiffre4.Text = chiffre1g
                        Else
                            calculcouleedefautbleu.chiffre3.Text = chiffre1g
                            calculcouleedefautbleu.chiffre4.Text = chiffre3d
                        End If
                        calculcouleedefautbleu.signe2.Text = (":")
                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        calculcouleedefautbleu.chiffre5.Text = chiffre4g
                        calculcouleedefautbleu.chiffre6.Text = chiffre1d
                        calculcouleedefautbleu.signe3.Text = ("+")
                    ElseIf operation = 2 Then
                        'operation de la soustraction
                        If chiffre4h > chiffre1b Then
                            calculcouleedefautbleu.chiffre5.Text = chiffre4g
                            calculcouleedefautbleu.chiffre6.Text = chiffre1d
                        Else
                            calculcouleedefautbleu.chiffre5.Text = chiffre1d
                            calculcouleedefautbleu.chiffre6.Text = chiffre4g
                        End If

                        calculcouleedefautbleu.signe3.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)

                        If mul = 1 Then
                            calculcouleedefautbleu.chiffre5.Text = chiffre4g
                            calculcouleedefautbleu.chiffre6.Text = chiffre1d
                        Else
                            calculcouleedefautbleu.chiffre5.Text = chiffre1d
                            calculcouleedefautbleu.chiffre6.Text = chiffre4g
                        End If
                        calculcouleedefautbleu.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculcouleedefautbleu.chiffre5.Text = chiffre4g
                            calculcouleedefautbleu.chiffre6.Text = chiffre1d
                        Else
                            calculcouleedefautbleu.chiffre5.Text = chiffre1d
                            calculcouleedefautbleu.chiffre6.Text = chiffre4g
                        End If
                        calculcouleedefautbleu.signe3.Text = (":")
                    End If
                End If


                ' Same "/" marking and disabling as in the other forms, driven by trd3 and trh3.
                If trd3 = 0 Then
                    calculcouleedefautbleu.chiffre3.Text = "/"

                    calculcouleedefautbleu.chiffre4.Text = "/"
                    calculcouleedefautbleu.resultat2.Text = "/"
                    calculcouleedefautbleu.resultat2.Enabled = False
                End If

                If trh3 = 0 Then

                    calculcouleedefautbleu.chiffre5.Text = "/"
                    calculcouleedefautbleu.chiffre6.Text = "/"
                    calculcouleedefautbleu.resultat3.Text = "/"
                    calculcouleedefautbleu.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculcouleedefautbleu.total.Text = "/"
                    calculcouleedefautbleu.total.Enabled = False
                End If

                ' The multiplier prefixes come from nombrechiffre, as in the other two forms.
                If chiffremultiple = 1 Then
                    'les cases doivent contenir les differents calculs du jeu
                    ' trd3 et trh3 sont des variables qui ont une valeur 0 ou 1,
                    'elles interviennent pour savoir si le triangle existe à droite ou en haut
                    calculcouleedefautbleu.m1.Text = nombrechiffre.ToString & " x"
                    calculcouleedefautbleu.m2.Text = nombrechiffre.ToString & " x"

                    If trd3 = 1 Then
                        calculcouleedefautbleu.m3.Text = nombrechiffre.ToString & " x"
                        calculcouleedefautbleu.m4.Text = nombrechiffre.ToString & " x"
                    End If

                    If trh3 = 1 Then
                        calculcouleedefautbleu.m5.Text = nombrechiffre.ToString & " x"
                        calculcouleedefautbleu.m6.Text = nombrechiffre.ToString & " x"
                    End If
                End If
            End If
        End If

        ' Permet de savoir si un triangle19_6 est en cours

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No attachment on any side: the piece returns to triangle19_1's position. It stays
            ' enabled because none of this call's branches disabled it.
            triangle19_6.Top = triangle19_1.Top
            triangle19_6.Left = triangle19_1.Left
        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Each accepted drop adds exactly one to compteurtriangle, however many neighbours
            ' were found, and the new count is written to compteur.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
