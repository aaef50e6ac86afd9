' Handles the mouse release on the tile triangle34_5 inside Panel1. The right button swaps it for
' triangle34_6; any other button tries to fit it against a tile already on the board, first to the
' right of one, then to the left, then above. Each check reads a code through couleur_triangle and
' a number through chiffrage, both of which work through shared form fields (couleur1 to couleur,
' chiffre to chiffreg, chiffred or chiffreh). A code mismatch or an overlap sends the tile back to
' triangle34_2's position. Otherwise a calculseul form opens with one exercise for each pair of
' touching edges, and compteurtriangle goes up by one.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class jeua4
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Three placement attempts run in a fixed order, each with its own flag (trg1, trg2, trg3). An
	''' attempt only runs when the earlier ones found no anchor tile, so at most one of them leads
	''' to a calculseul form.
	''' </summary>
	Private Sub triangle34_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_5.MouseUpEvent
		' Right button swaps this tile for triangle34_6, shown and raised in front. The placement
		' checks below do not run afterwards.
		If e.button = 2 Then
			triangle34_5.Visible = False
			triangle34_6.Visible = True
			triangle34_6.BringToFront()
			Exit Sub
		End If
		' Only the left button clears _mouseDown. Any button other than the right one still runs
		' the placement checks below.
		If e.button = 1 Then
			_mouseDown = False
		End If
		' All nine flags are cleared on each release, because the blocks below decide what to do
		' only by testing them. Left over from an earlier drop, they would open the form or count
		' a placement that did not happen.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		' These are this tile's own numbers for its left, right and bottom edges. Each one is
		' paired with the matching number of the tile it touches when the exercise is built.
		chiffre1g = 3
		chiffre1d = 2
		chiffre1b = 8
		' Candidate anchors are looked up by name, triangle1_2 through triangle61_6 with even
		' suffixes only. Each name costs a full pass over Panel1.Controls, so one drop makes 183
		' passes per scan.
		For a = 1 To 61
			For b = 2 To 6 Step 2
				triangle = "triangle" & CStr(a) & "_" & CStr(b)
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' Only disabled tiles can act as anchors, and only those whose Top lies
						' more than one tile height above socle1's Top.
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
							' Mid from position 9 drops the eight letters of "triangle". For
							' example "triangle12_4" gives "12_4", so couleur1 becomes
							' "coul12_4d". couleur_triangle is then called, and couleur is read
							' after it.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()
							' The tile must be within 10 px vertically of the anchor, and its Left
							' within 10 px of the anchor's Left + 30. For example, with an anchor
							' Left of 100 and a dropped Left of 135, 135 - 130 = 5 is in range, so
							' the tile snaps to Left 130.
							If triangle34_5.Top - ctrl.Top <= 10 And triangle34_5.Top - ctrl.Top >= -10 And triangle34_5.Left - (ctrl.Left + 30) <= 10 And triangle34_5.Left - (ctrl.Left + 30) >= -10 Then
								'commencer par à droite
								If couleur = 3 Or couleur = 4 Then
									' Only couleur 3 or 4 is accepted here. chiffrage turns the
									' same key into chiffred, which is kept as the anchor's number
									' for this tile's left edge.
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									chiffrage()
									chiffre2d = chiffred
									' The tile snaps to exact coordinates because the neighbour
									' scans below use exact equality, not a tolerance.
									triangle34_5.Top = ctrl.Top
									triangle34_5.Left = ctrl.Left + 30
									' Disabling the tile marks it as placed. Every scan in this
									' handler treats other tiles the same way.
									triangle34_5.Enabled = False
									trg1 = 1
								Else
									' On a code mismatch the tile returns to triangle34_2's
									' position, and the handler ends without counting anything.
									triangle34_5.Top = triangle34_2.Top
									triangle34_5.Left = triangle34_2.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next ctrl
			Next b
		Next a
		
		' Now that the tile is anchored on its left, this scan looks for a placed tile touching
		' its right side.
		If trg1 = 1 Then
			
			For c = 1 To 61
				For d = 2 To 6 Step 2
					triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								' The neighbour must sit exactly 30 px to the right at the same
								' Top. This only lines up because of the snap above.
								If triangle34_5.Left + 30 = ctrl2.Left And triangle34_5.Top = ctrl2.Top Then
									' The neighbour's left-edge code must be 2 or 4. A mismatch
									' undoes the whole placement, which includes enabling the tile
									' again.
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										triangle34_5.Top = triangle34_2.Top
										triangle34_5.Left = triangle34_2.Left
										triangle34_5.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl2
				Next d
			Next c
			
		End If
		
		' This scan looks for a placed tile directly below, 53 px lower at the same Left. Its code
		' must be 1 or 4.
		If trg1 = 1 Then
			
			For f = 1 To 61
				For g = 2 To 6 Step 2
					triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								couleur_triangle()
								If triangle34_5.Top + 53 = ctrl3.Top And triangle34_5.Left = ctrl3.Left Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
										chiffrage()
										' This number is later shown against chiffre1b, this
										' tile's bottom number.
										chiffre4h = chiffreh
										trh1 = 1
									Else
										triangle34_5.Top = triangle34_2.Top
										triangle34_5.Left = triangle34_2.Left
										triangle34_5.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl3
				Next g
			Next f
		End If
		
		' The overlap check scans only odd-suffix names. It excludes this tile's own name, because
		' "triangle34_5" fits the pattern and would always match itself. The check also runs when
		' nothing snapped, and then it compares the dropped position as it is.
		For h = 1 To 61
			For i = 1 To 5 Step 2
				triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							' Only an exact position match counts as an overlap. The tile is then
							' re-enabled and sent back.
							If triangle34_5.Top = ctrl4.Top And triangle34_5.Left = ctrl4.Left And ctrl4.Name <> "triangle34_5" Then
								triangle34_5.Enabled = True
								triangle34_5.Top = triangle34_2.Top
								triangle34_5.Left = triangle34_2.Left
								triangle34_5.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next ctrl4
			Next i
		Next h
		
		' A new calculseul form is created and shown for each successful placement. Its fields are
		' filled in after Show.
		If trg1 = 1 Then
			Dim calcul As New calculseul
			calcul.Show()
			
			' The value of operation picks the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4
			' gives ":".
			If operation = 1 Then
				calcul.chiffre1.Text = CStr(chiffre2d)
				calcul.chiffre2.Text = CStr(chiffre1g)
				calcul.signe1.Text = "+"
			ElseIf operation = 2 Then 
				' For subtraction the larger number comes first. For example, 5 and 3 give "5 -
				' 3". With equal numbers the else branch runs, and both orders read the same.
				If chiffre2d > chiffre1g Then
					calcul.chiffre1.Text = CStr(chiffre2d)
					calcul.chiffre2.Text = CStr(chiffre1g)
				Else
					calcul.chiffre1.Text = CStr(chiffre1g)
					calcul.chiffre2.Text = CStr(chiffre2d)
				End If
				calcul.signe1.Text = "-"
			ElseIf operation = 3 Then 
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd + 1) is always 1 or 2. The two
                ' factors therefore appear in a random order.
                Randomize()
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calcul.chiffre1.Text = CStr(chiffre2d)
                    calcul.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul.chiffre1.Text = CStr(chiffre1g)
                    calcul.chiffre2.Text = CStr(chiffre2d)
                End If
				calcul.signe1.Text = "x"
			ElseIf operation = 4 Then 
				' Division uses the same rule as subtraction: the larger number goes first.
				If chiffre2d > chiffre1g Then
					calcul.chiffre1.Text = CStr(chiffre2d)
					calcul.chiffre2.Text = CStr(chiffre1g)
				Else
					calcul.chiffre1.Text = CStr(chiffre1g)
					calcul.chiffre2.Text = CStr(chiffre2d)
				End If
				calcul.signe1.Text = ":"
			End If
			' The second row pairs the right-hand neighbour's left number (chiffre3g) with this
			' tile's right number (chiffre1d).
			If trd1 = 1 Then
				If operation = 1 Then
					calcul.chiffre3.Text = CStr(chiffre3g)
					calcul.chiffre4.Text = CStr(chiffre1d)
					calcul.signe2.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre3g > chiffre1d Then
						calcul.chiffre3.Text = CStr(chiffre3g)
						calcul.chiffre4.Text = CStr(chiffre1d)
					Else
						calcul.chiffre3.Text = CStr(chiffre1d)
						calcul.chiffre4.Text = CStr(chiffre3g)
					End If
					calcul.signe2.Text = "-"
				ElseIf operation = 3 Then 
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcul.chiffre3.Text = CStr(chiffre3g)
                        calcul.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul.chiffre3.Text = CStr(chiffre1d)
                        calcul.chiffre4.Text = CStr(chiffre3g)
                    End If
					calcul.signe2.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre3g > chiffre1d Then
						calcul.chiffre3.Text = CStr(chiffre3g)
						calcul.chiffre4.Text = CStr(chiffre1d)
					Else
						calcul.chiffre3.Text = CStr(chiffre1d)
						calcul.chiffre4.Text = CStr(chiffre3g)
					End If
					calcul.signe2.Text = ":"
				End If
			End If
			' The third row pairs the number from the tile below (chiffre4h) with this tile's
			' bottom number (chiffre1b).
			If trh1 = 1 Then
				If operation = 1 Then
					calcul.chiffre5.Text = CStr(chiffre4h)
					calcul.chiffre6.Text = CStr(chiffre1b)
					calcul.signe3.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre4h > chiffre1b Then
						calcul.chiffre5.Text = CStr(chiffre4h)
						calcul.chiffre6.Text = CStr(chiffre1b)
					Else
						calcul.chiffre5.Text = CStr(chiffre1b)
						calcul.chiffre6.Text = CStr(chiffre4h)
					End If
					calcul.signe3.Text = "-"
				ElseIf operation = 3 Then 
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcul.chiffre5.Text = CStr(chiffre4h)
                        calcul.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calcul.chiffre5.Text = CStr(chiffre1b)
                        calcul.chiffre6.Text = CStr(chiffre4h)
                    End If
					calcul.signe3.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre4h > chiffre1b Then
						calcul.chiffre5.Text = CStr(chiffre4h)
						calcul.chiffre6.Text = CStr(chiffre1b)
					Else
						calcul.chiffre5.Text = CStr(chiffre1b)
						calcul.chiffre6.Text = CStr(chiffre4h)
					End If
					calcul.signe3.Text = ":"
				End If
			End If
			' When there is no right-hand neighbour, the row shows "/" and its result box is
			' disabled, so only real pairs can be answered.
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
			' The total is disabled only when both extra rows are missing. With one extra row it
			' stays active.
			If trd1 = 0 And trh1 = 0 Then
				calcul.total.Text = "/"
				calcul.total.Enabled = False
			End If
			' When chiffremultiple is 1, every active row's labels get a prefix of nombrechiffre
			' followed by " x". Rows that show "/" are not given the prefix.
			If chiffremultiple = 1 Then
				calcul.m1.Text = CStr(nombrechiffre) & " " & "x"
				calcul.m2.Text = CStr(nombrechiffre) & " " & "x"
				If trd1 = 1 Then
					calcul.m3.Text = CStr(nombrechiffre) & " " & "x"
					calcul.m4.Text = CStr(nombrechiffre) & " " & "x"
				End If
				If trh1 = 1 Then
					calcul.m5.Text = CStr(nombrechiffre) & " " & "x"
					calcul.m6.Text = CStr(nombrechiffre) & " " & "x"
				End If
			End If
		End If
		' This is the second attempt, which runs only when no anchor was found on the tile's left.
		' It mirrors the first attempt: the tile is placed to the left of an anchor, so the
		' anchor's left edge meets this tile's right edge.
		If trg1 = 0 Then
			
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & CStr(a) & "_" & CStr(b)
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							' The same anchor rule applies here: the tile must be disabled and
							' higher than socle1 by more than a tile height.
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()
								' Here the target Left is the anchor's Left - 30. For example,
								' with an anchor at 200 and a drop at 176, 176 - 170 = 6 is in
								' range, so the tile snaps to 170.
								If triangle34_5.Top - ctrl.Top <= 10 And triangle34_5.Top - ctrl.Top >= -10 And triangle34_5.Left - (ctrl.Left - 30) <= 10 And triangle34_5.Left - (ctrl.Left - 30) >= -10 Then
									'commencer par à gauche
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										chiffre2g = chiffreg
										triangle34_5.Top = ctrl.Top
										triangle34_5.Left = ctrl.Left - 30
										triangle34_5.Enabled = False
										trg2 = 1
										' gauche is set only by this branch. It is not reset at
										' the start of the handler.
										gauche = 1
									Else
										triangle34_5.Top = triangle34_2.Top
										triangle34_5.Left = triangle34_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			
			If trg2 = 1 Then
				
				' This scan looks for a placed tile exactly 30 px to the left. Its right-edge code
				' must be 3 or 4, and its number goes into chiffre3d.
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle34_5.Left - 30 = ctrl2.Left And triangle34_5.Top = ctrl2.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle34_5.Top = triangle34_2.Top
											triangle34_5.Left = triangle34_2.Left
											triangle34_5.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl2
					Next d
				Next c
				
			End If
			
			' The check for a tile below works as in the first attempt, but sets trh2.
			If trg2 = 1 Then
				
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
									couleur_triangle()
									If triangle34_5.Top + 53 = ctrl3.Top And triangle34_5.Left = ctrl3.Left Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
											chiffrage()
											chiffre4h = chiffreh
											trh2 = 1
										Else
											triangle34_5.Top = triangle34_2.Top
											triangle34_5.Left = triangle34_2.Left
											triangle34_5.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If
			
			' The same overlap check is repeated after the leftward snap.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle34_5.Top = ctrl4.Top And triangle34_5.Left = ctrl4.Left And ctrl4.Name <> "triangle34_5" Then
									triangle34_5.Enabled = True
									triangle34_5.Top = triangle34_2.Top
									triangle34_5.Left = triangle34_2.Left
									triangle34_5.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h
			
			' The form rows are built as in the first attempt. Row one pairs chiffre2g with
			' chiffre1d, row two pairs chiffre3d with chiffre1g, and row three pairs chiffre4h
			' with chiffre1b.
			If trg2 = 1 Then
				Dim calcul As New calculseul
				calcul.Show()
				
				If operation = 1 Then
					calcul.chiffre1.Text = CStr(chiffre2g)
					calcul.chiffre2.Text = CStr(chiffre1d)
					calcul.signe1.Text = "+"
				ElseIf operation = 2 Then 
					' Subtraction still puts the larger number first, now comparing the anchor's
					' number with this tile's right number.
					If chiffre2g > chiffre1d Then
						calcul.chiffre1.Text = CStr(chiffre2g)
						calcul.chiffre2.Text = CStr(chiffre1d)
					Else
						calcul.chiffre1.Text = CStr(chiffre1d)
						calcul.chiffre2.Text = CStr(chiffre2g)
					End If
					calcul.signe1.Text = "-"
				ElseIf operation = 3 Then 
                    ' The factor order is random here too, because mul is 1 or 2.
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcul.chiffre1.Text = CStr(chiffre2g)
                        calcul.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul.chiffre1.Text = CStr(chiffre1d)
                        calcul.chiffre2.Text = CStr(chiffre2g)
                    End If
					calcul.signe1.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre2g > chiffre1d Then
						calcul.chiffre1.Text = CStr(chiffre2g)
						calcul.chiffre2.Text = CStr(chiffre1d)
					Else
						calcul.chiffre1.Text = CStr(chiffre1d)
						calcul.chiffre2.Text = CStr(chiffre2g)
					End If
					calcul.signe1.Text = ":"
				End If
				
				' The left-hand neighbour's right number meets this tile's left number.
				If trd2 = 1 Then
					If operation = 1 Then
						calcul.chiffre3.Text = CStr(chiffre3d)
						calcul.chiffre4.Text = CStr(chiffre1g)
						calcul.signe2.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre3d > chiffre1g Then
							calcul.chiffre3.Text = CStr(chiffre3d)
							calcul.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul.chiffre3.Text = CStr(chiffre1g)
							calcul.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul.signe2.Text = "-"
					ElseIf operation = 3 Then 
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calcul.chiffre3.Text = CStr(chiffre3d)
                            calcul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul.chiffre3.Text = CStr(chiffre1g)
                            calcul.chiffre4.Text = CStr(chiffre3d)
                        End If
						calcul.signe2.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre3d > chiffre1g Then
							calcul.chiffre3.Text = CStr(chiffre3d)
							calcul.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul.chiffre3.Text = CStr(chiffre1g)
							calcul.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul.signe2.Text = ":"
					End If
				End If
				If trh2 = 1 Then
					If operation = 1 Then
						calcul.chiffre5.Text = CStr(chiffre4h)
						calcul.chiffre6.Text = CStr(chiffre1b)
						calcul.signe3.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre4h > chiffre1b Then
							calcul.chiffre5.Text = CStr(chiffre4h)
							calcul.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul.chiffre5.Text = CStr(chiffre1b)
							calcul.chiffre6.Text = CStr(chiffre4h)
						End If
						calcul.signe3.Text = "-"
					ElseIf operation = 3 Then 
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calcul.chiffre5.Text = CStr(chiffre4h)
                            calcul.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul.chiffre5.Text = CStr(chiffre1b)
                            calcul.chiffre6.Text = CStr(chiffre4h)
                        End If
						calcul.signe3.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre4h > chiffre1b Then
							calcul.chiffre5.Text = CStr(chiffre4h)
							calcul.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul.chiffre5.Text = CStr(chiffre1b)
							calcul.chiffre6.Text = CStr(chiffre4h)
						End If
						calcul.signe3.Text = ":"
					End If
				End If
				' Missing rows are shown as "/" and disabled, as in the first attempt.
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
				If trd2 = 0 And trh2 = 0 Then
					calcul.total.Text = "/"
					calcul.total.Enabled = False
				End If
				' The nombrechiffre prefix is applied to active rows only.
				If chiffremultiple = 1 Then
					calcul.m1.Text = CStr(nombrechiffre) & " " & "x"
					calcul.m2.Text = CStr(nombrechiffre) & " " & "x"
					If trd2 = 1 Then
						calcul.m3.Text = CStr(nombrechiffre) & " " & "x"
						calcul.m4.Text = CStr(nombrechiffre) & " " & "x"
					End If
					If trh2 = 1 Then
						calcul.m5.Text = CStr(nombrechiffre) & " " & "x"
						calcul.m6.Text = CStr(nombrechiffre) & " " & "x"
					End If
				End If
			End If
		End If
		
		' This is the third attempt, which runs only when neither side anchor was found. The tile
		' is placed above an anchor, so the anchor's "h" number meets this tile's bottom number.
		If trg1 = 0 And trg2 = 0 Then
			
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & CStr(a) & "_" & CStr(b)
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
								couleur_triangle()
								' The dropped Top must be within 10 px of the anchor's Top - 53.
								' For example, with an anchor Top of 200 and a drop at 150, 150 -
								' 200 + 53 = 3 is in range, so the tile snaps to 147. Left must
								' also be within 10 px of the anchor's Left.
								If triangle34_5.Top - ctrl.Top + 53 <= 10 And triangle34_5.Top - ctrl.Top + 53 >= -10 And triangle34_5.Left - ctrl.Left <= 10 And triangle34_5.Left - ctrl.Left >= -10 Then
									' The anchor's code must be 1 or 4. Its number goes into
									' chiffre2h.
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "h"
										chiffrage()
										chiffre2h = chiffreh
										triangle34_5.Top = ctrl.Top - 53
										triangle34_5.Left = ctrl.Left
										triangle34_5.Enabled = False
										trg3 = 1
									Else
										triangle34_5.Top = triangle34_2.Top
										triangle34_5.Left = triangle34_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			
			' After the upward snap, this scan looks for a left-hand neighbour. Its right-edge
			' code must be 3 or 4.
			If trg3 = 1 Then
				
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle34_5.Left - 30 = ctrl2.Left And triangle34_5.Top = ctrl2.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle34_5.Top = triangle34_2.Top
											triangle34_5.Left = triangle34_2.Left
											triangle34_5.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl2
					Next d
				Next c
				
			End If
			
			' This scan looks for a right-hand neighbour. Its code must be 2 or 4, and a match
			' sets the same trd3 flag as the left-hand scan.
			If trg3 = 1 Then
				
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()
									If triangle34_5.Left + 30 = ctrl3.Left And triangle34_5.Top = ctrl3.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											chiffrage()
											chiffre3g = chiffreg
											trd3 = 1
										Else
											triangle34_5.Top = triangle34_2.Top
											triangle34_5.Left = triangle34_2.Left
											triangle34_5.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If
			
			' The overlap check runs a third time, against the position above the anchor.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle34_5.Top = ctrl4.Top And triangle34_5.Left = ctrl4.Left And ctrl4.Name <> "triangle34_5" Then
									triangle34_5.Enabled = True
									triangle34_5.Top = triangle34_2.Top
									triangle34_5.Left = triangle34_2.Left
									triangle34_5.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h
			
			' In this form, row one pairs the anchor's number (chiffre2h) with this tile's bottom
			' number (chiffre1b).
			If trg3 = 1 Then
				Dim calcul As New calculseul
				calcul.Show()
				
				If operation = 1 Then
					calcul.chiffre1.Text = CStr(chiffre2h)
					calcul.chiffre2.Text = CStr(chiffre1b)
					calcul.signe1.Text = "+"
				ElseIf operation = 2 Then 
					' As before, subtraction puts the larger of the two numbers first.
					If chiffre2h > chiffre1b Then
						calcul.chiffre1.Text = CStr(chiffre2h)
						calcul.chiffre2.Text = CStr(chiffre1b)
					Else
						calcul.chiffre1.Text = CStr(chiffre1b)
						calcul.chiffre2.Text = CStr(chiffre2h)
					End If
					calcul.signe1.Text = "-"
				ElseIf operation = 3 Then 
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcul.chiffre1.Text = CStr(chiffre2h)
                        calcul.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calcul.chiffre1.Text = CStr(chiffre1b)
                        calcul.chiffre2.Text = CStr(chiffre2h)
                    End If
					calcul.signe1.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre2h > chiffre1b Then
						calcul.chiffre1.Text = CStr(chiffre2h)
						calcul.chiffre2.Text = CStr(chiffre1b)
					Else
						calcul.chiffre1.Text = CStr(chiffre1b)
						calcul.chiffre2.Text = CStr(chiffre2h)
					End If
					calcul.signe1.Text = ":"
				End If
				
				' Row two pairs chiffre3d with this tile's left number, chiffre1g.
				If trd3 = 1 Then
					If operation = 1 Then
						calcul.chiffre3.Text = CStr(chiffre3d)
						calcul.chiffre4.Text = CStr(chiffre1g)
						calcul.signe2.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre3d > chiffre1g Then
							calcul.chiffre3.Text = CStr(chiffre3d)
							calcul.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul.chiffre3.Text = CStr(chiffre1g)
							calcul.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul.signe2.Text = "-"
					ElseIf operation = 3 Then 
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calcul.chiffre3.Text = CStr(chiffre3d)
                            calcul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul.chiffre3.Text = CStr(chiffre1g)
                            calcul.chiffre4.Text = CStr(chiffre3d)
                        End If
						calcul.signe2.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre3d > chiffre1g Then
							calcul.chiffre3.Text = CStr(chiffre3d)
							calcul.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul.chiffre3.Text = CStr(chiffre1g)
							calcul.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul.signe2.Text = ":"
					End If
				End If
				If trh3 = 1 Then
					If operation = 1 Then
						calcul.chiffre5.Text = CStr(chiffre4h)
						calcul.chiffre6.Text = CStr(chiffre1b)
						calcul.signe3.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre4h > chiffre1b Then
							calcul.chiffre5.Text = CStr(chiffre4h)
							calcul.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul.chiffre5.Text = CStr(chiffre1b)
							calcul.chiffre6.Text = CStr(chiffre4h)
						End If
						calcul.signe3.Text = "-"
					ElseIf operation = 3 Then 
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calcul.chiffre5.Text = CStr(chiffre4h)
                            calcul.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul.chiffre5.Text = CStr(chiffre1b)
                            calcul.chiffre6.Text = CStr(chiffre4h)
                        End If
						calcul.signe3.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre4h > chiffre1b Then
							calcul.chiffre5.Text = CStr(chiffre4h)
							calcul.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul.chiffre5.Text = CStr(chiffre1b)
							calcul.chiffre6.Text = CStr(chiffre4h)
						End If
						calcul.signe3.Text = ":"
					End If
				End If
				' Rows whose flag is still 0 show "/" and are disabled.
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
				If trd3 = 0 And trh3 = 0 Then
					calcul.total.Text = "/"
					calcul.total.Enabled = False
				End If
				' The prefix rule is the same as in the other two attempts.
				If chiffremultiple = 1 Then
					calcul.m1.Text = CStr(nombrechiffre) & " " & "x"
					calcul.m2.Text = CStr(nombrechiffre) & " " & "x"
					If trd3 = 1 Then
						calcul.m3.Text = CStr(nombrechiffre) & " " & "x"
						calcul.m4.Text = CStr(nombrechiffre) & " " & "x"
					End If
					If trh3 = 1 Then
						calcul.m5.Text = CStr(nombrechiffre) & " " & "x"
						calcul.m6.Text = CStr(nombrechiffre) & " " & "x"
					End If
				End If
			End If
		End If
		
		' A placement is counted only when one of the three attempts snapped the tile and no later
		' check sent it back, since every rejection leaves through Exit Sub before this point.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle += 1
			compteur.Text = CStr(compteurtriangle)
		End If
		' When no anchor was found at all, the tile goes back to triangle34_2's position without
		' being disabled.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle34_5.Top = triangle34_2.Top
			triangle34_5.Left = triangle34_2.Left
		End If
	End Sub
End Class
