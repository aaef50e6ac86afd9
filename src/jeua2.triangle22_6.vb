' Handles the release of the draggable piece triangle22_6 on Panel1, trying to attach it next to a
' piece already placed there. It tries three ways in turn: to the right of a placed piece, to its
' left, then directly under it, each within 10 pixels. For each touching side, the code sets
' couleur1 or chiffre, then calls couleur_triangle or chiffrage and reads back couleur or
' chiffred, chiffreg or chiffreb. A wrong colour or an occupied spot sends the piece back to
' triangle22_1's position. A successful attachment opens one calculseul window with the touching
' number pairs and bumps compteurtriangle.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System
Partial Public Class jeua2
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' The flags trg1, trg2 and trg3 record which of the three attachments succeeded. The second is
	''' tried only when the first failed, and the third only when both failed, so a single drop
	''' opens at most one calculseul window.
	''' </summary>
	Private Sub triangle22_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_6.MouseUpEvent
		' Only the form matching the attachment that succeeded is created: Form1 for right, Form2
		' for left, Form3 for below.
		Dim Form1 As calculseul
        Dim Form2 As calculseul
        Dim Form3 As calculseul
		' Holds the overlap test of the left-attachment pass, which the other two passes write
		' inline in their If statements.
		Dim sack As Boolean
		
		' Right button swaps this piece for triangle22_1 brought to the front. The handler leaves
		' here, so the drop checks below do not run for the now hidden triangle22_6.
		If e.button = 2 Then
            triangle22_6.Visible = False
            triangle22_1.Visible = True
            triangle22_1.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears _mouseDown; any other button value apart from the
        ' right-button case above leaves it as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not locals of this handler, so values from an earlier drop would stay
        ' set without this reset. trgN means pass N attached the piece; trdN and trhN mean that
        ' pass also found its second or third touching neighbour.
        trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0

        'on détermine la cellule d'où l'on part
        chiffre1g = 5
		' Together with chiffre1g just above, these are the numbers on this piece's own three
		' sides: 5 for the g side, 6 for the d side and 2 for the h side. Each one is paired with
		' the number of whatever side touches it.
		chiffre1d = 6
		chiffre1h = 2
        ' Candidate names run from triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5 only.
        ' Each name is looked up by scanning every control in Panel1, so a name with no control
        ' simply produces no match.
        For a = 1 To 61

            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    ' A candidate counts only when it is disabled, which is how this handler marks
                    ' a piece as placed. The drop must also be higher than socle1's top by more
                    ' than the height of triangle1_1; a drop lower than that never attaches in
                    ' this pass.
                    If ctrl.Name = triangle Then
                        'si une pièce est au-dessus
                        If ctrl.Enabled = False And triangle22_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the eight letters of "triangle", so for
                            ' "triangle22_1" it gives "22_1" and couleur1 becomes "coul22_1d". The
                            ' colour is looked up before the position test, so couleur always
                            ' describes the current candidate's d side when it is checked below.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            'si droite égale
                            If triangle22_6.Top - ctrl.Top <= 10 And triangle22_6.Top - ctrl.Top >= -10 And triangle22_6.Left - (ctrl.Left + 30) <= 10 And triangle22_6.Left - (ctrl.Left + 30) >= -10 Then
                                'si bonne couleur
                                If couleur = 2 Or couleur = 4 Then

                                    ' The position test above accepts a drop within 10 pixels of
                                    ' the slot 30 pixels to the right of the candidate, at the
                                    ' same height. For a candidate at Left 200, Top 100, it
                                    ' accepts Left 190 to 210 and Top 90 to 110. Only colour codes
                                    ' 2 or 4 are accepted on that side.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    ' chiffrage is called with chiffre naming the candidate's d
                                    ' side, and its number is kept as chiffre2d for the first row
                                    ' of the calculation window.
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot matters because the neighbour and
                                    ' overlap scans below compare positions with strict equality,
                                    ' not with the 10-pixel tolerance.
                                    triangle22_6.Top = ctrl.Top
                                    triangle22_6.Left = ctrl.Left + 30
                                    ' Disabling marks triangle22_6 as placed, so it is itself
                                    ' recognised as a placed piece by the scans in this and other
                                    ' pieces' handlers.
                                    triangle22_6.Enabled = False
                                    trg1 = 1
                                Else
                                    'retour à leur emplacement déclaré
                                    triangle22_6.Top = triangle22_1.Top
                                    ' A matching position with the wrong colour ends the whole
                                    ' handler. The piece returns to triangle22_1's position, no
                                    ' other pass is tried and the counter is not touched.
                                    triangle22_6.Left = triangle22_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        'on regarde alors les éléments situés à droite du choix
        If trg1 = 1 Then
            ' Runs only after a right attachment. It looks for a placed piece exactly 30 pixels
            ' further right at the same Top. For example, after a snap to Left 230 it looks for
            ' Left 260, and that piece's g side must carry colour 1 or 4.
            For c = 1 To 61

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The neighbour's g side is the one facing this piece's d side, so
                                ' its colour and number are looked up under the "g" suffix.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle22_6.Left + 30 = ctrl2.Left And triangle22_6.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' Kept for the second row, where it is paired with this
                                        ' piece's own d number chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else 'si la bonne couleur n'est pas présente
                                        ' The snap above had already disabled the piece, so it is
                                        ' re-enabled here as well as moved back. Otherwise it
                                        ' would still count as placed at its old spot.
                                        triangle22_6.Top = triangle22_1.Top
                                        triangle22_6.Left = triangle22_1.Left
                                        triangle22_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        'regarde si il y a quelque chose en-dessous
        If trg1 = 1 Then
            ' Looks for a placed piece whose Top is exactly 53 pixels smaller at the same Left, so
            ' after a snap to Top 100 it looks for Top 47. That piece's b side must carry colour 3
            ' or 4, and its number is paired with this piece's h number.
            For f = 1 To 61

                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle22_6.Top - 53 = ctrl3.Top And triangle22_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        ' chiffre4b is shared by the right and left passes for
                                        ' this above-neighbour number.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle22_6.Top = triangle22_1.Top
                                        triangle22_6.Left = triangle22_1.Left
                                        triangle22_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        ' Overlap check over the even-suffixed pieces _2, _4 and _6. If a placed one already sits
        ' at exactly this Top and Left, the spot is taken and the drop is undone. triangle22_6 is
        ' excluded by name because it is even-suffixed and may have just been disabled by the
        ' snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle22_6.Top = ctrl4.Top And triangle22_6.Left = ctrl4.Left And ctrl4.Name <> "triangle22_6" Then
                                ' Re-enabling first undoes a possible snap, so the piece is not
                                ' left marked as placed at the spot it leaves.
                                triangle22_6.Enabled = True
                                triangle22_6.Top = triangle22_1.Top
                                triangle22_6.Left = triangle22_1.Left
                                triangle22_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h
        ' Builds the calculation window. Row 1 (chiffre1, chiffre2, signe1) always holds the
        ' attaching pair. Rows 2 and 3 are filled only when the matching neighbour was found, and
        ' the window is shown before its fields are filled.
        If trg1 = 1 Then
            Form1 = New calculseul
            Form1.Show()
            ' Addition keeps a fixed order: the other piece's number first, then this piece's own
            ' number.
            If operation = 1 Then
                Form1.chiffre1.Text = chiffre2d
                Form1.chiffre2.Text = chiffre1g
                Form1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction writes the operand that compares greater first. For example,
                ' chiffre2d 3 against chiffre1g 5 shows 5 - 3.
                If chiffre2d > chiffre1g Then
                    Form1.chiffre1.Text = chiffre2d
                    Form1.chiffre2.Text = chiffre1g
                Else
                    Form1.chiffre1.Text = chiffre1g
                    Form1.chiffre2.Text = chiffre2d
                End If
                Form1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal odds. For example, Rnd 0.7 gives 2.4, which becomes 2 and puts
                ' this piece's own number first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    Form1.chiffre1.Text = chiffre2d
                    Form1.chiffre2.Text = chiffre1g
                Else
                    Form1.chiffre1.Text = chiffre1g
                    Form1.chiffre2.Text = chiffre2d
                End If
                Form1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction, with ":" as the sign.
                If chiffre2d > chiffre1g Then
                    Form1.chiffre1.Text = chiffre2d
                    Form1.chiffre2.Text = chiffre1g
                Else
                    Form1.chiffre1.Text = chiffre1g
                    Form1.chiffre2.Text = chiffre2d
                End If
                Form1.signe1.Text = ":"
            End If
            ' Second row: the right neighbour's g number against this piece's d number 6, with the
            ' same per-operation ordering rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    Form1.chiffre3.Text = chiffre3g
                    Form1.chiffre4.Text = chiffre1d
                    Form1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        Form1.chiffre3.Text = chiffre3g
                        Form1.chiffre4.Text = chiffre1d
                    Else
                        Form1.chiffre3.Text = chiffre1d
                        Form1.chiffre4.Text = chiffre3g
                    End If
                    Form1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Form1.chiffre3.Text = chiffre3g
                        Form1.chiffre4.Text = chiffre1d
                    Else
                        Form1.chiffre3.Text = chiffre1d
                        Form1.chiffre4.Text = chiffre3g
                    End If
                    Form1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        Form1.chiffre3.Text = chiffre3g
                        Form1.chiffre4.Text = chiffre1d
                    Else
                        Form1.chiffre3.Text = chiffre1d
                        Form1.chiffre4.Text = chiffre3g
                    End If
                    Form1.signe2.Text = ":"
                End If
            End If
            ' Third row: the b number of the piece above against this piece's h number 2.
            If trh1 = 1 Then

                If operation = 1 Then
                    Form1.chiffre5.Text = chiffre4b
                    Form1.chiffre6.Text = chiffre1h
                    Form1.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        Form1.chiffre5.Text = chiffre4b
                        Form1.chiffre6.Text = chiffre1h
                    Else
                        Form1.chiffre5.Text = chiffre1h
                        Form1.chiffre6.Text = chiffre4b
                    End If

                    Form1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        Form1.chiffre5.Text = chiffre4b
                        Form1.chiffre6.Text = chiffre1h
                    Else
                        Form1.chiffre5.Text = chiffre1h
                        Form1.chiffre6.Text = chiffre4b
                    End If
                    Form1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        Form1.chiffre5.Text = chiffre4b
                        Form1.chiffre6.Text = chiffre1h
                    Else
                        Form1.chiffre5.Text = chiffre1h
                        Form1.chiffre6.Text = chiffre4b
                    End If
                    Form1.signe3.Text = ":"
                End If
            End If
            ' Rows without a neighbour are shown as "/" and their answer box is disabled, so only
            ' real pairs can be answered.
            If trd1 = 0 Then
                Form1.chiffre3.Text = "/"
                Form1.chiffre4.Text = "/"
                Form1.resultat2.Text = "/"
                Form1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                Form1.chiffre5.Text = "/"
                Form1.chiffre6.Text = "/"
                Form1.resultat3.Text = "/"
                Form1.resultat3.Enabled = False
            End If
            ' The total box stays usable whenever at least one extra row exists. It is disabled
            ' only when row 1 is the sole calculation.
            If trd1 = 0 And trh1 = 0 Then
                Form1.total.Text = "/"
                Form1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's operands get a label of nombrechiffre
            ' followed by " x". For example, nombrechiffre 3 gives "3 x". Rows left as "/" get no
            ' label.
            If chiffremultiple = 1 Then
                Form1.m1.Text = nombrechiffre & " x"
                Form1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    Form1.m3.Text = nombrechiffre & " x"
                    Form1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    Form1.m5.Text = nombrechiffre & " x"
                    Form1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        'idem lorsqu'on se place à gauche
        If trg1 = 0 Then
            ' Second pass, run only when the right attachment failed: the piece goes to the left
            ' of a placed piece. This mirrors the first pass with the target slot at ctrl.Left -
            ' 30 and the candidate's g side checked instead of its d side.
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            'si une pièce est au-dessus
                            If ctrl.Enabled = False And triangle22_6.Top < socle1.Top - triangle1_1.Height Then

                                ' Same name-to-key rule as before, but with the "g" suffix because
                                ' the candidate's g side faces this piece's d side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                'si gauche égale
                                If triangle22_6.Top - ctrl.Top <= 10 And triangle22_6.Top - ctrl.Top >= -10 And triangle22_6.Left - (ctrl.Left - 30) <= 10 And triangle22_6.Left - (ctrl.Left - 30) >= -10 Then
                                    'si bonne couleur
                                    If couleur = 1 Or couleur = 4 Then

                                        ' For a candidate at Left 200, the test above accepted
                                        ' Left 160 to 180, and the snap below moves the piece to
                                        ' exactly 170.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle22_6.Top = ctrl.Top
                                        triangle22_6.Left = ctrl.Left - 30
                                        triangle22_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch; this handler never
                                        ' reads or clears it.
                                        gauche = 1
                                    Else
                                        'retour à leur emplacement déclaré
                                        triangle22_6.Top = triangle22_1.Top
                                        triangle22_6.Left = triangle22_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            'on regarde alors les éléments situés à gauche du choix
            If trg2 = 1 Then
                ' Looks for a placed piece exactly 30 pixels further left at the same Top. Its d
                ' side must carry colour 2 or 4, and its number chiffre3d is paired with this
                ' piece's g number 5.
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle22_6.Left - 30 = ctrl2.Left And triangle22_6.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else 'si la bonne couleur n'est pas présente
                                            ' Undoes the snap, enabling the piece and moving it
                                            ' back, before leaving without a window or counter
                                            ' change.
                                            triangle22_6.Top = triangle22_1.Top
                                            triangle22_6.Left = triangle22_1.Left
                                            triangle22_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            'regarde si il y a quelque chose en-dessous
            If trg2 = 1 Then
                ' Same above-neighbour test as the right pass: Top exactly 53 smaller at the same
                ' Left, with a b side of colour 3 or 4.
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle22_6.Top - 53 = ctrl3.Top And triangle22_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle22_6.Top = triangle22_1.Top
                                            triangle22_6.Left = triangle22_1.Left
                                            triangle22_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' Overlap check again. It runs whenever the right pass failed, even if this pass
            ' attached nothing, so an unsnapped drop that sits exactly on a placed even-suffixed
            ' piece also ends here.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' With Option Strict Off, the first "=" assigns and every later
                                ' "=" compares. sack therefore holds the And of the three tests,
                                ' True only on an exact overlap with another piece.
                                sack = triangle22_6.Top = ctrl4.Top And triangle22_6.Left = ctrl4.Left And ctrl4.Name <> "triangle22_6"
                                If sack = True Then
                                    triangle22_6.Enabled = True
                                    triangle22_6.Top = triangle22_1.Top
                                    triangle22_6.Left = triangle22_1.Left
                                    triangle22_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Row pairs for a left attachment: the candidate's g number against this piece's d
            ' number 6, then the left neighbour's d number against 5, then the above number
            ' against 2.
            If trg2 = 1 Then
                Form2 = New calculseul
                Form2.Show()
                If operation = 1 Then
                    Form2.chiffre1.Text = chiffre2g
                    Form2.chiffre2.Text = chiffre1d
                    Form2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        Form2.chiffre1.Text = chiffre2g
                        Form2.chiffre2.Text = chiffre1d
                    Else
                        Form2.chiffre1.Text = chiffre1d
                        Form2.chiffre2.Text = chiffre2g
                    End If
                    Form2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Form2.chiffre1.Text = chiffre2g
                        Form2.chiffre2.Text = chiffre1d
                    Else
                        Form2.chiffre1.Text = chiffre1d
                        Form2.chiffre2.Text = chiffre2g
                    End If
                    Form2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        Form2.chiffre1.Text = chiffre2g
                        Form2.chiffre2.Text = chiffre1d
                    Else
                        Form2.chiffre1.Text = chiffre1d
                        Form2.chiffre2.Text = chiffre2g
                    End If
                    Form2.signe1.Text = ":"
                End If
                ' Second row pairs the left neighbour's number with this piece's g number, because
                ' those two sides touch.
                If trd2 = 1 Then

                    If operation = 1 Then
                        Form2.chiffre3.Text = chiffre3d
                        Form2.chiffre4.Text = chiffre1g
                        Form2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Form2.chiffre3.Text = chiffre3d
                            Form2.chiffre4.Text = chiffre1g
                        Else
                            Form2.chiffre3.Text = chiffre1g
                            Form2.chiffre4.Text = chiffre3d
                        End If
                        Form2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Form2.chiffre3.Text = chiffre3d
                            Form2.chiffre4.Text = chiffre1g
                        Else
                            Form2.chiffre3.Text = chiffre1g
                            Form2.chiffre4.Text = chiffre3d
                        End If
                        Form2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Form2.chiffre3.Text = chiffre3d
                            Form2.chiffre4.Text = chiffre1g
                        Else
                            Form2.chiffre3.Text = chiffre1g
                            Form2.chiffre4.Text = chiffre3d
                        End If
                        Form2.signe2.Text = ":"
                    End If
                End If
                ' Third row uses chiffre4b from this pass's above check, paired with the h number
                ' 2.
                If trh2 = 1 Then

                    If operation = 1 Then
                        Form2.chiffre5.Text = chiffre4b
                        Form2.chiffre6.Text = chiffre1h
                        Form2.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            Form2.chiffre5.Text = chiffre4b
                            Form2.chiffre6.Text = chiffre1h
                        Else
                            Form2.chiffre5.Text = chiffre1h
                            Form2.chiffre6.Text = chiffre4b
                        End If

                        Form2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            Form2.chiffre5.Text = chiffre4b
                            Form2.chiffre6.Text = chiffre1h
                        Else
                            Form2.chiffre5.Text = chiffre1h
                            Form2.chiffre6.Text = chiffre4b
                        End If
                        Form2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            Form2.chiffre5.Text = chiffre4b
                            Form2.chiffre6.Text = chiffre1h
                        Else
                            Form2.chiffre5.Text = chiffre1h
                            Form2.chiffre6.Text = chiffre4b
                        End If
                        Form2.signe3.Text = ":"
                    End If
                End If

                ' Missing rows get "/" placeholders and disabled answer boxes, as in the
                ' right-attachment window.
                If trd2 = 0 Then
                    Form2.chiffre3.Text = "/"
                    Form2.chiffre4.Text = "/"
                    Form2.resultat2.Text = "/"
                    Form2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    Form2.chiffre5.Text = "/"
                    Form2.chiffre6.Text = "/"
                    Form2.resultat3.Text = "/"
                    Form2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    Form2.total.Text = "/"
                    Form2.total.Enabled = False
                End If

                ' The labels are added only to rows that hold real operands.
                If chiffremultiple = 1 Then
                    Form2.m1.Text = nombrechiffre & " x"
                    Form2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        Form2.m3.Text = nombrechiffre & " x"
                        Form2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        Form2.m5.Text = nombrechiffre & " x"
                        Form2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third pass, run only when neither side attachment happened: the piece goes directly
        ' under a placed piece. The test accepts Top within 10 of ctrl.Top + 53 and Left within 10
        ' of ctrl.Left. For a candidate at Top 100, Left 200, that is Top 143 to 163 and Left 190
        ' to 210.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            'si une pièce est au-dessus
                            If ctrl.Enabled = False And triangle22_6.Top < socle1.Top - triangle1_1.Height Then

                                ' The candidate's b side faces this piece's h side, so it is
                                ' looked up with the "b" suffix and must carry colour 3 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle22_6.Top - ctrl.Top - 53 <= 10 And triangle22_6.Top - ctrl.Top - 53 >= -10 And triangle22_6.Left - ctrl.Left <= 10 And triangle22_6.Left - ctrl.Left >= -10 Then
                                    'si bonne couleur
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        ' Exact snap 53 pixels below the candidate, so the
                                        ' neighbour scans below can use strict equality.
                                        triangle22_6.Top = ctrl.Top + 53
                                        triangle22_6.Left = ctrl.Left
                                        triangle22_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        'retour à leur emplacement déclaré
                                        triangle22_6.Top = triangle22_1.Top
                                        triangle22_6.Left = triangle22_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            'on regarde alors les éléments situés à gauche du choix
            If trg3 = 1 Then
                ' Left neighbour at exactly Left - 30. Its d side must carry colour 2 or 4, and
                ' its number is paired with this piece's g number.
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle22_6.Left - 30 = ctrl2.Left And triangle22_6.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else 'si la bonne couleur n'est pas présente
                                            triangle22_6.Top = triangle22_1.Top
                                            triangle22_6.Left = triangle22_1.Left
                                            triangle22_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            'regarde si il y a quelque chose à droite
            If trg3 = 1 Then
                ' In this pass the third check is a right neighbour, not a piece above. It must
                ' sit at exactly Left + 30, its g side needs colour 1 or 4, and trh3 flags it.
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle22_6.Left + 30 = ctrl3.Left And triangle22_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            ' Kept for row 3, paired with this piece's d number 6.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle22_6.Top = triangle22_1.Top
                                            triangle22_6.Left = triangle22_1.Left
                                            triangle22_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' Overlap check for the below pass, with the same undo-and-leave rule.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle22_6.Top = ctrl4.Top And triangle22_6.Left = ctrl4.Left And ctrl4.Name <> "triangle22_6" Then
                                    triangle22_6.Enabled = True
                                    triangle22_6.Top = triangle22_1.Top
                                    triangle22_6.Left = triangle22_1.Left
                                    triangle22_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Row pairs for a below attachment: the candidate's b number against this piece's h
            ' number 2, then the left neighbour's d number against 5, then the right neighbour's g
            ' number against 6.
            If trg3 = 1 Then
                Form3 = New calculseul
                Form3.Show()
                If operation = 1 Then
                    Form3.chiffre1.Text = chiffre2b
                    Form3.chiffre2.Text = chiffre1h
                    Form3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        Form3.chiffre1.Text = chiffre2b
                        Form3.chiffre2.Text = chiffre1h
                    Else
                        Form3.chiffre1.Text = chiffre1h
                        Form3.chiffre2.Text = chiffre2b
                    End If
                    Form3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Form3.chiffre1.Text = chiffre2b
                        Form3.chiffre2.Text = chiffre1h
                    Else
                        Form3.chiffre1.Text = chiffre1h
                        Form3.chiffre2.Text = chiffre2b
                    End If
                    Form3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        Form3.chiffre1.Text = chiffre2b
                        Form3.chiffre2.Text = chiffre1h
                    Else
                        Form3.chiffre1.Text = chiffre1h
                        Form3.chiffre2.Text = chiffre2b
                    End If
                    Form3.signe1.Text = ":"
                End If
                If trd3 = 1 Then

                    If operation = 1 Then
                        Form3.chiffre3.Text = chiffre3d
                        Form3.chiffre4.Text = chiffre1g
                        Form3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Form3.chiffre3.Text = chiffre3d
                            Form3.chiffre4.Text = chiffre1g
                        Else
                            Form3.chiffre3.Text = chiffre1g
                            Form3.chiffre4.Text = chiffre3d
                        End If
                        Form3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Form3.chiffre3.Text = chiffre3d
                            Form3.chiffre4.Text = chiffre1g
                        Else
                            Form3.chiffre3.Text = chiffre1g
                            Form3.chiffre4.Text = chiffre3d
                        End If
                        Form3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Form3.chiffre3.Text = chiffre3d
                            Form3.chiffre4.Text = chiffre1g
                        Else
                            Form3.chiffre3.Text = chiffre1g
                            Form3.chiffre4.Text = chiffre3d
                        End If
                        Form3.signe2.Text = ":"
                    End If
                End If
                ' Third row uses the right neighbour's number chiffre4g, not chiffre4b as in the
                ' other two passes.
                If trh3 = 1 Then

                    If operation = 1 Then
                        Form3.chiffre5.Text = chiffre4g
                        Form3.chiffre6.Text = chiffre1d
                        Form3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            Form3.chiffre5.Text = chiffre4g
                            Form3.chiffre6.Text = chiffre1d
                        Else
                            Form3.chiffre5.Text = chiffre1d
                            Form3.chiffre6.Text = chiffre4g
                        End If
                        Form3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Form3.chiffre5.Text = chiffre4g
                            Form3.chiffre6.Text = chiffre1d
                        Else
                            Form3.chiffre5.Text = chiffre1d
                            Form3.chiffre6.Text = chiffre4g
                        End If
                        Form3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            Form3.chiffre5.Text = chiffre4g
                            Form3.chiffre6.Text = chiffre1d
                        Else
                            Form3.chiffre5.Text = chiffre1d
                            Form3.chiffre6.Text = chiffre4g
                        End If
                        Form3.signe3.Text = ":"
                    End If
                End If
                ' Placeholders and disabled boxes for rows without a neighbour.
                If trd3 = 0 Then
                    Form3.chiffre3.Text = "/"
                    Form3.chiffre4.Text = "/"
                    Form3.resultat2.Text = "/"
                    Form3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    Form3.chiffre5.Text = "/"
                    Form3.chiffre6.Text = "/"
                    Form3.resultat3.Text = "/"
                    Form3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    Form3.total.Text = "/"
                    Form3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    Form3.m1.Text = nombrechiffre & " x"
                    Form3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        Form3.m3.Text = nombrechiffre & " x"
                        Form3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        Form3.m5.Text = nombrechiffre & " x"
                        Form3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Reached when no pass attached the piece and no failure path had already left. The piece
        ' goes back to triangle22_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle22_6.Top = triangle22_1.Top
            triangle22_6.Left = triangle22_1.Left
        End If

        ' One successful attachment adds exactly one to the count. compteur shows the new value,
        ' which is converted to text implicitly under Option Strict Off.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

	End Sub


End Class
