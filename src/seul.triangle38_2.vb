' Handles the mouse release on the draggable tile triangle38_2 on Panel1. A left release tries
' three placements in turn: just right of a placed tile, just left of one, then just below one.
' Each placement snaps within 10 pixels, checks the touching side's colour code through
' couleur_triangle, then probes the other neighbours at exact offsets and reads their numbers
' through chiffrage. A colour mismatch or an occupied slot sends the tile back onto triangle38_1.
' A successful drop opens a calculseul exercise, starts Timer2 and bumps the counter. Every step
' passes its data through class-level fields (couleur1, couleur, chiffre, chiffred/g/b), so each
' field must be set before its helper is called.
Option Strict Off
Option Explicit On

Partial Public Class seul
	Inherits System.Windows.Forms.Form
	
	' cacher le triangle triangle38_2
	' déplacer le triangle triangle38_2 sur le triangle triangle38_1
	
    Private Sub triangle38_2_MouseUpEvent(ByVal sender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_2.MouseUpEvent
		' Button 2 is the right mouse button and 1 the left. A right click swaps this tile for
		' triangle38_3, and a left click ends the drag. The drop checks below do not run after a
		' right release.
		Dim button As Short = eventArgs.button
		If button = 2 Then
			triangle38_2.Visible = False
			triangle38_3.Visible = True
			triangle38_3.BringToFront()
			Exit Sub
		End If
		
		' A release with any button value other than 1 or 2 skips this clear of _mouseDown but
		' still runs every drop check below.
		If button = 1 Then
			' déplacement du triangle triangle38_2 terminé
			_mouseDown = False 'déplacement du triangle triangle38_2 fini
		End If
		' The flags record which sides matched on this release. trg*, trd* and trh* hold the
		' first, second and third side of placement attempts 1, 2 and 3. They must start at 0
		' because later blocks branch on them and the counter at the end tests the trg flags.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		' These are this tile's own numbers on its left (g), right (d) and top (h) sides. Each
		' exercise pairs one of them with the number read from the neighbour that touches that
		' side.
		chiffre1g = 8
		chiffre1d = 4
		chiffre1h = 9
		
		' Attempt 1 drops the tile to the right of a placed tile. Only odd-suffixed controls (_1,
		' _3, _5) that are disabled count as placed. Even suffixes, including triangle38_2 itself,
		' are left out here.
		For a = 1 To 61
			
			For b = 1 To 5 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' Snapping is only considered while the dragged tile's Top is above
						' socle1.Top minus one tile height. A tile released at or below that line
						' matches nothing in this attempt.
						If ctrl.Enabled = False _
						  And triangle38_2.Top < (socle1.Top - triangle1_1.Height) Then
							
							' Mid from position 9 strips the "triangle" prefix. For example,
							' "triangle38_1" gives "38_1", so couleur1 becomes "coul38_1d", which
							' names that tile's right side.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							
							' couleur_triangle is called with couleur1 already set, and the check
							' below reads couleur after the call. The same order is repeated
							' before every colour test in this handler.
							couleur_triangle()
							' This is a tolerance box of ±10 pixels around the slot 30 pixels
							' right of the placed tile. For example, with ctrl at Left 200, Top
							' 100 and a drop at Left 235, Top 95, the differences are 235−230=5
							' and 95−100=−5, so the tile matches.
							If triangle38_2.Top - ctrl.Top <= 10 And triangle38_2.Top - ctrl.Top >= - 10 And triangle38_2.Left - (ctrl.Left + 30) <= 10 And triangle38_2.Left - (ctrl.Left + 30) >= - 10 Then 
								
								' Only colour codes 2 or 4 accept a neighbour on this side. Any
								' other code rejects the drop outright and returns the tile to
								' triangle38_1.
								If couleur = 2 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									Call chiffrage()
									chiffre2d = chiffred
									' This snaps to the exact slot so the neighbour probes below
									' can use exact equality. Disabling the tile marks it as
									' placed for the board scans.
									triangle38_2.Top = ctrl.Top
									triangle38_2.Left = ctrl.Left + 30
									triangle38_2.Enabled = False
									trg1 = 1
								Else
									triangle38_2.Top = triangle38_1.Top
									triangle38_2.Left = triangle38_1.Left
									Exit Sub
								End If
								
							End If
							
						End If
					End If
					
				Next ctrl
				
			Next b
			
		Next a
		
		' This probes for a placed tile exactly 30 pixels further right, touching this tile's
		' right side. Its left ("g") colour must be 3 or 4; otherwise the tile is un-placed and
		' sent back.
		If trg1 = 1 Then
			
			For c = 1 To 61
				
				For d = 1 To 5 Step 2
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								
								couleur_triangle()
								' This uses exact equality, not the ±10 box, so it relies on the
								' snap above having set Left and Top precisely.
								If triangle38_2.Left + 30 = ctrl2.Left And triangle38_2.Top = ctrl2.Top Then 
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										Call chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										' Re-enabling is needed here because the snap already
										' disabled the tile. Without it the returned tile would
										' still count as placed.
										triangle38_2.Top = triangle38_1.Top
										triangle38_2.Left = triangle38_1.Left
										triangle38_2.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl2
					
				Next d
				
			Next c
			
		End If
		
		' This probes for a placed tile exactly 53 pixels higher at the same Left, touching this
		' tile's top. Its bottom ("b") colour must be 1 or 4.
		If trg1 = 1 Then
			
			For f = 1 To 61
				
				For g = 1 To 5 Step 2
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
								
								couleur_triangle()
								If triangle38_2.Top - 53 = ctrl3.Top And triangle38_2.Left = ctrl3.Left Then 
									If couleur = 1 Or couleur = 4 Then 
										chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
										Call chiffrage()
										chiffre4b = chiffreb
										trh1 = 1
									Else
										triangle38_2.Top = triangle38_1.Top
										triangle38_2.Left = triangle38_1.Left
										triangle38_2.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl3
					
				Next g
				
			Next f
			
		End If
		
		' This is an occupancy check. A disabled even-suffixed tile already at the exact snapped
		' position means the slot is taken, so the drop is undone before any exercise opens or the
		' counter moves.
		For h = 1 To 61
			
			For i = 2 To 6 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							' The name test keeps the tile from colliding with itself, since
							' triangle38_2 is one of the even-suffixed names scanned.
							If triangle38_2.Top = ctrl4.Top And triangle38_2.Left = ctrl4.Left And ctrl4.Name <> "triangle38_2" Then
								triangle38_2.Enabled = True
								triangle38_2.Top = triangle38_1.Top
								triangle38_2.Left = triangle38_1.Left
								triangle38_2.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next ctrl4
				
			Next i
			
		Next h
		
		' Each successful attempt builds its own calculseul form. Row 1 always gets the snapped
		' side's pair. Rows 2 and 3 are filled only when their probe flags are 1, and unused rows
		' show "/".
		If trg1 = 1 Then
			Dim calcul As New calculseul
			calcul.Show()
			Timer2.Enabled = True
			valide.Text = "1"
			' The operation codes are 1 = add, 2 = subtract, 3 = multiply and 4 = divide. Any
			' other value leaves row 1 operands and signe1 unset.
			If operation = 1 Then
				calcul.chiffre1.Text = chiffre2d
				calcul.chiffre2.Text = chiffre1g
				calcul.signe1.Text = "+"
				
			ElseIf operation = 2 Then 
				
				' For subtraction and division the larger number goes first. For example, with
				' chiffre2d=3 and chiffre1g=8, the row shows 8 − 3. On a tie the Else branch puts
				' chiffre1g first.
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
				' Rnd returns a value in [0,1), so 2*Rnd()+1 lies in [1,3) and Int gives 1 or 2.
				' This picks either operand order for multiplication with equal chance.
				mul = Int((2) * Rnd() + 1)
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
			' Row 2 pairs the right neighbour's left-side number with this tile's right-side
			' number, and is filled only when that neighbour matched.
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
					mul = Int((2) * Rnd() + 1)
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
			
			' Row 3 pairs the upper neighbour's bottom number with this tile's top number.
			If trh1 = 1 Then
				If operation = 1 Then
					calcul.chiffre5.Text = chiffre4b
					calcul.chiffre6.Text = chiffre1h
					calcul.signe3.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre4b > chiffre1h Then
						calcul.chiffre5.Text = chiffre4b
						calcul.chiffre6.Text = chiffre1h
					Else
						calcul.chiffre5.Text = chiffre1h
						calcul.chiffre6.Text = chiffre4b
					End If
					calcul.signe3.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2) * Rnd() + 1)
					If mul = 1 Then
						calcul.chiffre5.Text = chiffre4b
						calcul.chiffre6.Text = chiffre1h
					Else
						calcul.chiffre5.Text = chiffre1h
						calcul.chiffre6.Text = chiffre4b
					End If
					calcul.signe3.Text = "x"
				ElseIf operation = 4 Then 
					
					If chiffre4b > chiffre1h Then
						calcul.chiffre5.Text = chiffre4b
						calcul.chiffre6.Text = chiffre1h
					Else
						calcul.chiffre5.Text = chiffre1h
						calcul.chiffre6.Text = chiffre4b
					End If
					calcul.signe3.Text = ":"
				End If
				
			End If
			' Unmatched rows are blanked with "/" and their answer boxes disabled so they take no
			' input.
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
			' The total box is disabled only when both extra rows are absent, leaving row 1 as the
			' only exercise.
			If trd1 = 0 And trh1 = 0 Then
				calcul.total.Text = "/"
				calcul.total.Enabled = False
			End If
			' When chiffremultiple is 1, each active operand gets a multiplier label built from
			' nombrechiffre. Rows 2 and 3 only get one when their neighbour matched.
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
		' Attempt 2 runs only if attempt 1 did not snap. It mirrors attempt 1 with the tile
		' dropped to the left of a placed tile, whose "g" side must be colour 3 or 4.
		If trg1 = 0 Then
			
			
			For a = 1 To 61
				
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False _
							  And triangle38_2.Top < (socle1.Top - triangle1_1.Height) Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								
								couleur_triangle()
								' This is the same ±10 box as attempt 1, centred 30 pixels left of
								' the placed tile.
								If triangle38_2.Top - ctrl.Top <= 10 And triangle38_2.Top - ctrl.Top >= - 10 And triangle38_2.Left - (ctrl.Left - 30) <= 10 And triangle38_2.Left - (ctrl.Left - 30) >= - 10 Then 
									
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										Call chiffrage()
										chiffre2g = chiffreg
										triangle38_2.Top = ctrl.Top
										triangle38_2.Left = ctrl.Left - 30
										triangle38_2.Enabled = False
										trg2 = 1
										' gauche is set only on this left-hand placement. Nothing
										' in this handler reads it afterwards.
										gauche = 1
									Else
										triangle38_2.Top = triangle38_1.Top
										triangle38_2.Left = triangle38_1.Left
										Exit Sub
									End If
									
								End If
								
							End If
						End If
						
					Next ctrl
					
				Next b
				
			Next a
			
			
			
			' This probes for a placed tile a further 30 pixels left, touching this tile's left
			' side. Its right ("d") colour must be 2 or 4.
			If trg2 = 1 Then
				
				For c = 1 To 61
					
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									
									couleur_triangle()
									' After the snap, Left equals ctrl.Left−30, so this equality
									' finds the tile at ctrl.Left−60.
									If triangle38_2.Left - 30 = ctrl2.Left And triangle38_2.Top = ctrl2.Top Then 
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											Call chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle38_2.Top = triangle38_1.Top
											triangle38_2.Left = triangle38_1.Left
											triangle38_2.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl2
						
					Next d
					
				Next c
				
			End If
			
			' The upper-neighbour probe is identical to attempt 1's and reuses chiffre4b.
			If trg2 = 1 Then
				
				For f = 1 To 61
					
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
									
									couleur_triangle()
									If triangle38_2.Top - 53 = ctrl3.Top And triangle38_2.Left = ctrl3.Left Then 
										If couleur = 1 Or couleur = 4 Then
											
											chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
											Call chiffrage()
											chiffre4b = chiffreb
											trh2 = 1
										Else
											triangle38_2.Top = triangle38_1.Top
											triangle38_2.Left = triangle38_1.Left
											triangle38_2.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
						
					Next g
					
				Next f
				
			End If
			
			' This repeats the occupancy check for the left-hand slot.
			For h = 1 To 61
				
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle38_2.Top = ctrl4.Top And triangle38_2.Left = ctrl4.Left And ctrl4.Name <> "triangle38_2" Then
									triangle38_2.Enabled = True
									triangle38_2.Top = triangle38_1.Top
									triangle38_2.Left = triangle38_1.Left
									triangle38_2.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
					
				Next i
				
			Next h
			
			' The rows are paired as follows: row 1 is the placed tile's left side with this
			' tile's right side, row 2 is the left neighbour's right side with this tile's left
			' side, and row 3 is the upper neighbour.
			If trg2 = 1 Then
				Dim calcul As New calculseul
				calcul.Show()
				Timer2.Enabled = True
				valide.Text = "1"
				' The same operation rules apply as in attempt 1: larger number first for codes 2
				' and 4, random order for code 3.
				If operation = 1 Then
					calcul.chiffre1.Text = chiffre2g
					calcul.chiffre2.Text = chiffre1d
					calcul.signe1.Text = "+"
				ElseIf operation = 2 Then 
					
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
					mul = Int((2) * Rnd() + 1)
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
				' Row 2 uses chiffre3d from the left-neighbour probe paired with chiffre1g.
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
						mul = Int((2) * Rnd() + 1)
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
				' Row 3 reuses the pairing chiffre4b with chiffre1h, as in attempt 1.
				If trh2 = 1 Then
					If operation = 1 Then
						calcul.chiffre5.Text = chiffre4b
						calcul.chiffre6.Text = chiffre1h
						calcul.signe3.Text = "+"
						
					ElseIf operation = 2 Then 
						
						If chiffre4b > chiffre1h Then
							calcul.chiffre5.Text = chiffre4b
							calcul.chiffre6.Text = chiffre1h
						Else
							calcul.chiffre5.Text = chiffre1h
							calcul.chiffre6.Text = chiffre4b
						End If
						calcul.signe3.Text = "-"
						
					ElseIf operation = 3 Then 
						
						Randomize()
						mul = Int((2) * Rnd() + 1)
						If mul = 1 Then
							calcul.chiffre5.Text = chiffre4b
							calcul.chiffre6.Text = chiffre1h
						Else
							calcul.chiffre5.Text = chiffre1h
							calcul.chiffre6.Text = chiffre4b
						End If
						calcul.signe3.Text = "x"
						
					ElseIf operation = 4 Then 
						
						If chiffre4b > chiffre1h Then
							calcul.chiffre5.Text = chiffre4b
							calcul.chiffre6.Text = chiffre1h
						Else
							calcul.chiffre5.Text = chiffre1h
							calcul.chiffre6.Text = chiffre4b
						End If
						calcul.signe3.Text = ":"
					End If
				End If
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
		
		' Attempt 3 runs only if neither side attempt snapped. It drops the tile 53 pixels below a
		' placed tile, whose bottom ("b") colour must be 1 or 4.
		If trg1 = 0 And trg2 = 0 Then
			
			For a = 1 To 61
				
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False _
							  And triangle38_2.Top < (socle1.Top - triangle1_1.Height) Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
								
								couleur_triangle()
								' This is a ±10 box around the slot 53 pixels below. For example,
								' with ctrl.Top=100 and a drop at Top 160, 160−100−53=7, which is
								' in range.
								If triangle38_2.Top - ctrl.Top - 53 <= 10 And triangle38_2.Top - ctrl.Top - 53 >= - 10 And triangle38_2.Left - ctrl.Left <= 10 And triangle38_2.Left - ctrl.Left >= - 10 Then 
									
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "b"
										Call chiffrage()
										chiffre2b = chiffreb
										triangle38_2.Top = ctrl.Top + 53
										triangle38_2.Left = ctrl.Left
										triangle38_2.Enabled = False
										trg3 = 1
									Else
										triangle38_2.Top = triangle38_1.Top
										triangle38_2.Left = triangle38_1.Left
										Exit Sub
									End If
									
								End If
								
							End If
						End If
					Next ctrl
					
				Next b
				
			Next a
			' With the tile now under a placed tile, this probes its left neighbour (Left−30) for
			' a right side of colour 2 or 4.
			If trg3 = 1 Then
				
				For c = 1 To 61
					
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									
									couleur_triangle()
									If triangle38_2.Left - 30 = ctrl2.Left And triangle38_2.Top = ctrl2.Top Then 
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											Call chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle38_2.Top = triangle38_1.Top
											triangle38_2.Left = triangle38_1.Left
											triangle38_2.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl2
						
					Next d
					
				Next c
				
			End If
			' This probes the right neighbour (Left+30) for a left side of colour 3 or 4. Its
			' number goes into chiffre4g, not chiffre4b.
			If trg3 = 1 Then
				
				For f = 1 To 61
					
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									
									couleur_triangle()
									If triangle38_2.Left + 30 = ctrl3.Left And triangle38_2.Top = ctrl3.Top Then 
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											Call chiffrage()
											chiffre4g = chiffreg
											trh3 = 1
										Else
											triangle38_2.Top = triangle38_1.Top
											triangle38_2.Left = triangle38_1.Left
											triangle38_2.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
						
					Next g
					
				Next f
				
			End If
			' This repeats the occupancy check for the slot below.
			For h = 1 To 61
				
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle38_2.Top = ctrl4.Top And triangle38_2.Left = ctrl4.Left And ctrl4.Name <> "triangle38_2" Then
									triangle38_2.Enabled = True
									triangle38_2.Top = triangle38_1.Top
									triangle38_2.Left = triangle38_1.Left
									triangle38_2.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
					
				Next i
				
			Next h
			' The rows are paired as follows: row 1 is the upper tile's bottom with this tile's
			' top, row 2 is the left neighbour with this tile's left side, and row 3 is the right
			' neighbour with this tile's right side.
			If trg3 = 1 Then
				Dim calcul As New calculseul
				calcul.Show()
				Timer2.Enabled = True
				valide.Text = "1"
				' The operation rules are the same as in the other attempts.
				If operation = 1 Then
					calcul.chiffre1.Text = chiffre2b
					calcul.chiffre2.Text = chiffre1h
					calcul.signe1.Text = "+"
					
				ElseIf operation = 2 Then 
					If chiffre2b > chiffre1h Then
						calcul.chiffre1.Text = chiffre2b
						calcul.chiffre2.Text = chiffre1h
					Else
						calcul.chiffre1.Text = chiffre1h
						calcul.chiffre2.Text = chiffre2b
					End If
					calcul.signe1.Text = "-"
					
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2) * Rnd() + 1)
					If mul = 1 Then
						calcul.chiffre1.Text = chiffre2b
						calcul.chiffre2.Text = chiffre1h
					Else
						calcul.chiffre1.Text = chiffre1h
						calcul.chiffre2.Text = chiffre2b
					End If
					calcul.signe1.Text = "x"
				ElseIf operation = 4 Then 
					
					If chiffre2b > chiffre1h Then
						calcul.chiffre1.Text = chiffre2b
						calcul.chiffre2.Text = chiffre1h
					Else
						calcul.chiffre1.Text = chiffre1h
						calcul.chiffre2.Text = chiffre2b
					End If
					calcul.signe1.Text = ":"
				End If
				' Row 2 pairs chiffre3d with chiffre1g.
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
						mul = Int((2) * Rnd() + 1)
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
				' Row 3 pairs chiffre4g with chiffre1d, the right-side neighbour.
				If trh3 = 1 Then
					If operation = 1 Then
						calcul.chiffre5.Text = chiffre4g
						calcul.chiffre6.Text = chiffre1d
						calcul.signe3.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre4g > chiffre1d Then
							calcul.chiffre5.Text = chiffre4g
							calcul.chiffre6.Text = chiffre1d
						Else
							calcul.chiffre5.Text = chiffre1d
							calcul.chiffre6.Text = chiffre4g
						End If
						calcul.signe3.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2) * Rnd() + 1)
						If mul = 1 Then
							calcul.chiffre5.Text = chiffre4g
							calcul.chiffre6.Text = chiffre1d
						Else
							calcul.chiffre5.Text = chiffre1d
							calcul.chiffre6.Text = chiffre4g
						End If
						calcul.signe3.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre4g > chiffre1d Then
							calcul.chiffre5.Text = chiffre4g
							calcul.chiffre6.Text = chiffre1d
						Else
							calcul.chiffre5.Text = chiffre1d
							calcul.chiffre6.Text = chiffre4g
						End If
						calcul.signe3.Text = ":"
					End If
				End If
				' Blanking and disabling of unmatched rows follows the same pattern as the other
				' attempts.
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
		
		' If no attempt snapped, the tile returns to triangle38_1's position. It stays enabled
		' because none of the snaps ran.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle38_2.Top = triangle38_1.Top
			triangle38_2.Left = triangle38_1.Left
		End If
        ' The counter counts each successful drop. Releases that ended in an Exit Sub never reach
        ' this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
	End Sub
End Class
