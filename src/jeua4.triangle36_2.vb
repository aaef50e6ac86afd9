' Handles the mouse release over the draggable piece triangle36_2 on Panel1. It tries to fit the
' piece against triangles whose Enabled is False and, when a fit is accepted, opens a calculseul
' form filled with operations built from the touching sides. Three fit modes are tried in order:
' the piece to the right of, to the left of, or 53 pixels below an odd-suffixed triangle, and each
' later mode runs only when the earlier ones found nothing. Within a mode, the first snap is
' followed by checks of the other two neighbours and an overlap check, and any failed check sends
' the piece back onto triangle36_1 and leaves. Steps share class-level flags and digit fields, and
' couleur_triangle and chiffrage are given a name in couleur1 or chiffre before couleur or
' chiffred, chiffreg and chiffreb are read.
Imports System.Drawing.Drawing2D
Imports System.Runtime
Imports Microsoft.Win32
Imports System
Imports AxTransPicture
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form
    'for deplacement ballon

   
    Private Sub triangle36_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_2.MouseUpEvent
        ' Button 2 swaps in triangle36_3 and brings it to the front. The placement checks below do
        ' not run.
        If e.button = 2 Then
            triangle36_2.Visible = False
            triangle36_3.Visible = True
            triangle36_3.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown; buttons other than 1 and 2 still run all placement
        ' checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared in this method, so they keep their values between releases.
        ' Clearing them first stops an earlier drop's 1 from skipping or triggering the later
        ' stages and the counter.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed side values for this piece. They are always the second number paired with a
        ' neighbour's value in the calculation lines, for example chiffre1g with chiffre2d in mode
        ' 1.
        chiffre1g = 6
        chiffre1d = 6
        chiffre1h = 3
        ' Mode 1 scans every name triangle1_1 through triangle61_5 with odd suffixes 1, 3 and 5,
        ' and looks for the matching control in Panel1. The cost is 183 names times the panel's
        ' control count.
        For a = 1 To 61 ' recherche premiere ligne du socle
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A candidate must be disabled, and the piece must sit above socle1 by
                        ' more than one triangle1_1 height. Otherwise the candidate is ignored
                        ' rather than rejected.
                        If ctrl.Enabled = False And triangle36_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle". For
                            ' "triangle12_3" this gives "12_3", so couleur1 becomes "coul12_3d",
                            ' the right side of that triangle.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a tolerance window of ten pixels each way. For a candidate
                            ' with Left 200 and Top 100, the piece is caught when its Left is 220
                            ' to 240 and its Top is 90 to 110.
                            If triangle36_2.Top - ctrl.Top <= 10 And triangle36_2.Top - ctrl.Top >= -10 And (triangle36_2.Left - (ctrl.Left + 30) <= 10 And triangle36_2.Left - (ctrl.Left + 30) >= -10) Then
                                ' The piece may sit on a right side only when couleur is 2 or 4.
                                ' It then snaps exactly 30 pixels right of the candidate and level
                                ' with it.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' The candidate's right-side value is kept for the first
                                    ' calculation line, where it is paired with chiffre1g.
                                    chiffre2d = chiffred
                                    triangle36_2.Top = ctrl.Top
                                    triangle36_2.Left = ctrl.Left + 30
                                    ' Every scan here only treats disabled controls as placed.
                                    ' Disabling the piece makes it count as placed for later
                                    ' drops, and the rejection paths below undo it.
                                    triangle36_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the piece back onto triangle36_1 and
                                    ' leaves at once, so no form opens and the counter is
                                    ' unchanged.
                                    triangle36_2.Top = triangle36_1.Top
                                    triangle36_2.Left = triangle36_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second check for mode 1. It looks at the piece's right-hand neighbour, exactly 30 pixels
        ' to the right on the same row, and reads that neighbour's left side ("g").
        If trg1 = 1 Then  ' 2 eme ligne du socle triangle
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is used with no tolerance, because the piece has
                                ' already been snapped to the grid in the first scan.
                                If triangle36_2.Left + 30 = ctrl2.Left And triangle36_2.Top = ctrl2.Top Then
                                    ' A left side accepts couleur 3 or 4. A match records
                                    ' chiffre3g for the second calculation line.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatching neighbour undoes the snap: the piece
                                        ' returns onto triangle36_1 and is enabled again, so it
                                        ' can be dragged and is not treated as placed.
                                        triangle36_2.Top = triangle36_1.Top
                                        triangle36_2.Left = triangle36_1.Left
                                        triangle36_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third check for mode 1. It looks for a triangle exactly 53 pixels above the piece in the
        ' same column and reads its bottom side ("b").
        If trg1 = 1 Then  '3 eme ligne du socle triangle
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: with the piece at Top 153, only a disabled triangle at
                                ' Top 100 and the same Left qualifies.
                                If triangle36_2.Top - 53 = ctrl3.Top And triangle36_2.Left = ctrl3.Left Then
                                    ' A bottom side accepts couleur 1 or 4. A match stores
                                    ' chiffre4b, which mode 2 also writes, for the third
                                    ' calculation line.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle36_2.Top = triangle36_1.Top
                                        triangle36_2.Left = triangle36_1.Left
                                        triangle36_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' Overlap check over the even-suffixed names (_2, _4, _6). It runs even when no snap
        ' happened, so a piece resting exactly on one of them is always sent back.
        For h = 1 To 61 ' ligne 2 du socle triangle2
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle36_2 itself has an even suffix and may have just been
                            ' disabled at this spot. Without the name test it would match its own
                            ' position and always be rejected.
                            If triangle36_2.Top = ctrl4.Top And triangle36_2.Left = ctrl4.Left And ctrl4.Name <> "triangle36_2" Then
                                triangle36_2.Enabled = True
                                triangle36_2.Top = triangle36_1.Top
                                triangle36_2.Left = triangle36_1.Left
                                triangle36_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' An accepted mode 1 drop opens a new calculseul form each time. Its first line is always
        ' filled, and the other two are filled only if their neighbour checks succeeded.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' operation selects the sign. Any value other than 1 to 4 leaves chiffre1, chiffre2
            ' and signe1 as the new form sets them.
            If operation = 1 Then   '1= addition
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then  '2= soustraction
                ' The larger value is shown first, and a tie falls to the Else branch. With
                ' chiffre2d 4 and chiffre1g 6 the line reads 6 - 4; with chiffre2d 9 it reads 9 -
                ' 6.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then   '3= multiplication
                ' Randomize reseeds from the timer, then the order of the two factors is picked at
                ' random, because the order makes no difference to the product.
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int gives only 1 or 2.
                ' For example, Rnd 0.3 gives 1.6, which becomes 1, and Rnd 0.7 gives 2.4, which
                ' becomes 2.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then  '4= division
                ' Division also puts the larger value first, so the first number is never the
                ' smaller of the pair. Ties again show chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ''''''''''''''''''calcul  2 eme ligne'''''''''''''''''''''''''''''''''''''''''

            If trd1 = 1 Then
                ' The second line pairs the right-hand neighbour's left value chiffre3g with this
                ' piece's chiffre1d, using the same ordering rules as the first line.
                If operation = 1 Then    'addition
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"

                ElseIf operation = 2 Then ' soustraction
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d

                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If

                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then    'multiplication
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
                ElseIf operation = 4 Then  '4= division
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

            ''''''''''''''''' calcul 3 eme ligne''''''''''''''''''''''''''''''''''''''
            If trh1 = 1 Then
                ' The third line pairs the upper neighbour's bottom value chiffre4b with
                ' chiffre1h, so with the defaults an addition reads chiffre4b + 3.
                If operation = 1 Then    'addition
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then ' soustraction
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h

                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If

                    calcul1.signe3.Text = "-"

                ElseIf operation = 3 Then    'multiplication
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
                ElseIf operation = 4 Then  '4= division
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

            ' Lines whose neighbour check found nothing are filled with "/" and their result box
            ' is disabled, so only real lines can be answered.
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
            ' The total box is disabled only when both extra lines are missing, which leaves the
            ' first line on its own.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label on a filled line is prefixed with
            ' nombrechiffre followed by " x". Missing lines get no prefix.
            If chiffremultiple = 1 Then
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

        ' Mode 2 runs only when mode 1 did not snap. It mirrors mode 1, with the piece sitting 30
        ' pixels to the left of the candidate and touching its left side.
        If trg1 = 0 Then ' ligne 1 du socle
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit against socle1 as in mode 1 applies, and
                            ' enabled candidates are skipped.
                            If ctrl.Enabled = False And triangle36_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is centred 30 pixels left of the candidate. With
                                ' candidate Left 200 and Top 100, the piece is caught when its
                                ' Left is 160 to 180 and its Top is 90 to 110.
                                If triangle36_2.Top - ctrl.Top <= 10 And triangle36_2.Top - ctrl.Top >= -10 And triangle36_2.Left - (ctrl.Left - 30) <= 10 And triangle36_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Against a left side couleur must be 3 or 4. The candidate's
                                    ' chiffreg becomes chiffre2g for the first line.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle36_2.Top = ctrl.Top
                                        triangle36_2.Left = ctrl.Left - 30
                                        triangle36_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode and is not read in this
                                        ' method.
                                        gauche = 1
                                    Else
                                        triangle36_2.Top = triangle36_1.Top
                                        triangle36_2.Left = triangle36_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Second check for mode 2. The piece's left-hand neighbour must sit exactly 30 pixels
            ' to the left on the same row, and its right side ("d") is read.
            If trg2 = 1 Then '2 eme ligne du socle triangle2
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The check uses exact pixel equality after the snap. For a
                                    ' piece at Left 170, only a disabled triangle at Left 140 and
                                    ' the same Top is checked.
                                    If triangle36_2.Left - 30 = ctrl2.Left And triangle36_2.Top = ctrl2.Top Then
                                        ' A right side accepts couleur 2 or 4. A match fills
                                        ' chiffre3d, which mode 3 also uses for its second line.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle36_2.Top = triangle36_1.Top
                                            triangle36_2.Left = triangle36_1.Left
                                            triangle36_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third check for mode 2. It is identical to mode 1's upper-neighbour test and writes
            ' the same chiffre4b field; only one mode can reach it in a single release.
            If trg2 = 1 Then '3 eme ligne du socle triangle3
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' The upper neighbour must be exactly 53 pixels higher in the
                                    ' same column, and a mismatching colour undoes the snap.
                                    If triangle36_2.Top - 53 = ctrl3.Top And triangle36_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle36_2.Top = triangle36_1.Top
                                            triangle36_2.Left = triangle36_1.Left
                                            triangle36_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap rejection as in mode 1, which re-enables the piece and moves it back
            ' onto triangle36_1.
            For h = 1 To 61 '2 eme ligne du socle triangle4
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The name test again stops the disabled piece from matching
                                ' itself.
                                If triangle36_2.Top = ctrl4.Top And triangle36_2.Left = ctrl4.Left And ctrl4.Name <> "triangle36_2" Then
                                    triangle36_2.Enabled = True
                                    triangle36_2.Top = triangle36_1.Top
                                    triangle36_2.Left = triangle36_1.Left
                                    triangle36_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form for mode 2. Its first line pairs chiffre2g with chiffre1d, the side of this
            ' piece that touches the candidate in this mode.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()

                '''''''calcul 1 ere ligne'''''''''''''''''''''''''''''''''''''''''''
                If operation = 1 Then  'addition
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d

                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then   'soustraction
                    ' The larger value comes first, and a tie shows chiffre1d first. With
                    ' chiffre2g 2 and chiffre1d 6 the line reads 6 - 2.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d

                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If


                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then  'multiplication
                    ' Same random factor order as in mode 1: Int((2 * Rnd()) + 1) gives only 1 or
                    ' 2.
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

                ElseIf operation = 4 Then  '4= division
                    ' Division keeps the larger value first, so the form never shows a smaller
                    ' number divided by a larger one from this pair.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d

                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = ":"
                End If

                ''''''''''''''''''calcul  2 eme ligne'''''''''''''''''''''''''''''''''''''''''

                If trd2 = 1 Then
                    ' The second line pairs the left neighbour's chiffre3d with this piece's
                    ' chiffre1g.
                    If operation = 1 Then  'addition
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g

                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then   'soustraction
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g

                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If


                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then  'multiplication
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

                    ElseIf operation = 4 Then  '4= division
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

                ''''''''''''''''''''''''''calcul 3 eme ligne'''''''''''''''''''''''''''''

                If trh2 = 1 Then
                    ' The third line pairs chiffre4b from the upper neighbour with chiffre1h, just
                    ' as in mode 1.
                    If operation = 1 Then  'addition
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h

                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then   'soustraction
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h

                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If

                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then  'multiplication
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

                    ElseIf operation = 4 Then  '4= division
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
                ' Missing neighbour lines are filled with "/" and their result boxes disabled, as
                ' in the mode 1 form.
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

                ' The total box is disabled only when neither extra line exists.
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' Prefixes come from nombrechiffre only on lines that were actually filled.
                If chiffremultiple = 1 Then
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


        ' Mode 3 runs only when modes 1 and 2 both failed. The piece is caught 53 pixels below a
        ' candidate in the same column, touching its bottom side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 '' ligne 1 socle triangle  
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit against socle1 applies before any colour is
                            ' checked.
                            If ctrl.Enabled = False And triangle36_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred 53 pixels below the candidate. With
                                ' candidate Top 100 and Left 200, the piece is caught when its Top
                                ' is 143 to 163 and its Left is 190 to 210, then snapped to Top
                                ' 153 and Left 200.
                                If triangle36_2.Top - ctrl.Top - 53 <= 10 And triangle36_2.Top - ctrl.Top - 53 >= -10 And (triangle36_2.Left - ctrl.Left <= 10 And triangle36_2.Left - ctrl.Left >= -10) Then
                                    ' A bottom side accepts couleur 1 or 4. The candidate's
                                    ' chiffreb becomes chiffre2b for the first line.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle36_2.Top = ctrl.Top + 53
                                        triangle36_2.Left = ctrl.Left
                                        triangle36_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle36_2.Top = triangle36_1.Top
                                        triangle36_2.Left = triangle36_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second check for mode 3. The left-hand neighbour, exactly 30 pixels left on the same
            ' row, must offer a right side ("d") of couleur 2 or 4.
            If trg3 = 1 Then ' ligne 2 du socle triangle2
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact equality after the snap. A piece snapped to Left 200
                                    ' only checks a disabled triangle at Left 170 on its own row.
                                    If triangle36_2.Left - 30 = ctrl2.Left And triangle36_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle36_2.Top = triangle36_1.Top
                                            triangle36_2.Left = triangle36_1.Left
                                            triangle36_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Third check for mode 3. Unlike modes 1 and 2, it looks at the right-hand neighbour,
            ' 30 pixels to the right, and reads that neighbour's left side ("g").
            If trg3 = 1 Then '3 eme ligne du socle triangle3
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' A left side accepts couleur 3 or 4. A match fills chiffre4g,
                                    ' which is used only by this mode's third line.
                                    If triangle36_2.Left + 30 = ctrl3.Left And triangle36_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle36_2.Top = triangle36_1.Top
                                            triangle36_2.Left = triangle36_1.Left
                                            triangle36_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap rejection against even-suffixed triangles runs once more, with the same
            ' exclusion of triangle36_2 by name.
            For h = 1 To 61 '' ligne 4 socle triangle4
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_2.Top = ctrl4.Top And triangle36_2.Left = ctrl4.Left And ctrl4.Name <> "triangle36_2" Then
                                    triangle36_2.Enabled = True
                                    triangle36_2.Top = triangle36_1.Top
                                    triangle36_2.Left = triangle36_1.Left
                                    triangle36_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for mode 3. Its first line pairs chiffre2b from the upper triangle with
            ' chiffre1h.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()

                '''''''calcul 1 ere ligne'''''''''''''''''''''''''''''''''''''''''''
                If operation = 1 Then   ' addition
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then ' soustraction
                    ' Subtraction puts the larger value first. With chiffre2b 5 and chiffre1h 3
                    ' the line reads 5 - 3; with chiffre2b 2 it reads 3 - 2.
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then   'multiplication
                    ' Random factor order again: a result of 1 puts the neighbour's value first,
                    ' and 2 puts this piece's value first.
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
                ElseIf operation = 4 Then   'division
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h

                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If

                    calcul3.signe1.Text = ":"
                End If
                ''''''''''''''''''calcul  2 eme ligne'''''''''''''''''''''''''''''''''''''''''

                If trd3 = 1 Then
                    ' The second line pairs chiffre3d from the left neighbour with chiffre1g.
                    If operation = 1 Then    'addition
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g

                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then ' soustraction
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g

                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then    'multiplication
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

                    ElseIf operation = 4 Then   'division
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

                ''''''''''''''''''''''''''calcul 3 eme ligne'''''''''''''''''''''''''''''
                If trh3 = 1 Then
                    ' The third line pairs chiffre4g from the right neighbour with chiffre1d.
                    If operation = 1 Then    'addition
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then ' soustraction
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d

                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If

                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then    'multiplication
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
                    ElseIf operation = 4 Then   'division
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
                ' Missing lines get "/" and their result boxes are disabled, as in the other two
                ' forms.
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
                ' The total box is disabled only when both extra lines are absent.
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' When chiffremultiple is 1, the operand labels of the filled lines get the
                ' nombrechiffre prefix.
                If chiffremultiple = 1 Then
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

        ' When no mode snapped, the piece is put back onto triangle36_1 here. Reaching this line
        ' means no earlier rejection already left the method.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle36_2.Top = triangle36_1.Top '' retour du ballon à l'origine si aucune reponse cohérente
            triangle36_2.Left = triangle36_1.Left
        End If
        ' Later modes run only when earlier flags are 0, so at most one flag is 1, and each
        ' accepted drop raises compteurtriangle by exactly one before it is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
