' Handles the release of the draggable picture triangle51_5 on Panel1. A right click swaps it for
' triangle51_6. Otherwise the code tries to snap the piece next to a piece already placed: first
' to the right of one, then to the left of one, then above one, each try running only if the
' earlier ones found nothing. After a snap it looks for more placed neighbours on the other sides
' and checks each shared side through couleur_triangle and chiffrage; any mismatch or overlap
' sends the piece back to triangle51_2's position. A successful snap opens a calculseul form
' pairing this piece's fixed numbers with the neighbours' numbers, and increments the placed-piece
' counter. Data passes between steps through variables declared outside this handler, such as
' couleur1, couleur, chiffre and the trg/trd/trh flags.
Imports AxTransPicture
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Only button values 1 and 2 are tested. Any other value skips both checks, leaves _MouseDown
    ''' as it was and still runs the full placement search below.
    ''' </summary>
    Private Sub triangle51_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_5.MouseUpEvent
        ' The right button swaps this piece for triangle51_6. The placement search below does not
        ' run after a right release; after a left one it uses triangle51_5's position.
        If e.button = 2 Then
            ' The swap shows triangle51_6 where it already stands, not at triangle51_5's position.
            ' BringToFront lifts it above the other pictures in the panel so it can be seen.
            triangle51_5.Visible = False
            triangle51_6.Visible = True
            triangle51_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' A right release exits before this line, so only a left release clears _MouseDown.
            _MouseDown = False
        End If

        ' Every flag starts at 0 on each release. The later blocks test them to choose which
        ' calculation rows to fill and whether the drop counts as a placement. A flag left at 1
        ' from an earlier drop would fill rows with stale numbers.
        trg1 = 0                        'ces 3 variables "trg1" "d1" et "h1" permet de rechercher si il y a un resultat dans les cases accosté au triangle.
        trd1 = 0                        'trd1 contrôle si les triangles sont disposés ou non. Si oui on pourra les compter
        trh1 = 0                        'trg1 O ? alors formation du alvatra en horizontal du coté gauche

        ' Set 2 is used when the piece lands on the left of a neighbour; set 3 is used when it
        ' lands above one.
        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These three values are this piece's own numbers. The form pairs 5 with a left-hand
        ' neighbour's right side, 4 with a right-hand neighbour's left side, and 1 with the
        ' vertical neighbour. They are reassigned here on every release.
        chiffre1g = 5                   'pour le mode entraînement, on va proposer le chiffre de la première case, à trouver. initialisation 
        chiffre1d = 4
        chiffre1b = 1


        ' Each loop builds 183 names (61 × 3) and scans every control of Panel1 for each one. The
        ' cost grows with the number of controls on the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Only names ending in 2, 4 or 6 are snap candidates, for example "triangle12_4".
                ' Pieces ending in 1, 3 or 5 are only checked for overlap later.
                triangle = "triangle" & (a) & "_" & (b)

                For Each ctrl In (Panel1.Controls)
                    If ctrl.Name = triangle Then                                                                'debut recherche première case
                        ' A disabled control counts as placed, since this handler disables
                        ' triangle51_5 itself when it snaps. The Top test leaves out pieces lower
                        ' than one triangle1_1 height above socle1. For example, with socle1.Top
                        ' 500 and a height of 50, only Tops under 450 qualify.
                        If (ctrl.Enabled = False) And (ctrl.Top < (socle1.Top - triangle1_1.Height)) Then
                            ' Mid from position 9 drops the 8 letters of "triangle".
                            ' "triangle12_4" becomes "12_4", so couleur1 becomes "coul12_4d",
                            ' which names that neighbour's right side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so couleur1 must already
                            ' name the side being checked.
                            couleur_triangle()
                            ' The drop is accepted within 10 pixels each way of the slot to the
                            ' right of ctrl. Example: ctrl at Left 200, Top 100; a drop at Left
                            ' 236, Top 95 gives 236 − 230 = 6 and 95 − 100 = −5, so it snaps.
                            If (triangle51_5.Top - ctrl.Top <= 10) And (triangle51_5.Top - ctrl.Top >= -10) And ((triangle51_5.Left - (ctrl.Left + 30) <= 10) And (triangle51_5.Left - (ctrl.Left + 30) >= -10)) Then
                                ' A right side of colour 3 or 4 accepts the piece. Any other value
                                ' sends it back, and Exit Sub skips the counter and the form.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre2d keeps the neighbour's right-side number for row 1
                                    ' of the form, where it is paired with chiffre1g.
                                    chiffre2d = chiffred

                                    ' Snapping to exact coordinates is required. The neighbour and
                                    ' overlap tests below compare positions with plain equality
                                    ' and would miss a piece a few pixels off.
                                    triangle51_5.Top = ctrl.Top           'TransPicture : triangle51_5.Top souci à, la fin, y'en a un mot.      TransPicture : triangle51_5.Left souci à, la fin, ça en mange un mot.
                                    triangle51_5.Left = ctrl.Left + 30
                                    ' Disabling marks triangle51_5 as placed. This is the same
                                    ' state the searches require of other pieces.
                                    triangle51_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The piece goes back to wherever triangle51_2 currently sits.
                                    triangle51_5.Top = triangle51_2.Top
                                    triangle51_5.Left = triangle51_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If                                                                                  'fin recherche première case
                    End If
                Next
            Next

        Next

        ' The second-side search runs only after a snap, because it measures from the snapped
        ' coordinates.
        If trg1 = 1 Then


            ' A second placed piece exactly one step (30 px) to the right shares triangle51_5's
            ' right side. Example: snapped at Left 230, Top 100, the match must be at Left 260,
            ' Top 100.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & (c) & "_" & (d)
                    For Each ctrl2 In (Panel1.Controls)
                        If ctrl2.Name = triangle2 Then                                                                      'debut recherche deuxième case
                            If ctrl2.Enabled = False Then
                                ' The "g" suffix names the neighbour's left side, which touches
                                ' this piece's right side (number 4).
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle51_5.Left + 30 = ctrl2.Left And triangle51_5.Top = ctrl2.Top Then
                                    ' A left side of colour 1 or 4 is accepted.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle51_5.Top = triangle51_2.Top
                                        triangle51_5.Left = triangle51_2.Left
                                        triangle51_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next                                       'fin recherche deuxième case
        End If

        ' The piece below is searched independently of the right-neighbour result, but still only
        ' after a snap.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & (f) & "_" & (g)

                    For Each ctrl3 In (Panel1.Controls)
                        If ctrl3.Name = triangle3 Then                                                                      'debut recherche troisème case
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The piece below sits 53 px lower at the same Left. Example: Top
                                ' 100 needs a match at Top 153.
                                If triangle51_5.Top + 53 = ctrl3.Top And triangle51_5.Left = ctrl3.Left Then
                                    ' Any colour from 1 to 4 on the "h" side is accepted; only
                                    ' other values reject the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds row 3, paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle51_5.Top = triangle51_2.Top
                                        triangle51_5.Left = triangle51_2.Left
                                        triangle51_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If                                                                                  'fin recherche troisème case
                    Next
                Next
            Next
        End If


        ' The overlap check runs whether or not a snap happened. It compares the current position
        ' with every disabled piece named with suffix 1, 3 or 5.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & (h) & "_" & (i)
                For Each ctrl4 In (Panel1.Controls)
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps triangle51_5 from matching itself. It ends in 5
                            ' and is disabled once snapped, so without this test every successful
                            ' snap would be rejected.
                            If (triangle51_5.Top = ctrl4.Top) And (triangle51_5.Left = ctrl4.Left) And ctrl4.Name <> "triangle51_5" Then
                                ' On overlap the piece is returned to triangle51_2's spot and left
                                ' enabled, and the handler stops before any form or counter
                                ' update.
                                triangle51_5.Enabled = True
                                triangle51_5.Top = triangle51_2.Top
                                triangle51_5.Left = triangle51_2.Left
                                triangle51_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' The form is built only when the right-of-neighbour snap passed every check. A rejection
        ' exits before this point.
        If trg1 = 1 Then										'pas >
            ' A new calculseul window is created on each successful drop. Show is modeless, so the
            ' code goes on to fill its controls after the window appears.
            Dim calcul As New calculseul
            calcul.Show()

            ' operation picks the sign: 1 is addition, 2 subtraction, 3 multiplication, 4
            ' division. A value outside 1–4 leaves row 1 unfilled.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction the larger value goes first so the expected answer is not
                    ' negative. Example: chiffre2d 3 against chiffre1g 5: 3 > 5 is false, so the
                    ' row reads 5 − 3. On a tie, chiffre1g goes first.
                    If chiffre2d > chiffre1g Then
                        calcul.chiffre1.Text = chiffre2d
                        calcul.chiffre2.Text = chiffre1g
                    Else
                        calcul.chiffre1.Text = chiffre1g
                        calcul.chiffre2.Text = chiffre2d
                    End If
                    calcul.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds Rnd from the system timer before the draw.
                        Randomize()                                                         'random() ne tirent pas aléatoirement deux fois de suite le même nombre. Pour l'aléatoire on utilise "VisualBasicmath.rnd()" c'est une exception
                        ' Rnd returns a value from 0 up to but not including 1, so mul is always 1
                        ' or 2. Example: Rnd 0.73 gives Int(2.46) = 2, which puts chiffre1g first.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre1.Text = chiffre2d
                            calcul.chiffre2.Text = chiffre1g
                        Else
                            calcul.chiffre1.Text = chiffre1g
                            calcul.chiffre2.Text = chiffre2d
                        End If
                        calcul.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division uses the same ordering as subtraction, so the larger number
                            ' is the dividend. Example: 2 and 6 give 6 : 2.
                            If chiffre2d > chiffre1g Then
                                calcul.chiffre1.Text = chiffre2d
                                calcul.chiffre2.Text = chiffre1g
                            Else
                                calcul.chiffre1.Text = chiffre1g
                                calcul.chiffre2.Text = chiffre2d
                            End If
                            calcul.signe1.Text = ":"
                        End If
                    End If
                End If
            End If

            ' Row 2 pairs the right-hand neighbour's left number with this piece's right number,
            ' 4.
            If trd1 = 1 Then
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
                ElseIf operation = 3 Then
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
                ElseIf operation = 4 Then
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

            ' Row 3 pairs the lower neighbour's number with this piece's chiffre1b, 1.
            If trh1 = 1 Then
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
                ElseIf operation = 3 Then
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
                ElseIf operation = 4 Then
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

            ' A missing neighbour shows dashes, and its result box is disabled so nothing can be
            ' typed there.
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

            ' The total box is disabled only when rows 2 and 3 are both empty; with one extra row
            ' the total stays active.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand gets the prefix nombrechiffre & " x".
            ' Rows for missing neighbours keep their dashes and get no prefix.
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



        ' The left-of-neighbour attempt runs only if the first attempt did not snap. It repeats
        ' the same steps with the sides mirrored.
        If trg1 = 0 Then								'pas >
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & (a) & "_" & (b)

                    For Each ctrl In (Panel1.Controls)
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False) And (ctrl.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target slot is 30 px left of ctrl. Example: ctrl at Left 200
                                ' accepts drops whose Left lies between 160 and 180, then snaps to
                                ' 170.
                                If (triangle51_5.Top - ctrl.Top <= 10) And (triangle51_5.Top - ctrl.Top >= -10) And (triangle51_5.Left - (ctrl.Left - 30) <= 10) And (triangle51_5.Left - (ctrl.Left - 30) >= -10) Then
                                    ' Here the neighbour's left side ("g") touches this piece's
                                    ' right side, and colours 1 or 4 are accepted.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle51_5.Top = ctrl.Top
                                        triangle51_5.Left = ctrl.Left - 30
                                        triangle51_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this attempt; nothing in this
                                        ' handler reads it.
                                        gauche = 1
                                    Else
                                        triangle51_5.Top = triangle51_2.Top
                                        triangle51_5.Left = triangle51_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After the snap the neighbour on the right is already known, so the second search
            ' looks for one on the left.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & (c) & "_" & (d)
                        For Each ctrl2 In (Panel1.Controls)
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The match sits exactly 30 px to the left at the same Top.
                                    ' Its right side ("d") must be colour 3 or 4.
                                    If triangle51_5.Left - 30 = ctrl2.Left And triangle51_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle51_5.Top = triangle51_2.Top
                                            triangle51_5.Left = triangle51_2.Left
                                            triangle51_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This is the same lower-neighbour search, writing chiffre4h and trh2 for row 3 of
            ' this attempt's form.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & (f) & "_" & (g)

                        For Each ctrl3 In (Panel1.Controls)
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' Again the piece below must be exactly 53 px lower at the
                                    ' same Left.
                                    If triangle51_5.Top + 53 = ctrl3.Top And triangle51_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle51_5.Top = triangle51_2.Top
                                            triangle51_5.Left = triangle51_2.Left
                                            triangle51_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap check as before. It exits before the form if another odd-suffixed
            ' placed piece shares the spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & (h) & "_" & (i)
                    For Each ctrl4 In (Panel1.Controls)
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_5.Top = ctrl4.Top And triangle51_5.Left = ctrl4.Left And ctrl4.Name <> "triangle51_5" Then
                                    triangle51_5.Enabled = True
                                    triangle51_5.Top = triangle51_2.Top
                                    triangle51_5.Left = triangle51_2.Left
                                    triangle51_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The form opens only when this left-side snap survived every check.
            If trg2 = 1 Then											'pas >	pas >

                Dim calcul As New calculseul
                calcul.Show()

                ' Row 1 pairs the neighbour's left number (chiffre2g) with this piece's right
                ' number, 4. This is the mirror of the first attempt's 5 against a right side.
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Subtraction keeps the larger number first. Example: chiffre2g 6 against
                        ' 4 gives 6 − 4.
                        If chiffre2g > chiffre1d Then
                            calcul.chiffre1.Text = chiffre2g
                            calcul.chiffre2.Text = chiffre1d
                        Else
                            calcul.chiffre1.Text = chiffre1d
                            calcul.chiffre2.Text = chiffre2g
                        End If
                        calcul.signe1.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        ' mul is again 1 or 2; it only decides which operand is shown first.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre1.Text = chiffre2g
                            calcul.chiffre2.Text = chiffre1d
                        Else
                            calcul.chiffre1.Text = chiffre1d
                            calcul.chiffre2.Text = chiffre2g
                        End If
                        calcul.signe1.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre2g > chiffre1d Then
                            calcul.chiffre1.Text = chiffre2g
                            calcul.chiffre2.Text = chiffre1d
                        Else
                            calcul.chiffre1.Text = chiffre1d
                            calcul.chiffre2.Text = chiffre2g
                        End If
                        calcul.signe1.Text = ":"
                    End If
                End If


                ' Row 2 pairs the left-hand neighbour's right number (chiffre3d) with this piece's
                ' left number, 5.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 uses the same pairing as in the first attempt: chiffre4h with chiffre1b.
                If trh2 = 1 Then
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
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then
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

                ' Without a left-hand neighbour, row 2 shows dashes and its answer box is locked.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                ' The total is locked only when neither extra row has a neighbour.
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' The operand prefixes are applied as in the first attempt, with trd2 and trh2
                ' choosing the extra rows.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If



        ' The vertical attempt runs only when both horizontal attempts failed to snap.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & (a) & "_" & (b)

                    For Each ctrl In (Panel1.Controls)
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False) And (ctrl.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The piece must land within 10 px of the slot 53 px above ctrl.
                                ' Example: ctrl.Top 300 and a drop at Top 250 give 250 − 300 + 53
                                ' = 3, so it snaps to Top 247 at ctrl's Left.
                                If (triangle51_5.Top - ctrl.Top + 53 <= 10) And (triangle51_5.Top - ctrl.Top + 53 >= -10) And (triangle51_5.Left - ctrl.Left <= 10) And (triangle51_5.Left - ctrl.Left >= -10) Then
                                    ' Any colour from 1 to 4 on ctrl's "h" side is accepted.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h feeds row 1 of this attempt, paired with
                                        ' chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle51_5.Top = ctrl.Top - 53
                                        triangle51_5.Left = ctrl.Left
                                        triangle51_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle51_5.Top = triangle51_2.Top
                                        triangle51_5.Left = triangle51_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' After the vertical snap the code looks for horizontal neighbours, first on the left.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & (c) & "_" & (d)
                        For Each ctrl2 In (Panel1.Controls)
                            If ctrl2.Name = triangle2 Then                                                                      'debut recherche deuxième case
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The left neighbour must be exactly 30 px to the left, with
                                    ' its right side of colour 3 or 4.
                                    If triangle51_5.Left - 30 = ctrl2.Left And triangle51_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle51_5.Top = triangle51_2.Top
                                            triangle51_5.Left = triangle51_2.Left
                                            triangle51_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next                                                                                    'fin deuxième case

            End If

            ' The right neighbour search sets the same trd3 flag as the left one, so either
            ' neighbour turns on row 2.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & (f) & "_" & (g)

                        For Each ctrl3 In (Panel1.Controls)
                            If ctrl3.Name = triangle3 Then                                                                      'debut recherche troisème case
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right neighbour must be exactly 30 px to the right, with
                                    ' its left side of colour 1 or 4.
                                    If triangle51_5.Left + 30 = ctrl3.Left And triangle51_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            ' chiffre3g is stored, but row 2 of this attempt's
                                            ' form shows chiffre3d.
                                            trd3 = 1
                                        Else
                                            triangle51_5.Top = triangle51_2.Top
                                            triangle51_5.Left = triangle51_2.Left
                                            triangle51_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next    'fin recherche troisème case
            End If

            ' The overlap check again comes before the form, so an overlapping drop is undone
            ' without opening a window.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & (h) & "_" & (i)
                    For Each ctrl4 In (Panel1.Controls)
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_5.Top = ctrl4.Top And triangle51_5.Left = ctrl4.Left And ctrl4.Name <> "triangle51_5" Then
                                    triangle51_5.Enabled = True
                                    triangle51_5.Top = triangle51_2.Top
                                    triangle51_5.Left = triangle51_2.Left
                                    triangle51_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' This form is built only when the vertical snap survived every check.
            If trg3 = 1 Then										'pas < pas < et à la fin >

                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    ' Row 1 pairs the lower piece's number (chiffre2h) with this piece's bottom
                    ' number, 1.
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            calcul.chiffre1.Text = chiffre2h
                            calcul.chiffre2.Text = chiffre1b
                        Else
                            calcul.chiffre1.Text = chiffre1b
                            calcul.chiffre2.Text = chiffre2h
                        End If
                        calcul.signe1.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        ' The draw gives 1 or 2, as in the other attempts, and only fixes the
                        ' operand order.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre1.Text = chiffre2h
                            calcul.chiffre2.Text = chiffre1b
                        Else
                            calcul.chiffre1.Text = chiffre1b
                            calcul.chiffre2.Text = chiffre2h
                        End If
                        calcul.signe1.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre2h > chiffre1b Then
                            calcul.chiffre1.Text = chiffre2h
                            calcul.chiffre2.Text = chiffre1b
                        Else
                            calcul.chiffre1.Text = chiffre1b
                            calcul.chiffre2.Text = chiffre2h
                        End If
                        calcul.signe1.Text = ":"
                    End If
                End If


                ' Row 2 uses chiffre3d and this piece's left number, 5, whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If


                ' Row 3 here depends on trh3 and on whatever chiffre4h currently holds.
                If trh3 = 1 Then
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
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then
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

                ' Rows without a neighbour show dashes and lock their answer boxes, as in the
                ' other attempts.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                ' The total is locked only when both extra rows are empty.
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' The prefixes follow trd3 and trh3 to decide which extra rows get them.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The counter rises by one per release that snapped and passed every check. Any rejection
        ' left through Exit Sub earlier, so it is not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            ' compteur shows the running total right away.
            compteur.Text = compteurtriangle

        End If

        ' When none of the three attempts snapped, the piece returns to triangle51_2's position.
        ' It stays enabled, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle51_5.Top = triangle51_2.Top
            triangle51_5.Left = triangle51_2.Left
        End If

    End Sub

End Class
