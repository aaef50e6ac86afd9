' Handles the mouse release on the triangle21_1 tile of jeua2: a right click swaps it for
' triangle21_2, and a left release tries to snap the tile against a disabled tile, which this code
' treats as already placed. Three placements are tried in order: to the right of such a tile, to
' its left, then above it. Each later one runs only when the earlier ones snapped nothing. After a
' snap, the edges that meet other placed tiles must pass a color test from couleur_triangle, their
' numbers come from chiffrage, and a calculseul form opens with up to three exercises pairing them
' with this tile's own numbers. A color mismatch or an overlap sends the tile back to
' triangle21_2's position, and the helpers exchange data with this handler only through shared
' fields.
Option Strict Off
Option Explicit On
Partial Public Class jeua2
	''' <summary>
	''' The handler keeps no locals of its own: flags, loop counters, control variables and name
	''' strings are all shared fields, so every value it needs is reset or rebuilt on each release.
	''' </summary>
	Private Sub triangle21_1_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_1.MouseUpEvent
		
		' A right click swaps this tile for triangle21_2. The placement logic below does not run
		' afterwards.
		If eventArgs.button = 2 Then
			triangle21_1.Visible = False
			triangle21_2.Visible = True
			' BringToFront raises triangle21_2 in Panel1's z-order so it draws above any tile it
			' overlaps.
			triangle21_2.BringToFront()
			Exit Sub
		End If
		
		' Only a left release clears the drag flag; a button other than 1 or 2 still runs all the
		' placement logic below.
		If eventArgs.button = 1 Then
			_mouseDown = False
		End If
		
		
		' The nine flags are reset on every release because the counter and return-home checks at
		' the end read them. trgN marks a snap by placement N, trdN a matching side neighbor and
		' trhN a matching neighbor below.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		
		' These are this tile's own numbers. chiffre1g is paired with a tile met on this tile's
		' left, chiffre1d with one on its right and chiffre1b with one below.
		chiffre1g = 5
		chiffre1d = 7
		chiffre1b = 2
		
		' Placement 1 puts this tile to the right of an anchor. Only even-suffixed names (_2, _4,
		' _6) are candidates, and Panel1.Controls is walked in full for each of the 183 names.
		For a = 1 To 61
			
			For b = 2 To 6 Step 2
				
				triangle = "triangle" & CStr(a) & "_" & CStr(b)
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' Only anchors lying more than one tile height above socle1 count. For
						' example, with socle1.Top 500 and a height of 53, only tiles with Top
						' below 447 qualify.
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
							' "triangle" has 8 characters, so Mid from position 9 returns the
							' index suffix, and the length 12 covers any suffix. For example,
							' triangle14_4 gives couleur1 = "coul14_4d".
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							' The test below relies on this call turning couleur1 into couleur. It
							' runs for every disabled candidate, even ones out of range.
							Call couleur_triangle()
							' The drop is accepted within 10 px either way of the spot 30 px right
							' of the anchor. For example, an anchor at (Top 100, Left 200) accepts
							' a drop at (105, 236), since the differences are 5 and 6.
							If triangle21_1.Top - ctrl.Top <= 10 And triangle21_1.Top - ctrl.Top >= -10 And triangle21_1.Left - (ctrl.Left + 30) <= 10 And triangle21_1.Left - (ctrl.Left + 30) >= -10 Then
								' The anchor's d edge must give couleur 2 or 4. The tile is still
								' enabled here, so a rejection only moves it home.
								If couleur = 2 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									' The result is copied into chiffre2d right away because the
									' next lookup reuses the shared chiffre and result fields.
									Call chiffrage()
									chiffre2d = chiffred
									' The snap sets the exact offset because the neighbor scans
									' below use exact equality, not a window. Disabling the tile
									' marks it as placed. The scan keeps going, so later anchors
									' are tested against the snapped position.
									triangle21_1.Top = ctrl.Top
									triangle21_1.Left = ctrl.Left + 30
									triangle21_1.Enabled = False
									trg1 = 1
								Else
									triangle21_1.Top = triangle21_2.Top
									triangle21_1.Left = triangle21_2.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next 
				
			Next 
			
		Next 
		
		' This scan looks for a placed tile exactly 30 px to the right, whose g edge now meets
		' this tile. For example, a tile at Left 230 needs a neighbor at Left 260 on the same Top,
		' with couleur 3 or 4.
		If trg1 = 1 Then
			For c = 1 To 61
				
				For d = 2 To 6 Step 2
					
					triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								Call couleur_triangle()
								If triangle21_1.Left + 30 = ctrl2.Left And triangle21_1.Top = ctrl2.Top Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										Call chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										' The snap already disabled the tile, so a rejection here
										' must re-enable it as well as send it home; otherwise it
										' would stay marked as placed.
										triangle21_1.Top = triangle21_2.Top
										triangle21_1.Left = triangle21_2.Left
										triangle21_1.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
					
				Next 
				
			Next 
		End If
		
		' This scan looks for a placed tile directly below, sharing Left and with a Top exactly 53
		' greater. Its h edge must give couleur 1 or 4, and its number goes into chiffre4h.
		If trg1 = 1 Then
			For f = 1 To 61
				
				For g = 2 To 6 Step 2
					
					triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								Call couleur_triangle()
								If triangle21_1.Top + 53 = ctrl3.Top And triangle21_1.Left = ctrl3.Left Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
										Call chiffrage()
										chiffre4h = chiffreh
										trh1 = 1
									Else
										triangle21_1.Top = triangle21_2.Top
										triangle21_1.Left = triangle21_2.Left
										triangle21_1.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
					
				Next 
				
			Next 
		End If
		
		
		' An odd-suffixed tile (_1, _3, _5) sitting exactly on this tile's spot aborts the drop.
		' The name test is needed because triangle21_1 is itself odd-suffixed and, once snapped,
		' disabled, so it would match itself. This check runs even when nothing snapped.
		For h = 1 To 61
			
			For i = 1 To 5 Step 2
				
				triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							If triangle21_1.Top = ctrl4.Top And triangle21_1.Left = ctrl4.Left And ctrl4.Name <> "triangle21_1" Then
								triangle21_1.Enabled = True
								triangle21_1.Top = triangle21_2.Top
								triangle21_1.Left = triangle21_2.Left
								triangle21_1.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next 
				
			Next 
			
		Next 
		
		' Each successful snap opens a new calculseul form. operation picks the exercise, matching
		' the sign written: 1 is +, 2 is -, 3 is x and 4 is :. Any other value leaves the row
		' unfilled.
		If trg1 = 1 Then
			Dim calc As New calculseul
			calc.Show()
			
			If operation = 1 Then
				calc.chiffre1.Text = CStr(chiffre2d)
				calc.chiffre2.Text = CStr(chiffre1g)
				calc.signe1.Text = "+"
			ElseIf operation = 2 Then 
				' Subtraction and division put the larger number first. For example, chiffre2d 3
				' and chiffre1g 5 give 5 - 3, and equal values put chiffre1g first.
				If chiffre2d > chiffre1g Then
					calc.chiffre1.Text = CStr(chiffre2d)
					calc.chiffre2.Text = CStr(chiffre1g)
				Else
					calc.chiffre1.Text = CStr(chiffre1g)
					calc.chiffre2.Text = CStr(chiffre2d)
				End If
				calc.signe1.Text = "-"
			ElseIf operation = 3 Then 
				Randomize()
				' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
				' or 2, choosing the multiplication order at random. Randomize reseeds from the
				' system timer each time.
				mul = Int((2 * Rnd()) + 1)
				If mul = 1 Then
					calc.chiffre1.Text = CStr(chiffre2d)
					calc.chiffre2.Text = CStr(chiffre1g)
				Else
					calc.chiffre1.Text = CStr(chiffre1g)
					calc.chiffre2.Text = CStr(chiffre2d)
				End If
				calc.signe1.Text = "x"
			ElseIf operation = 4 Then 
				If chiffre2d > chiffre1g Then
					calc.chiffre1.Text = CStr(chiffre2d)
					calc.chiffre2.Text = CStr(chiffre1g)
				Else
					calc.chiffre1.Text = CStr(chiffre1g)
					calc.chiffre2.Text = CStr(chiffre2d)
				End If
				calc.signe1.Text = ":"
			End If
			
			' The second row is filled only when a matching side neighbor was found; it pairs that
			' neighbor's g number with chiffre1d.
			If trd1 = 1 Then
				If operation = 1 Then
					calc.chiffre3.Text = CStr(chiffre3g)
					calc.chiffre4.Text = CStr(chiffre1d)
					calc.signe2.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre3g > chiffre1d Then
						calc.chiffre3.Text = CStr(chiffre3g)
						calc.chiffre4.Text = CStr(chiffre1d)
					Else
						calc.chiffre3.Text = CStr(chiffre1d)
						calc.chiffre4.Text = CStr(chiffre3g)
					End If
					calc.signe2.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calc.chiffre3.Text = CStr(chiffre3g)
						calc.chiffre4.Text = CStr(chiffre1d)
					Else
						calc.chiffre3.Text = CStr(chiffre1d)
						calc.chiffre4.Text = CStr(chiffre3g)
					End If
					calc.signe2.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre3g > chiffre1d Then
						calc.chiffre3.Text = CStr(chiffre3g)
						calc.chiffre4.Text = CStr(chiffre1d)
					Else
						calc.chiffre3.Text = CStr(chiffre1d)
						calc.chiffre4.Text = CStr(chiffre3g)
					End If
					calc.signe2.Text = ":"
				End If
			End If
			
			' The third row pairs the number of the tile below with chiffre1b.
			If trh1 = 1 Then
				If operation = 1 Then
					calc.chiffre5.Text = CStr(chiffre4h)
					calc.chiffre6.Text = CStr(chiffre1b)
					calc.signe3.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre4h > chiffre1b Then
						calc.chiffre5.Text = CStr(chiffre4h)
						calc.chiffre6.Text = CStr(chiffre1b)
					Else
						calc.chiffre5.Text = CStr(chiffre1b)
						calc.chiffre6.Text = CStr(chiffre4h)
					End If
					calc.signe3.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calc.chiffre5.Text = CStr(chiffre4h)
						calc.chiffre6.Text = CStr(chiffre1b)
					Else
						calc.chiffre5.Text = CStr(chiffre1b)
						calc.chiffre6.Text = CStr(chiffre4h)
					End If
					calc.signe3.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre4h > chiffre1b Then
						calc.chiffre5.Text = CStr(chiffre4h)
						calc.chiffre6.Text = CStr(chiffre1b)
					Else
						calc.chiffre5.Text = CStr(chiffre1b)
						calc.chiffre6.Text = CStr(chiffre4h)
					End If
					calc.signe3.Text = ":"
				End If
			End If
			
			' A missing row is shown as slashes, and its result box is disabled so it cannot be
			' filled in.
			If trd1 = 0 Then
				calc.chiffre3.Text = "/"
				calc.chiffre4.Text = "/"
				calc.resultat2.Text = "/"
				calc.resultat2.Enabled = False
			End If
			If trh1 = 0 Then
				calc.chiffre5.Text = "/"
				calc.chiffre6.Text = "/"
				calc.resultat3.Text = "/"
				calc.resultat3.Enabled = False
			End If
			' The total box is disabled only when both extra rows are missing, leaving the first
			' row alone.
			If trd1 = 0 And trh1 = 0 Then
				calc.total.Text = "/"
				calc.total.Enabled = False
			End If
			
			' When chiffremultiple is 1, every active operand gets a "nombrechiffre x" label, and
			' labels for the missing rows stay untouched.
			If chiffremultiple = 1 Then
				calc.m1.Text = CStr(nombrechiffre) & " x"
				calc.m2.Text = CStr(nombrechiffre) & " x"
				If trd1 = 1 Then
					calc.m3.Text = CStr(nombrechiffre) & " x"
					calc.m4.Text = CStr(nombrechiffre) & " x"
				End If
				If trh1 = 1 Then
					calc.m5.Text = CStr(nombrechiffre) & " x"
					calc.m6.Text = CStr(nombrechiffre) & " x"
				End If
			End If
		End If
		
		' Placement 2 puts the tile 30 px left of an anchor, against the anchor's g edge, which
		' must give couleur 3 or 4, and sets gauche. For example, an anchor at Left 200 accepts
		' Left values from 160 to 180 and snaps the tile to 170.
		If trg1 = 0 Then
			For a = 1 To 61
				
				For b = 2 To 6 Step 2
					
					triangle = "triangle" & CStr(a) & "_" & CStr(b)
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								Call couleur_triangle()
								If triangle21_1.Top - ctrl.Top <= 10 And triangle21_1.Top - ctrl.Top >= -10 And triangle21_1.Left - (ctrl.Left - 30) <= 10 And triangle21_1.Left - (ctrl.Left - 30) >= -10 Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										Call chiffrage()
										chiffre2g = chiffreg
										triangle21_1.Top = ctrl.Top
										triangle21_1.Left = ctrl.Left - 30
										triangle21_1.Enabled = False
										trg2 = 1
										gauche = 1
									Else
										triangle21_1.Top = triangle21_2.Top
										triangle21_1.Left = triangle21_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
					
				Next 
				
			Next 
			
			' This scan looks for a placed tile exactly 30 px to the left, whose d edge must give
			' couleur 2 or 4. Its number goes into chiffre3d.
			If trg2 = 1 Then
				For c = 1 To 61
					
					For d = 2 To 6 Step 2
						
						triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									Call couleur_triangle()
									If triangle21_1.Left - 30 = ctrl2.Left And triangle21_1.Top = ctrl2.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											Call chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle21_1.Top = triangle21_2.Top
											triangle21_1.Left = triangle21_2.Left
											triangle21_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
						
					Next 
					
				Next 
			End If
			
			' The check below is the same as in placement 1 and fills chiffre4h and trh2.
			If trg2 = 1 Then
				For f = 1 To 61
					
					For g = 2 To 6 Step 2
						
						triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
									Call couleur_triangle()
									If triangle21_1.Top + 53 = ctrl3.Top And triangle21_1.Left = ctrl3.Left Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
											Call chiffrage()
											chiffre4h = chiffreh
											trh2 = 1
										Else
											triangle21_1.Top = triangle21_2.Top
											triangle21_1.Left = triangle21_2.Left
											triangle21_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
						
					Next 
					
				Next 
			End If
			
			' This overlap check is the same as in placement 1; the name exclusion is needed for
			' the same reason.
			For h = 1 To 61
				
				For i = 1 To 5 Step 2
					
					triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle21_1.Top = ctrl4.Top And triangle21_1.Left = ctrl4.Left And ctrl4.Name <> "triangle21_1" Then
									triangle21_1.Enabled = True
									triangle21_1.Top = triangle21_2.Top
									triangle21_1.Left = triangle21_2.Left
									triangle21_1.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next 
					
				Next 
				
			Next 
			
			' The form is filled as in placement 1, but the neighbors meet the opposite edges. Row
			' 1 pairs chiffre2g with chiffre1d, and row 2 pairs chiffre3d with chiffre1g.
			If trg2 = 1 Then
				Dim calc As New calculseul
				calc.Show()
				If operation = 1 Then
					calc.chiffre1.Text = CStr(chiffre2g)
					calc.chiffre2.Text = CStr(chiffre1d)
					calc.signe1.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre2g > chiffre1d Then
						calc.chiffre1.Text = CStr(chiffre2g)
						calc.chiffre2.Text = CStr(chiffre1d)
					Else
						calc.chiffre1.Text = CStr(chiffre1d)
						calc.chiffre2.Text = CStr(chiffre2g)
					End If
					calc.signe1.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calc.chiffre1.Text = CStr(chiffre2g)
						calc.chiffre2.Text = CStr(chiffre1d)
					Else
						calc.chiffre1.Text = CStr(chiffre1d)
						calc.chiffre2.Text = CStr(chiffre2g)
					End If
					calc.signe1.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre2g > chiffre1d Then
						calc.chiffre1.Text = CStr(chiffre2g)
						calc.chiffre2.Text = CStr(chiffre1d)
					Else
						calc.chiffre1.Text = CStr(chiffre1d)
						calc.chiffre2.Text = CStr(chiffre2g)
					End If
					calc.signe1.Text = ":"
				End If
				
				If trd2 = 1 Then
					If operation = 1 Then
						calc.chiffre3.Text = CStr(chiffre3d)
						calc.chiffre4.Text = CStr(chiffre1g)
						calc.signe2.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre3d > chiffre1g Then
							calc.chiffre3.Text = CStr(chiffre3d)
							calc.chiffre4.Text = CStr(chiffre1g)
						Else
							calc.chiffre3.Text = CStr(chiffre1g)
							calc.chiffre4.Text = CStr(chiffre3d)
						End If
						calc.signe2.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calc.chiffre3.Text = CStr(chiffre3d)
							calc.chiffre4.Text = CStr(chiffre1g)
						Else
							calc.chiffre3.Text = CStr(chiffre1g)
							calc.chiffre4.Text = CStr(chiffre3d)
						End If
						calc.signe2.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre3d > chiffre1g Then
							calc.chiffre3.Text = CStr(chiffre3d)
							calc.chiffre4.Text = CStr(chiffre1g)
						Else
							calc.chiffre3.Text = CStr(chiffre1g)
							calc.chiffre4.Text = CStr(chiffre3d)
						End If
						calc.signe2.Text = ":"
					End If
				End If
				
				If trh2 = 1 Then
					If operation = 1 Then
						calc.chiffre5.Text = CStr(chiffre4h)
						calc.chiffre6.Text = CStr(chiffre1b)
						calc.signe3.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre4h > chiffre1b Then
							calc.chiffre5.Text = CStr(chiffre4h)
							calc.chiffre6.Text = CStr(chiffre1b)
						Else
							calc.chiffre5.Text = CStr(chiffre1b)
							calc.chiffre6.Text = CStr(chiffre4h)
						End If
						calc.signe3.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calc.chiffre5.Text = CStr(chiffre4h)
							calc.chiffre6.Text = CStr(chiffre1b)
						Else
							calc.chiffre5.Text = CStr(chiffre1b)
							calc.chiffre6.Text = CStr(chiffre4h)
						End If
						calc.signe3.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre4h > chiffre1b Then
							calc.chiffre5.Text = CStr(chiffre4h)
							calc.chiffre6.Text = CStr(chiffre1b)
						Else
							calc.chiffre5.Text = CStr(chiffre1b)
							calc.chiffre6.Text = CStr(chiffre4h)
						End If
						calc.signe3.Text = ":"
					End If
				End If
				
				If trd2 = 0 Then
					calc.chiffre3.Text = "/"
					calc.chiffre4.Text = "/"
					calc.resultat2.Text = "/"
					calc.resultat2.Enabled = False
				End If
				If trh2 = 0 Then
					calc.chiffre5.Text = "/"
					calc.chiffre6.Text = "/"
					calc.resultat3.Text = "/"
					calc.resultat3.Enabled = False
				End If
				If trd2 = 0 And trh2 = 0 Then
					calc.total.Text = "/"
					calc.total.Enabled = False
				End If
				
				If chiffremultiple = 1 Then
					calc.m1.Text = CStr(nombrechiffre) & " x"
					calc.m2.Text = CStr(nombrechiffre) & " x"
					If trd2 = 1 Then
						calc.m3.Text = CStr(nombrechiffre) & " x"
						calc.m4.Text = CStr(nombrechiffre) & " x"
					End If
					If trh2 = 1 Then
						calc.m5.Text = CStr(nombrechiffre) & " x"
						calc.m6.Text = CStr(nombrechiffre) & " x"
					End If
				End If
			End If
		End If
		
		' Placement 3 puts the tile 53 px above an anchor, whose h edge must give couleur 1 or 4.
		' For example, an anchor at Top 300 and a drop at Top 245 give 245 - 300 + 53 = -2, inside
		' the window, so the tile snaps to Top 247.
		If trg1 = 0 And trg2 = 0 Then
			For a = 1 To 61
				
				For b = 2 To 6 Step 2
					
					triangle = "triangle" & CStr(a) & "_" & CStr(b)
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
								Call couleur_triangle()
								If triangle21_1.Top - ctrl.Top + 53 <= 10 And triangle21_1.Top - ctrl.Top + 53 >= -10 And triangle21_1.Left - ctrl.Left <= 10 And triangle21_1.Left - ctrl.Left >= -10 Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "h"
										Call chiffrage()
										chiffre2h = chiffreh
										triangle21_1.Top = ctrl.Top - 53
										triangle21_1.Left = ctrl.Left
										triangle21_1.Enabled = False
										trg3 = 1
									Else
										triangle21_1.Top = triangle21_2.Top
										triangle21_1.Left = triangle21_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
					
				Next 
				
			Next 
			
			' This scan looks for a placed neighbor 30 px to the left, on its d edge, and stores
			' its number in chiffre3d.
			If trg3 = 1 Then
				For c = 1 To 61
					
					For d = 2 To 6 Step 2
						
						triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									Call couleur_triangle()
									If triangle21_1.Left - 30 = ctrl2.Left And triangle21_1.Top = ctrl2.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											Call chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle21_1.Top = triangle21_2.Top
											triangle21_1.Left = triangle21_2.Left
											triangle21_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
						
					Next 
					
				Next 
			End If
			
			' This scan looks on the right side, on the g edge. It also sets trd3 and stores its
			' number in chiffre3g.
			If trg3 = 1 Then
				For f = 1 To 61
					
					For g = 2 To 6 Step 2
						
						triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									Call couleur_triangle()
									If triangle21_1.Left + 30 = ctrl3.Left And triangle21_1.Top = ctrl3.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											Call chiffrage()
											chiffre3g = chiffreg
											trd3 = 1
										Else
											triangle21_1.Top = triangle21_2.Top
											triangle21_1.Left = triangle21_2.Left
											triangle21_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
						
					Next 
					
				Next 
			End If
			
			For h = 1 To 61
				
				For i = 1 To 5 Step 2
					
					triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle21_1.Top = ctrl4.Top And triangle21_1.Left = ctrl4.Left And ctrl4.Name <> "triangle21_1" Then
									triangle21_1.Enabled = True
									triangle21_1.Top = triangle21_2.Top
									triangle21_1.Left = triangle21_2.Left
									triangle21_1.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next 
					
				Next 
				
			Next 
			
			' Row 1 pairs the anchor's h number, chiffre2h, with chiffre1b.
			If trg3 = 1 Then
				Dim calc As New calculseul
				calc.Show()
				If operation = 1 Then
					calc.chiffre1.Text = CStr(chiffre2h)
					calc.chiffre2.Text = CStr(chiffre1b)
					calc.signe1.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre2h > chiffre1b Then
						calc.chiffre1.Text = CStr(chiffre2h)
						calc.chiffre2.Text = CStr(chiffre1b)
					Else
						calc.chiffre1.Text = CStr(chiffre1b)
						calc.chiffre2.Text = CStr(chiffre2h)
					End If
					calc.signe1.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calc.chiffre1.Text = CStr(chiffre2h)
						calc.chiffre2.Text = CStr(chiffre1b)
					Else
						calc.chiffre1.Text = CStr(chiffre1b)
						calc.chiffre2.Text = CStr(chiffre2h)
					End If
					calc.signe1.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre2h > chiffre1b Then
						calc.chiffre1.Text = CStr(chiffre2h)
						calc.chiffre2.Text = CStr(chiffre1b)
					Else
						calc.chiffre1.Text = CStr(chiffre1b)
						calc.chiffre2.Text = CStr(chiffre2h)
					End If
					calc.signe1.Text = ":"
				End If
				
				If trd3 = 1 Then
					If operation = 1 Then
						calc.chiffre3.Text = CStr(chiffre3d)
						calc.chiffre4.Text = CStr(chiffre1g)
						calc.signe2.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre3d > chiffre1g Then
							calc.chiffre3.Text = CStr(chiffre3d)
							calc.chiffre4.Text = CStr(chiffre1g)
						Else
							calc.chiffre3.Text = CStr(chiffre1g)
							calc.chiffre4.Text = CStr(chiffre3d)
						End If
						calc.signe2.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calc.chiffre3.Text = CStr(chiffre3d)
							calc.chiffre4.Text = CStr(chiffre1g)
						Else
							calc.chiffre3.Text = CStr(chiffre1g)
							calc.chiffre4.Text = CStr(chiffre3d)
						End If
						calc.signe2.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre3d > chiffre1g Then
							calc.chiffre3.Text = CStr(chiffre3d)
							calc.chiffre4.Text = CStr(chiffre1g)
						Else
							calc.chiffre3.Text = CStr(chiffre1g)
							calc.chiffre4.Text = CStr(chiffre3d)
						End If
						calc.signe2.Text = ":"
					End If
				End If
				
				If trh3 = 1 Then
					If operation = 1 Then
						calc.chiffre5.Text = CStr(chiffre4h)
						calc.chiffre6.Text = CStr(chiffre1b)
						calc.signe3.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre4h > chiffre1b Then
							calc.chiffre5.Text = CStr(chiffre4h)
							calc.chiffre6.Text = CStr(chiffre1b)
						Else
							calc.chiffre5.Text = CStr(chiffre1b)
							calc.chiffre6.Text = CStr(chiffre4h)
						End If
						calc.signe3.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calc.chiffre5.Text = CStr(chiffre4h)
							calc.chiffre6.Text = CStr(chiffre1b)
						Else
							calc.chiffre5.Text = CStr(chiffre1b)
							calc.chiffre6.Text = CStr(chiffre4h)
						End If
						calc.signe3.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre4h > chiffre1b Then
							calc.chiffre5.Text = CStr(chiffre4h)
							calc.chiffre6.Text = CStr(chiffre1b)
						Else
							calc.chiffre5.Text = CStr(chiffre1b)
							calc.chiffre6.Text = CStr(chiffre4h)
						End If
						calc.signe3.Text = ":"
					End If
				End If
				
				If trd3 = 0 Then
					calc.chiffre3.Text = "/"
					calc.chiffre4.Text = "/"
					calc.resultat2.Text = "/"
					calc.resultat2.Enabled = False
				End If
				If trh3 = 0 Then
					calc.chiffre5.Text = "/"
					calc.chiffre6.Text = "/"
					calc.resultat3.Text = "/"
					calc.resultat3.Enabled = False
				End If
				If trd3 = 0 And trh3 = 0 Then
					calc.total.Text = "/"
					calc.total.Enabled = False
				End If
				
				If chiffremultiple = 1 Then
					calc.m1.Text = CStr(nombrechiffre) & " x"
					calc.m2.Text = CStr(nombrechiffre) & " x"
					If trd3 = 1 Then
						calc.m3.Text = CStr(nombrechiffre) & " x"
						calc.m4.Text = CStr(nombrechiffre) & " x"
					End If
					If trh3 = 1 Then
						calc.m5.Text = CStr(nombrechiffre) & " x"
						calc.m6.Text = CStr(nombrechiffre) & " x"
					End If
				End If
			End If
		End If
		' At most one trg flag can be 1, since each placement runs only after the earlier ones
		' failed. A release therefore adds exactly one to compteurtriangle, which is shown in
		' compteur.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = CStr(compteurtriangle)
		End If
		' When nothing snapped, the tile goes back to triangle21_2's position. A drop with no
		' anchor in range ends here rather than at an earlier Exit Sub.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle21_1.Top = triangle21_2.Top
			triangle21_1.Left = triangle21_2.Left
		End If
		
	End Sub
End Class
