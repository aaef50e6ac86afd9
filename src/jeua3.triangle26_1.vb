' Handles the release of the draggable triangle26_1 piece on Panel1. A button-2 release swaps it
' for triangle26_2. Any other release tries up to three snaps against pieces already placed, which
' the code marks as disabled: first 30 pixels to the right of a neighbour, then 30 pixels to its
' left, then 53 pixels above it. Each snap checks side colours through couleur_triangle and side
' numbers through chiffrage, rejects any overlap with another placed piece, and opens a calculseul
' window with one to three number pairs for the current operation. Shared form fields carry the
' data: couleur1 and chiffre must be set before each helper call, and couleur and
' chiffreg/chiffred/chiffreh are read right after it. Any rejection sends triangle26_1 back to
' triangle26_2's position and leaves the sub, and only a successful snap raises compteurtriangle.
Option Strict Off
Option Explicit On

Partial Public Class jeua3
	Inherits System.Windows.Forms.Form
	Private Sub triangle26_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_1.MouseUpEvent
		' One calculseul window per snap attempt. At most one is created per release, because the
		' second attempt runs only when the first did not snap and the third only when neither
		' earlier attempt snapped.
		Dim calcul, calcul2, calcul3 As calculseul
		' Button 2 never tries a placement: triangle26_1 is hidden and triangle26_2 is shown on
		' top in its place, and the sub ends before any flag or position changes.
		If e.button = 2 Then
            triangle26_1.Visible = False
            triangle26_2.Visible = True
            triangle26_2.BringToFront()
            Exit Sub
        End If
        ' Releasing button 1 clears the shared _mouseDown field. Any other button also falls
        ' through to the placement tests below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags are form fields, so each release resets them. The window filling and the
        ' final counter test read them, and a value left over from an earlier drop would add rows
        ' or count a snap that never happened. The digit selects the attempt (1, 2, 3), and the
        ' letter after "tr" selects the row.
        trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		' This piece's own numbers for its three sides. Each pair in the calculseul window sets
		' one of these against the number read from the touching side of a neighbour.
		chiffre1g = 8
		chiffre1d = 5
		chiffre1b = 4
		' First attempt: each of 61 × 3 = 183 names (suffixes _2, _4 and _6) is matched by
		' scanning every control in Panel1. Only disabled controls count as placed neighbours, and
		' here only those whose Top is above socle1.Top minus one piece height.
		For a = 1 To 61 'gauche
			For b = 2 To 6 Step 2
				triangle = "triangle" & a & "_" & b
				' ctrl is late-bound under Option Strict Off, so Name, Enabled, Top and Left are
				' resolved at run time. Panel1.Controls holds only the panel's direct children.
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
							' Mid from position 9 drops the eight letters of "triangle", so for
							' "triangle26_2" couleur1 becomes "coul26_2d". couleur1 has to be set
							' before couleur_triangle is called, and couleur is read only after
							' that call.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							Call couleur_triangle()
							' Snap test with a tolerance of ±10 pixels on both axes around the
							' point 30 pixels right of the neighbour. Example: a neighbour at Left
							' 100, Top 200 and a drop at Left 137, Top 195 give 137 - 130 = 7 and
							' 195 - 200 = -5, both in range, so the piece snaps to Left 130, Top
							' 200.
							If triangle26_1.Top - ctrl.Top <= 10 And triangle26_1.Top - ctrl.Top >= -10 And triangle26_1.Left - (ctrl.Left + 30) <= 10 And triangle26_1.Left - (ctrl.Left + 30) >= -10 Then
								' Only colour codes 2 and 4 on the neighbour's d side accept this
								' placement. Code 4 is accepted by every side test in this
								' handler, while 1, 2 and 3 each match only one side letter.
								If couleur = 2 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									' chiffre gets the same side name before chiffrage runs, and
									' the number left in chiffred is copied at once into
									' chiffre2d, the field read when the window is filled.
									Call chiffrage()
									chiffre2d = chiffred
									triangle26_1.Top = ctrl.Top
									triangle26_1.Left = (ctrl.Left + 30)
									' Disabling triangle26_1 marks it as placed, the same state
									' all the scans use to recognise neighbours. The rejection
									' paths that follow a snap set it back to True.
									triangle26_1.Enabled = False
									trg1 = 1
								Else
									' A colour mismatch next to a neighbour sends the piece back
									' to triangle26_2's position and ends the handler. No window
									' opens and the counter is unchanged.
									triangle26_1.Top = triangle26_2.Top
									triangle26_1.Left = triangle26_2.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next ctrl
			Next b
		Next a
		' After the snap, neighbours are matched on exact coordinates, with no tolerance, because
		' triangle26_1 now sits on coordinates derived from the first neighbour. The right
		' neighbour must be exactly 30 pixels further right at the same Top, and its g side must
		' be colour 3 or 4.
		If trg1 = 1 Then
			For c = 1 To 61 'droite
				For d = 2 To 6 Step 2
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							' Unlike the snap scan, this neighbour scan applies no socle1 height
							' limit. Any disabled control at the exact spot is tested.
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								Call couleur_triangle()
								If triangle26_1.Left + 30 = ctrl2.Left And triangle26_1.Top = ctrl2.Top Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										Call chiffrage()
										chiffre3g = chiffreg
										' trd1 = 1 makes the second row of the window (chiffre3,
										' chiffre4) get filled instead of showing "/".
										trd1 = 1
									Else
										' A rejection after the snap must also re-enable
										' triangle26_1. Otherwise it would stay disabled, the
										' state that marks a placed piece, while sitting at its
										' home position.
										triangle26_1.Top = triangle26_2.Top
										triangle26_1.Left = triangle26_2.Left
										triangle26_1.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl2
				Next d
			Next c
		End If
		' The lower neighbour must be exactly 53 pixels lower at the same Left, with its h side in
		' colour 1 or 4. Its number goes to chiffre4h and fills the third row.
		If trg1 = 1 Then
			For f = 1 To 61 'haut
				For g = 2 To 6 Step 2
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								Call couleur_triangle()
								If triangle26_1.Top + 53 = ctrl3.Top And triangle26_1.Left = ctrl3.Left Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
										Call chiffrage()
										chiffre4h = chiffreh
										trh1 = 1
									Else
										triangle26_1.Top = triangle26_2.Top
										triangle26_1.Left = triangle26_2.Left
										triangle26_1.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl3
				Next g
			Next f
		End If
		' Overlap check over the odd suffixes _1, _3 and _5: any other placed piece at exactly the
		' same Top and Left rejects the drop. The name test excludes triangle26_1 itself, which
		' matches h = 26, i = 1 and is disabled after a snap. The check runs even when nothing
		' snapped, against the dropped position.
		For h = 1 To 61 'tte
			For i = 1 To 5 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							If triangle26_1.Top = ctrl4.Top And triangle26_1.Left = ctrl4.Left And ctrl4.Name <> "triangle26_1" Then
								triangle26_1.Enabled = True
								triangle26_1.Top = triangle26_2.Top
								triangle26_1.Left = triangle26_2.Left
								triangle26_1.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next ctrl4
			Next i
		Next h
		' The exercise is built only when this attempt snapped. Show is called before filling, so
		' the fields change on a window that is already visible.
		If trg1 = 1 Then
			calcul = New calculseul()
			calcul.Show()
			' operation chooses the sign: 1 '+', 2 '-', 3 'x', 4 ':'. For '-' and ':' the larger
			' number goes first, so chiffre2d = 3 and chiffre1g = 8 give "8 - 3", not "3 - 8". Any
			' other value leaves the first row unfilled.
			If operation = 1 Then
				calcul.chiffre1.Text = chiffre2d
				calcul.chiffre2.Text = chiffre1g
				calcul.signe1.Text = "+"
			ElseIf operation = 2 Then
				If chiffre2d > chiffre1g Then
					calcul.chiffre1.Text = chiffre2d
					calcul.chiffre2.Text = chiffre1g
				Else
					calcul.chiffre1.Text = chiffre1g
					calcul.chiffre2.Text = chiffre2d
				End If
				calcul.signe1.Text = "-"
			ElseIf operation = 3 Then
				Randomize()
				' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
				' or 2, each about half the time, which picks the operand order for 'x'. Randomize
				' reseeds from the system timer before each draw.
				mul = Int(2 * Rnd() + 1)
				If mul = 1 Then
					calcul.chiffre1.Text = chiffre2d
					calcul.chiffre2.Text = chiffre1g
				Else
					calcul.chiffre1.Text = chiffre1g
					calcul.chiffre2.Text = chiffre2d
				End If
				calcul.signe1.Text = "x"
			ElseIf operation = 4 Then
				If chiffre2d > chiffre1g Then
					calcul.chiffre1.Text = chiffre2d
					calcul.chiffre2.Text = chiffre1g
				Else
					calcul.chiffre1.Text = chiffre1g
					calcul.chiffre2.Text = chiffre2d
				End If
				calcul.signe1.Text = ":"
			End If
			' The second row applies the same operation rules to the right neighbour's chiffre3g
			' against this piece's chiffre1d.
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
					' Each 'x' row draws its own order, so two rows of the same window can show
					' their operands in different orders.
					Randomize()
					mul = Int(2 * Rnd() + 1)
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
			' The third row applies the same rules to the lower neighbour's chiffre4h against
			' chiffre1b.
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
					mul = Int(2 * Rnd() + 1)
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
			' A row without a matching neighbour shows "/" in every field, and its result control
			' is disabled so it takes no input. total is disabled only when both extra rows are
			' missing, so a single filled extra row keeps it active.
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
			If trd1 = 0 And trh1 = 0 Then
				calcul.total.Text = "/"
				calcul.total.Enabled = False
			End If
			' With chiffremultiple = 1 each operand of a filled row gets a prefix of nombrechiffre
			' followed by " x". For example, nombrechiffre 3 gives "3 x". m3 to m6 are set only
			' for rows that were filled.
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
        ' Second attempt, tried only when the first did not snap: the piece goes 30 pixels left of
        ' a placed neighbour, within the same ±10 tolerance. That neighbour's g side must be
        ' colour 3 or 4, and its number becomes chiffre2g, paired with chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61 'gauche
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle26_1.Top - ctrl.Top <= 10 And triangle26_1.Top - ctrl.Top >= -10 And triangle26_1.Left - (ctrl.Left - 30) <= 10 And triangle26_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle26_1.Top = ctrl.Top
                                        triangle26_1.Left = (ctrl.Left - 30)
                                        triangle26_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle26_1.Top = triangle26_2.Top
                                        triangle26_1.Left = triangle26_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' After this snap, the side test looks exactly 30 pixels left of triangle26_1 and
            ' reads a d side in colour 2 or 4 into chiffre3d. The result is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 'droite
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle26_1.Left - 30 = ctrl2.Left And triangle26_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle26_1.Top = triangle26_2.Top
                                            triangle26_1.Left = triangle26_2.Left
                                            triangle26_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The lower-neighbour test is the same as in the first attempt and also fills
            ' chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61 'haut
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle26_1.Top + 53 = ctrl3.Top And triangle26_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle26_1.Top = triangle26_2.Top
                                            triangle26_1.Left = triangle26_2.Left
                                            triangle26_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' The overlap rejection from the first attempt is repeated here, now against the
            ' position this attempt reached.
            For h = 1 To 61 'tte
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle26_1.Top = ctrl4.Top And triangle26_1.Left = ctrl4.Left And ctrl4.Name <> "triangle26_1" Then
                                    triangle26_1.Enabled = True
                                    triangle26_1.Top = triangle26_2.Top
                                    triangle26_1.Left = triangle26_2.Left
                                    triangle26_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' calcul2 mirrors the first window, pairing chiffre2g with chiffre1d and chiffre3d
            ' with chiffre1g. For example, operation 4 with chiffre2g = 2 and chiffre1d = 5 shows
            ' "5 : 2".
            If trg2 = 1 Then
                calcul2 = New calculseul()
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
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
        ' Third attempt, only when neither earlier attempt snapped: the piece goes 53 pixels above
        ' a placed neighbour whose h side must be colour 1 or 4. The tolerance adds 53 to the Top
        ' difference: a neighbour at Top 300 and a drop at Top 250 give 250 - 300 + 53 = 3, so the
        ' piece snaps to Top 247 at the neighbour's Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 'gauche
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle26_1.Top - ctrl.Top + 53 <= 10 And triangle26_1.Top - ctrl.Top + 53 >= -10 And triangle26_1.Left - ctrl.Left <= 10 And triangle26_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle26_1.Top = (ctrl.Top - 53)
                                        triangle26_1.Left = ctrl.Left
                                        triangle26_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle26_1.Top = triangle26_2.Top
                                        triangle26_1.Left = triangle26_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' The left-side test matches a neighbour exactly 30 pixels to the left at the same
            ' Top. It needs a d side in colour 2 or 4 and stores that number in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 'droite
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle26_1.Left - 30 = ctrl2.Left And triangle26_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle26_1.Top = triangle26_2.Top
                                            triangle26_1.Left = triangle26_2.Left
                                            triangle26_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' A neighbour exactly 30 pixels to the right at the same Top must have a g side in
            ' colour 3 or 4, or the piece goes home and is re-enabled.
            If trg3 = 1 Then
                For f = 1 To 61 'haut
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle26_1.Left + 30 = ctrl3.Left And triangle26_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle26_1.Top = triangle26_2.Top
                                            triangle26_1.Left = triangle26_2.Left
                                            triangle26_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' The same overlap rejection again, against the position reached by this third snap.
            For h = 1 To 61 'tte
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle26_1.Top = ctrl4.Top And triangle26_1.Left = ctrl4.Left And ctrl4.Name <> "triangle26_1" Then
                                    triangle26_1.Enabled = True
                                    triangle26_1.Top = triangle26_2.Top
                                    triangle26_1.Left = triangle26_2.Left
                                    triangle26_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' calcul3 pairs chiffre2h with chiffre1b on the first row and chiffre3d with chiffre1g
            ' on the second, using the same sign and ordering rules.
            If trg3 = 1 Then
                calcul3 = New calculseul()
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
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
                        mul = Int(2 * Rnd() + 1)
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
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' As in the other windows, rows without a neighbour get "/" and a disabled result
                ' control, and total is disabled only when both extra rows are empty.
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
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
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
        ' A snap on any attempt counts as one placed piece: compteurtriangle rises by one and is
        ' shown in compteur, so 4 becomes 5. Rejected drops leave earlier through Exit Sub and
        ' never reach this count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' Nothing snapped, so the piece returns to triangle26_2's position. Enabled is left as is
        ' here, since this path cleared it only when a snap occurred.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle26_1.Top = triangle26_2.Top
            triangle26_1.Left = triangle26_2.Left
        End If
    End Sub
End Class
