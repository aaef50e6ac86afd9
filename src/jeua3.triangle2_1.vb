' Handles the mouse release on the piece triangle2_1 on Panel1. A right release swaps it for
' triangle2_2. A left release tries up to three placements in order: to the right of an already
' placed triangle, to its left, then above it. Each placement checks the touching side's couleur
' value, snaps the piece, and then looks for further neighbours on the other sides. A successful
' placement opens a calculseul window with one arithmetic line per touching side and increments
' compteurtriangle. Any couleur mismatch or overlap sends the piece back to triangle2_2's
' position. The steps share state only through form fields such as couleur, chiffre, the tr flags
' and the chiffre values.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle2_1_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_1.MouseUpEvent

        ' Each window variable is created only inside its own placement case. Case 2 needs trg1 =
        ' 0 and case 3 needs both trg1 and trg2 = 0, so at most one calculseul window opens per
        ' release.
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul


        ' The right button swaps to the alternate piece triangle2_2 by visibility. The rest of the
        ' handler does not run afterwards.
        If e.button = 2 Then
            triangle2_1.Visible = False
            triangle2_2.Visible = True
            triangle2_2.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Buttons other than 1 and 2 skip this and still
        ' run the placement logic with the flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not local to this handler, so they are reset on every release. For case
        ' 1 (right of an anchor), case 2 (left of it) and case 3 (above it), trg records the
        ' anchor match, trd a side neighbour and trh a neighbour below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers for this piece. When the lines are built, chiffre1g is always paired with
        ' a neighbour's d number, chiffre1d with a g number and chiffre1b with an h number.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1b = 5
        


        Rem triangle à dispoition à gauche
        For a = 1 To 61
            ' Candidate anchors have the even suffixes 2, 4 and 6, so triangle2_1 itself (suffix
            ' 1) is never tested here. The generated names run from triangle1_2 to triangle61_6,
            ' 183 in all.
            For b = 2 To 6 Step 2
                ' For each generated name, every control in Panel1 is scanned and matched by Name.
                ' Names with no matching control are passed over without effect.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is the state this handler gives triangle2_1 once it
                        ' snaps, so only triangles in that state serve as anchors. An anchor's Top
                        ' must also lie above socle1.Top minus triangle1_1's height; lower
                        ' triangles are ignored. The neighbour passes further down do not apply
                        ' this height filter.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle" and keeps
                            ' the suffix, so "triangle12_4" gives the key "coul12_4d". A length of
                            ' 12 covers any suffix built here.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called with the key left in couleur1. The test
                            ' below then reads the outcome from couleur.
                            couleur_triangle()
                            ' Snap test with a tolerance of 10 pixels each way around the spot 30
                            ' pixels right of the anchor. Example: anchor at Left 100, Top 200 and
                            ' piece at Left 137, Top 195 gives 137 - 130 = 7 and 195 - 200 = -5,
                            ' both inside, so the piece snaps to Left 130, Top 200. At Left 141
                            ' the gap is 11 and nothing happens.
                            If (triangle2_1.Top - ctrl.Top <= 10 And triangle2_1.Top - ctrl.Top >= -10) And (triangle2_1.Left - (ctrl.Left + 30) <= 10 And triangle2_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' The anchor's d key accepts couleur 3 or 4. Throughout the
                                ' handler, 4 is accepted for every key, while 1, 2 and 3 are
                                ' accepted only for the h, g and d keys respectively.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with the key in chiffre. The number is
                                    ' then read from chiffred here, and from chiffreg or chiffreh
                                    ' for g and h keys.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The exact snap matters because the neighbour passes compare
                                    ' positions with strict equality, not the 10 pixel tolerance.
                                    ' Disabling the piece marks it as placed. The scan then
                                    ' continues over the remaining names.
                                    triangle2_1.Top = ctrl.Top
                                    triangle2_1.Left = ctrl.Left + 30
                                    triangle2_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong couleur sends the piece back to triangle2_2's
                                    ' position, the resting spot both variants share. The handler
                                    ' then stops before any window or counter step.
                                    triangle2_1.Top = triangle2_2.Top
                                    triangle2_1.Left = triangle2_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        Rem 2ème
        If trg1 = 1 Then
            ' Second pass, run only after a snap. It looks for a placed triangle exactly 30 pixels
            ' right of the piece at the same Top and tests its g key with couleur 2 or 4.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle2_1.Left + 30 = ctrl2.Left And triangle2_1.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 later decides whether the second line of the window
                                        ' is filled or shown as "/".
                                        trd1 = 1
                                    Else
                                        ' A mismatched neighbour undoes the snap: the piece
                                        ' returns to triangle2_2's position and is re-enabled, no
                                        ' window opens, and the counter is not increased.
                                        triangle2_1.Top = triangle2_2.Top
                                        triangle2_1.Left = triangle2_2.Left
                                        triangle2_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        If trg1 = 1 Then
            ' Third pass looks straight below, for a placed triangle exactly 53 pixels lower at
            ' the same Left. It tests that triangle's h key with couleur 1 or 4, stores its number
            ' in chiffre4h and sets trh1 for the third line.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Strict equality works here only because the first pass already
                                ' set the piece's Top and Left to exact values.
                                If (triangle2_1.Top + 53 = ctrl3.Top And triangle2_1.Left = ctrl3.Left) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle2_1.Top = triangle2_2.Top
                                        triangle2_1.Left = triangle2_2.Left
                                        triangle2_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        Rem Triangle2_1 remis à sa position initiale
        For h = 1 To 61
            ' Overlap check over the odd suffixes 1, 3 and 5, run whether or not a snap happened.
            ' If another disabled triangle sits at exactly the piece's Top and Left, the piece is
            ' re-enabled and sent back. The handler then stops before the window and counter
            ' steps.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle2_1 itself, which is disabled after a
                            ' snap and would otherwise always match its own position.
                            If triangle2_1.Top = ctrl4.Top And triangle2_1.Left = ctrl4.Left And ctrl4.Name <> "triangle2_1" Then
                                triangle2_1.Enabled = True

                                triangle2_1.Top = triangle2_2.Top
                                triangle2_1.Left = triangle2_2.Left
                                triangle2_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' Case 1 window. Each line pairs a neighbour's number with the piece's number on the
            ' touching side. operation picks the sign: 1 gives +, 2 gives - with the larger number
            ' first, 3 gives x in random order, and 4 gives : with the larger number first.
            calcul1 = New calculseul
            calcul1.Show()

            'chiffre du dessus
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Putting the larger value first keeps the difference from going below zero.
                ' Example: chiffre2d = 3 with chiffre1g = 8 fails the test, so the line reads 8 -
                ' 3. Equal values take the Else branch, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                    calcul1.signe1.Text = "-"
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                    calcul1.signe1.Text = "-"
                End If

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer and Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is 1 or 2. Example: Rnd = 0.7 gives Int(2.4) = 2, which lists
                ' chiffre1g first. The result goes into the shared field mul.
                Randomize()
                mul = CInt(Int(2 * Rnd() + 1))
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                    calcul1.signe1.Text = "x"
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                    calcul1.signe1.Text = "x"
                End If

            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction. Example: 2 and 8 are
                ' shown as 8 : 2.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                    calcul1.signe1.Text = ":"
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                    calcul1.signe1.Text = ":"
                End If
            End If

            'chiffre de milieu
            If trd1 = 1 Then
                ' Second line, filled only when a right-hand neighbour matched. That neighbour's
                ' chiffre3g is paired with the piece's chiffre1d under the same operation rules as
                ' the first line.
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                        calcul1.signe2.Text = "-"
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                        calcul1.signe2.Text = "-"
                    End If

                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                        calcul1.signe2.Text = "x"
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                        calcul1.signe2.Text = "x"
                    End If

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                        calcul1.signe2.Text = ":"
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                        calcul1.signe2.Text = ":"
                    End If
                End If
            End If

            'chiffre du dessous
            If trh1 = 1 Then

                ' Third line, filled only when a neighbour below matched. It pairs chiffre4h with
                ' the piece's chiffre1b.
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                        calcul1.signe3.Text = "-"
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                        calcul1.signe3.Text = "-"
                    End If

                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                        calcul1.signe3.Text = "x"
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                        calcul1.signe3.Text = "x"
                    End If

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                        calcul1.signe3.Text = ":"
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                        calcul1.signe3.Text = ":"
                    End If
                End If
            End If

            ' A line with no neighbour shows "/" in both number fields and in resultat2. Its
            ' answer box is disabled, so only lines built from real contacts accept an answer.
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

            ' The total box is disabled only when neither extra line exists, leaving the first
            ' line alone.
            If trd1 = 0 And trh1 = 0 Then

                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the labels get nombrechiffre followed by " x"; for
            ' example, 3 gives "3 x". m1 and m2 are always set, while m3 to m6 are set only for
            ' lines that were filled.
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
        Rem Si une case n'a pas de réponse
        If trg1 = 0 Then
            ' Case 2, tried only when case 1 did not snap. The anchor lies to the right of the
            ' drop point, so the target is 30 pixels left of the anchor, and the anchor's g key is
            ' tested with couleur 2 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10 pixel tolerance, around ctrl.Left - 30. Example: anchor
                                ' Left 100 gives target 70, so a piece at Left 62 (gap -8) snaps
                                ' to Left 70.
                                If triangle2_1.Top - ctrl.Top <= 10 And triangle2_1.Top - ctrl.Top >= -10 And triangle2_1.Left - (ctrl.Left - 30) <= 10 And triangle2_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle2_1.Top = ctrl.Top
                                        triangle2_1.Left = ctrl.Left - 30
                                        triangle2_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle2_1.Top = triangle2_2.Top
                                        triangle2_1.Left = triangle2_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then
                ' The side neighbour for case 2 sits exactly 30 pixels left of the snapped piece.
                ' Its d key must be 3 or 4, and its number goes to chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle2_1.Left - 30 = ctrl2.Left And triangle2_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle2_1.Top = triangle2_2.Top
                                            triangle2_1.Left = triangle2_2.Left
                                            triangle2_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg2 = 1 Then
                ' The test below the piece is the same as in case 1, with the same 53 pixel offset
                ' and h key. It reuses chiffre4h.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle2_1.Top + 53 = ctrl3.Top And triangle2_1.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle2_1.Top = triangle2_2.Top
                                            triangle2_1.Left = triangle2_2.Left
                                            triangle2_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as case 1; here it runs only when case 1 did not snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_1.Top = ctrl4.Top And triangle2_1.Left = ctrl4.Left And ctrl4.Name <> "triangle2_1" Then
                                    triangle2_1.Enabled = True
                                    triangle2_1.Top = triangle2_2.Top
                                    triangle2_1.Left = triangle2_2.Left
                                    triangle2_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then
                ' Case 2 window, mirroring case 1. The anchor's chiffre2g faces the piece's
                ' chiffre1d on the first line.
                calcul2 = New calculseul
                calcul2.Show()

                'chiffre du dessus
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                        calcul2.signe1.Text = "-"
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                        calcul2.signe1.Text = "-"
                    End If

                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                        calcul2.signe1.Text = "x"
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                        calcul2.signe1.Text = "x"
                    End If
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                        calcul2.signe1.Text = ":"
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                        calcul2.signe1.Text = ":"
                    End If
                End If

                'chiffre de gauche
                If trd2 = 1 Then
                    ' The left neighbour's chiffre3d is paired with chiffre1g, because that
                    ' neighbour touches the piece's left side.
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                            calcul2.signe2.Text = "-"
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                            calcul2.signe2.Text = "-"
                        End If

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                            calcul2.signe2.Text = "x"
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                            calcul2.signe2.Text = "x"
                        End If
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                            calcul2.signe2.Text = ":"
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                            calcul2.signe2.Text = ":"
                        End If
                    End If
                End If
                'chiffre du dessous
                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                            calcul2.signe3.Text = "-"
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                            calcul2.signe3.Text = "-"
                        End If

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                            calcul2.signe3.Text = "x"
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                            calcul2.signe3.Text = "x"
                        End If
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                            calcul2.signe3.Text = ":"
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                            calcul2.signe3.Text = ":"
                        End If
                    End If
                End If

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
        If trg1 = 0 And trg2 = 0 Then
            ' Case 3, tried only when neither side case snapped. The target is 53 pixels above the
            ' anchor at the same Left. Example: anchor Top 300 gives target 247, and a piece at
            ' Top 255 yields 255 - 300 + 53 = 8, inside the tolerance, so it snaps to Top 247.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle2_1.Top - ctrl.Top + 53 <= 10 And triangle2_1.Top - ctrl.Top + 53 >= -10) And (triangle2_1.Left - ctrl.Left <= 10 And triangle2_1.Left - ctrl.Left >= -10) Then
                                    ' The anchor's h key is tested here, the same key the side
                                    ' cases read for a triangle 53 pixels below the piece.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle2_1.Top = ctrl.Top - 53
                                        triangle2_1.Left = ctrl.Left
                                        triangle2_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle2_1.Top = triangle2_2.Top
                                        triangle2_1.Left = triangle2_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                ' Case 3 tests side neighbours on both sides: left first (d key, into chiffre3d),
                ' then right (g key, into chiffre3g). Both set trd3, and no pass below the piece
                ' runs, so trh3 keeps its reset value of 0.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle2_1.Left - 30 = ctrl2.Left And triangle2_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle2_1.Top = triangle2_2.Top
                                            triangle2_1.Left = triangle2_2.Left
                                            triangle2_1.Enabled = True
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
                ' The right-hand test requires the neighbour at exactly Left + 30 and the same
                ' Top, with couleur 2 or 4.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle2_1.Left + 30 = ctrl3.Left And triangle2_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle2_1.Top = triangle2_2.Top
                                            triangle2_1.Left = triangle2_2.Left
                                            triangle2_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check again; it runs only when both side cases failed.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_1.Top = ctrl4.Top And triangle2_1.Left = ctrl4.Left And ctrl4.Name <> "triangle2_1" Then
                                    triangle2_1.Enabled = True
                                    triangle2_1.Top = triangle2_2.Top
                                    triangle2_1.Left = triangle2_2.Left
                                    triangle2_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                ' Case 3 window. The first line pairs the anchor's chiffre2h with the piece's
                ' chiffre1b, using the same operation rules as the other cases.
                calcul3 = New calculseul
                calcul3.Show()

                'chiffre du dessus
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                        calcul3.signe1.Text = "-"
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                        calcul3.signe1.Text = "-"
                    End If

                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                        calcul3.signe1.Text = "x"
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                        calcul3.signe1.Text = "x"
                    End If
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                        calcul3.signe1.Text = ":"
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                        calcul3.signe1.Text = ":"
                    End If
                End If

                'chiffre de gauche
                If trd3 = 1 Then
                    ' When trd3 is set, the second line is built from chiffre3d and chiffre1g,
                    ' whichever side matched.
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                            calcul3.signe2.Text = "-"
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                            calcul3.signe2.Text = "-"
                        End If

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                            calcul3.signe2.Text = "x"
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                            calcul3.signe2.Text = "x"
                        End If
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                            calcul3.signe2.Text = ":"
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                            calcul3.signe2.Text = ":"
                        End If
                    End If
                End If

                'chiffre du dessous
                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                            calcul3.signe3.Text = "-"
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                            calcul3.signe3.Text = "-"
                        End If

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                            calcul3.signe3.Text = "x"
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                            calcul3.signe3.Text = "x"
                        End If
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                            calcul3.signe3.Text = ":"
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                            calcul3.signe3.Text = ":"
                        End If
                    End If
                End If

                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If

                ' With trh3 still 0 from the reset, the third line of this window is always shown
                ' as "/" and disabled.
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

                ' The multiplier labels follow the same rule as in the other two windows.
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

        ' No case snapped: the piece goes back to triangle2_2's position. Rejections and overlaps
        ' have already left the handler, so this path covers drops that matched no anchor within
        ' tolerance.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle2_1.Top = triangle2_2.Top
            triangle2_1.Left = triangle2_2.Left
        End If

        ' Every rejection path exits earlier, so a set flag here means a completed placement.
        ' compteurtriangle counts these placements, and compteur displays the count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
