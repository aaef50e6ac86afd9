' Handles the release of the draggable tile triangle32_2 on Panel1: it tries to snap the tile
' against a tile already placed, checks the colours of the touching sides, and opens a calculseul
' form with one exercise row per contact. Three placements are tried in order: to the right of a
' placed tile, to its left, then below it. Each placement is tried only if the one before did not
' snap, and each allows ±10 pixels. Placed tiles are found as disabled controls named triangleN_M.
' The side key goes to couleur_triangle and chiffrage through the fields couleur1 and chiffre, and
' their results are read back from couleur and chiffreg/chiffred/chiffreb. A colour mismatch or an
' occupied cell sends the tile back to triangle32_1's position and ends the handler; a snap adds
' one to the on-screen counter.
Option Strict Off
Option Explicit On

Imports AxTransPicture
Partial Public Class jeua3
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' e.button is compared with 2 for the swap path and with 1 for the left button. Every other
	''' value falls through to the snapping logic as well.
	''' </summary>
	Private Sub triangle32_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_2.MouseUpEvent
		
		' One result form per placement branch. The branches are mutually exclusive through
		' trg1/trg2/trg3, so a single release opens at most one of these forms.
		Dim affichegauche As calculseul
		Dim affichedroite As calculseul
		Dim affichehaut As calculseul
		
		' A right click swaps in triangle32_3 in place of this tile, and the rest of the handler
		' does not run.
		If e.button = 2 Then
			triangle32_2.Visible = False
			triangle32_3.Visible = True
			' Raises the replacement tile above any overlapping controls in the panel so it is
			' drawn on top.
			triangle32_3.BringToFront()
			Exit Sub
		End If
		
		If e.button = 1 Then
			' Clears the shared drag flag only for the left button; any other non-right button
			' leaves it as it was.
			_mouseDown = False
		End If
		
		' These flags are fields, not locals, so they still hold the previous release's values.
		' trgN marks a snap in branch N, while trdN and trhN mark the two extra neighbours of that
		' branch. Without this reset, stale flags would open rows or forms for contacts that no
		' longer exist.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		
		trg2 = 0
		trd2 = 0
		trh2 = 0
		
		trg3 = 0
		trd3 = 0
		trh3 = 0
		
		' The dragged tile's own values on its g, d and h keys are fixed at 1. Each exercise row
		' pairs one of them with a neighbour's value.
		chiffre1g = 1
		chiffre1d = 1
		chiffre1h = 1
		' Walks the odd-suffixed names triangle1_1 … triangle61_5 (183 names). For each name it
		' scans every control in Panel1; names with no matching control simply never match.
		For a = 1 To 61
			For b = 1 To 5 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						
						' Only disabled controls count as placed tiles. A drop is also ignored
						' unless the tile's top is at least one tile height (triangle1_1.Height)
						' above socle1's top.
						If ctrl.Enabled = False And triangle32_2.Top < socle1.Top - triangle1_1.Height Then
							' "triangle" is 8 characters, so Mid from position 9 keeps the suffix.
							' For triangle5_3 this gives "5_3", so couleur1 becomes "coul5_3d".
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()
							
							
							' The target cell is 30 pixels right of the placed tile on the same
							' row. Example: ctrl at Top 100, Left 200 gives a target Left of 230.
							' A tile at Top 95, Left 237 has offsets -5 and 7, both within ±10, so
							' it snaps to Top 100, Left 230.
							If triangle32_2.Top - ctrl.Top <= 10 And triangle32_2.Top - ctrl.Top >= -10 And triangle32_2.Left - (ctrl.Left + 30) <= 10 And triangle32_2.Left - (ctrl.Left + 30) >= -10 Then
								' On the d key, only colour codes 1 and 4 accept the contact. Any
								' other code rejects the drop right away.
								If couleur = 1 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									chiffrage()
									chiffre2d = chiffred
									' Snaps exactly onto the grid, so the neighbour checks below
									' can use exact pixel equality. Setting Enabled to False makes
									' this tile look placed to every later scan, including the
									' occupancy check.
									triangle32_2.Top = ctrl.Top
									triangle32_2.Left = ctrl.Left + 30
									triangle32_2.Enabled = False
									trg1 = 1
								Else
									' Colour mismatch: the tile returns to triangle32_1's
									' position. The handler stops before any form opens or the
									' counter changes.
									triangle32_2.Top = triangle32_1.Top
									triangle32_2.Left = triangle32_1.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next 
			Next 
		Next 
		
		
		
		
		
		' The two extra neighbours are tested only once the tile has snapped. The tests use exact
		' coordinates, with no tolerance.
		If trg1 = 1 Then
			
			
			For c = 1 To 61
				For d = 1 To 5 Step 2
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								' A placed tile exactly 30 pixels to the right on the same row
								' touches the other side. It is checked on its g key, where colour
								' codes 3 and 4 are accepted.
								If triangle32_2.Left + 30 = ctrl2.Left And triangle32_2.Top = ctrl2.Top Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										' Here the tile was already disabled by the snap, so it is
										' enabled again. Otherwise it would be left at
										' triangle32_1's spot, unable to be dragged.
										triangle32_2.Top = triangle32_1.Top
										triangle32_2.Left = triangle32_1.Left
										triangle32_2.Enabled = True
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
			
			For f = 1 To 61
				For g = 1 To 5 Step 2
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
								couleur_triangle()
								' A placed tile exactly 53 pixels above at the same Left is
								' checked on its b key. Colour codes 2 and 4 are accepted, and its
								' value goes into the third row.
								If triangle32_2.Top - 53 = ctrl3.Top And triangle32_2.Left = ctrl3.Left Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
										chiffrage()
										chiffre4b = chiffreb
										trh1 = 1
									Else
										triangle32_2.Top = triangle32_1.Top
										triangle32_2.Left = triangle32_1.Left
										triangle32_2.Enabled = True
										Exit Sub
										
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
		End If
		
		
		' Occupancy check over the even-suffixed names (_2, _4, _6). If another placed tile
		' already sits at the exact snapped position, the drop is undone. triangle32_2 is excluded
		' by name because it is itself disabled at that spot now.
		For h = 1 To 61
			For i = 2 To 6 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						
						If ctrl4.Enabled = False Then
							If triangle32_2.Top = ctrl4.Top And triangle32_2.Left = ctrl4.Left And ctrl4.Name <> "triangle32_2" Then
								
								triangle32_2.Enabled = True
								triangle32_2.Top = triangle32_1.Top
								triangle32_2.Left = triangle32_1.Left
								triangle32_2.Enabled = True
								Exit Sub
								
							End If
						End If
					End If
				Next 
			Next 
		Next 
		
		' Row 1 always exists after a snap. Rows 2 and 3 are filled only when trd1 or trh1 found
		' the matching neighbour.
		If trg1 = 1 Then
			affichegauche = New calculseul
			affichegauche.Show()
			' Addition keeps a fixed order: neighbour value first, then the tile's own value.
			If operation = 1 Then
				affichegauche.chiffre1.Text = chiffre2d
				affichegauche.chiffre2.Text = chiffre1g
				affichegauche.signe1.Text = "+"
			ElseIf operation = 2 Then 
				' Subtraction puts the larger operand first, so the expected result is never
				' negative. Example: 3 and 1 show "3 - 1". On a tie the Else branch runs, which
				' shows the same two numbers.
				If chiffre2d > chiffre1g Then
					affichegauche.chiffre1.Text = chiffre2d
					affichegauche.chiffre2.Text = chiffre1g
					
				Else
					affichegauche.chiffre1.Text = chiffre1g
					affichegauche.chiffre2.Text = chiffre2d
				End If
				affichegauche.signe1.Text = "-"
				
				
			ElseIf operation = 3 Then 
				' Rnd lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1 or 2. This
				' randomly picks which factor is written first.
				Randomize()
				mul = Int(2 * Rnd() + 1)
				If mul = 1 Then
					affichegauche.chiffre1.Text = chiffre2d
					affichegauche.chiffre2.Text = chiffre1g
				Else
					affichegauche.chiffre1.Text = chiffre1g
					affichegauche.chiffre2.Text = chiffre2d
				End If
				affichegauche.signe1.Text = "x"
			ElseIf operation = 4 Then 
				' Division also puts the larger operand first, using the same comparison as
				' subtraction.
				If chiffre2d > chiffre1g Then
					affichegauche.chiffre1.Text = chiffre2d
					affichegauche.chiffre2.Text = chiffre1g
				Else
					affichegauche.chiffre1.Text = chiffre1g
					affichegauche.chiffre2.Text = chiffre2d
				End If
				affichegauche.signe1.Text = ":"
			End If
			If trd1 = 1 Then
				If operation = 1 Then
					affichegauche.chiffre3.Text = chiffre3g
					affichegauche.chiffre4.Text = chiffre1d
					affichegauche.signe2.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre3g > chiffre1d Then
						affichegauche.chiffre3.Text = chiffre3g
						affichegauche.chiffre4.Text = chiffre1d
					Else
						affichegauche.chiffre3.Text = chiffre1d
						affichegauche.chiffre4.Text = chiffre3g
					End If
					affichegauche.signe2.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						affichegauche.chiffre3.Text = chiffre3g
						affichegauche.chiffre4.Text = chiffre1d
					Else
						affichegauche.chiffre3.Text = chiffre1d
						affichegauche.chiffre4.Text = chiffre3g
					End If
					affichegauche.signe2.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre3g > chiffre1d Then
						affichegauche.chiffre3.Text = chiffre3g
						affichegauche.chiffre4.Text = chiffre1d
					Else
						affichegauche.chiffre3.Text = chiffre1d
						affichegauche.chiffre4.Text = chiffre3g
					End If
					affichegauche.signe2.Text = ":"
				End If
				
			End If
			If trh1 = 1 Then
				If operation = 1 Then
					affichegauche.chiffre5.Text = chiffre4b
					affichegauche.chiffre6.Text = chiffre1h
					affichegauche.signe3.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre4b > chiffre1h Then
						affichegauche.chiffre5.Text = chiffre4b
						affichegauche.chiffre6.Text = chiffre1h
					Else
						affichegauche.chiffre5.Text = chiffre1h
						affichegauche.chiffre6.Text = chiffre4b
					End If
					affichegauche.signe3.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						affichegauche.chiffre5.Text = chiffre4b
						affichegauche.chiffre6.Text = chiffre1h
					Else
						affichegauche.chiffre5.Text = chiffre1h
						affichegauche.chiffre6.Text = chiffre4b
					End If
					affichegauche.signe3.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre4b > chiffre1h Then
						affichegauche.chiffre5.Text = chiffre4b
						affichegauche.chiffre6.Text = chiffre1h
					Else
						affichegauche.chiffre5.Text = chiffre1h
						affichegauche.chiffre6.Text = chiffre4b
					End If
					affichegauche.signe3.Text = ":"
				End If
				
			End If
			
			' When a row has no neighbour, its operands and answer box show "/". The answer box is
			' disabled so nothing can be typed there.
			If trd1 = 0 Then
				affichegauche.chiffre3.Text = "/"
				affichegauche.chiffre4.Text = "/"
				affichegauche.resultat2.Text = "/"
				affichegauche.resultat2.Enabled = False
			End If
			If trh1 = 0 Then
				affichegauche.chiffre5.Text = "/"
				affichegauche.chiffre6.Text = "/"
				affichegauche.resultat3.Text = "/"
				affichegauche.resultat3.Enabled = False
			End If
			' The total is disabled only when both extra rows are missing. With at least one extra
			' row it stays open.
			If trd1 = 0 And trh1 = 0 Then
				affichegauche.total.Text = "/"
				affichegauche.total.Enabled = False
			End If
			
			' When chiffremultiple is 1, each operand label of the filled rows gets the prefix
			' nombrechiffre & " x".
			If chiffremultiple = 1 Then
				affichegauche.m1.Text = nombrechiffre & " x"
				affichegauche.m2.Text = nombrechiffre & " x"
				If trd1 = 1 Then
					affichegauche.m3.Text = nombrechiffre & " x"
					affichegauche.m4.Text = nombrechiffre & " x"
				End If
				If trh1 = 1 Then
					affichegauche.m5.Text = nombrechiffre & " x"
					affichegauche.m6.Text = nombrechiffre & " x"
				End If
			End If
		End If
		
		' Second placement: the tile snaps into the cell 30 pixels left of a placed tile. The
		' placed tile is checked on its g key, where colour codes 3 and 4 are accepted.
		If trg1 = 0 Then
			
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							
							If ctrl.Enabled = False And triangle32_2.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()
								
								
								' Same ±10 tolerance as before, but around ctrl.Left - 30.
								' Example: ctrl.Left 200 gives a target of 170, so a tile dropped
								' at Left 163 snaps.
								If triangle32_2.Top - ctrl.Top <= 10 And triangle32_2.Top - ctrl.Top >= -10 And triangle32_2.Left - (ctrl.Left - 30) <= 10 And triangle32_2.Left - (ctrl.Left - 30) >= -10 Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										chiffre2g = chiffreg
										triangle32_2.Top = ctrl.Top
										triangle32_2.Left = ctrl.Left - 30
										triangle32_2.Enabled = False
										trg2 = 1
										' gauche is set only by this branch; the other two
										' placements leave it untouched.
										gauche = 1
									Else
										triangle32_2.Top = triangle32_1.Top
										triangle32_2.Left = triangle32_1.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			' The neighbour 30 pixels to the left on the same row is checked on its d key (colour
			' codes 1 or 4). Its value fills row 2.
			If trg2 = 1 Then
				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle32_2.Left - 30 = ctrl2.Left And triangle32_2.Top = ctrl2.Top Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle32_2.Top = triangle32_1.Top
											triangle32_2.Left = triangle32_1.Left
											triangle32_2.Enabled = True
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
				For f = 1 To 61
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
									couleur_triangle()
									' Same upward check as the first branch: 53 pixels above, b
									' key, colour codes 2 or 4.
									If triangle32_2.Top - 53 = ctrl3.Top And triangle32_2.Left = ctrl3.Left Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
											chiffrage()
											chiffre4b = chiffreb
											trh2 = 1
										Else
											triangle32_2.Top = triangle32_1.Top
											triangle32_2.Left = triangle32_1.Left
											triangle32_2.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			' Same occupancy test as in the first branch, run against this branch's snapped
			' position.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							
							If ctrl4.Enabled = False Then
								If triangle32_2.Top = ctrl4.Top And triangle32_2.Left = ctrl4.Left And ctrl4.Name <> "triangle32_2" Then
									
									triangle32_2.Enabled = True
									triangle32_2.Top = triangle32_1.Top
									triangle32_2.Left = triangle32_1.Left
									triangle32_2.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			' Row 1 pairs the neighbour's g value with the tile's own d value (chiffre1d). This
			' mirrors the first branch's pairing.
			If trg2 = 1 Then
				affichedroite = New calculseul
				affichedroite.Show()
				If operation = 1 Then
					affichedroite.chiffre1.Text = chiffre2g
					affichedroite.chiffre2.Text = chiffre1d
					affichedroite.signe1.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre2g > chiffre1d Then
						affichedroite.chiffre1.Text = chiffre2g
						affichedroite.chiffre2.Text = chiffre1d
						
					Else
						affichedroite.chiffre1.Text = chiffre1d
						affichedroite.chiffre2.Text = chiffre2g
					End If
					affichedroite.signe1.Text = "-"
					
					
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						affichedroite.chiffre1.Text = chiffre2g
						affichedroite.chiffre2.Text = chiffre1d
					Else
						affichedroite.chiffre1.Text = chiffre1d
						affichedroite.chiffre2.Text = chiffre2g
					End If
					affichedroite.signe1.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre2g > chiffre1d Then
						affichedroite.chiffre1.Text = chiffre2g
						affichedroite.chiffre2.Text = chiffre1d
					Else
						affichedroite.chiffre1.Text = chiffre1d
						affichedroite.chiffre2.Text = chiffre2g
					End If
					affichedroite.signe1.Text = ":"
				End If
				If trd2 = 1 Then
					
					If operation = 1 Then
						affichedroite.chiffre3.Text = chiffre3d
						affichedroite.chiffre4.Text = chiffre1g
						affichedroite.signe2.Text = "+"
						
					ElseIf operation = 2 Then 
						If chiffre3d > chiffre1g Then
							affichedroite.chiffre3.Text = chiffre3d
							affichedroite.chiffre4.Text = chiffre1g
						Else
							affichedroite.chiffre3.Text = chiffre1g
							affichedroite.chiffre4.Text = chiffre3d
						End If
						affichedroite.signe2.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							affichedroite.chiffre3.Text = chiffre3d
							affichedroite.chiffre4.Text = chiffre1g
						Else
							affichedroite.chiffre3.Text = chiffre1g
							affichedroite.chiffre4.Text = chiffre3d
						End If
						affichedroite.signe2.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre3d > chiffre1g Then
							affichedroite.chiffre3.Text = chiffre3d
							affichedroite.chiffre4.Text = chiffre1g
						Else
							affichedroite.chiffre3.Text = chiffre1g
							affichedroite.chiffre4.Text = chiffre3d
						End If
						affichedroite.signe2.Text = ":"
					End If
					
				End If
				
				If trh2 = 1 Then
					
					
					If operation = 1 Then
						affichedroite.chiffre5.Text = chiffre4b
						affichedroite.chiffre6.Text = chiffre1h
						affichedroite.signe3.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre4b > chiffre1h Then
							affichedroite.chiffre5.Text = chiffre4b
							affichedroite.chiffre6.Text = chiffre1h
						Else
							affichedroite.chiffre5.Text = chiffre1h
							affichedroite.chiffre6.Text = chiffre4b
						End If
						affichedroite.signe3.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							affichedroite.chiffre5.Text = chiffre4b
							affichedroite.chiffre6.Text = chiffre1h
						Else
							affichedroite.chiffre5.Text = chiffre1h
							affichedroite.chiffre6.Text = chiffre4b
						End If
						affichedroite.signe3.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre4b > chiffre1h Then
							affichedroite.chiffre5.Text = chiffre4b
							affichedroite.chiffre6.Text = chiffre1h
						Else
							affichedroite.chiffre5.Text = chiffre1h
							affichedroite.chiffre6.Text = chiffre4b
						End If
						affichedroite.signe3.Text = ":"
					End If
					
				End If
				
				' Absent rows are blanked and locked exactly as in the first branch.
				If trd2 = 0 Then
					affichedroite.chiffre3.Text = "/"
					affichedroite.chiffre4.Text = "/"
					affichedroite.resultat2.Text = "/"
					affichedroite.resultat2.Enabled = False
				End If
				
				If trh2 = 0 Then
					affichedroite.chiffre5.Text = "/"
					affichedroite.chiffre6.Text = "/"
					affichedroite.resultat3.Text = "/"
					affichedroite.resultat3.Enabled = False
				End If
				If trd2 = 0 And trh2 = 0 Then
					affichedroite.total.Text = "/"
					affichedroite.total.Enabled = False
				End If
				If chiffremultiple = 1 Then
					affichedroite.m1.Text = nombrechiffre & " x"
					affichedroite.m2.Text = nombrechiffre & " x"
					If trd2 = 1 Then
						affichedroite.m3.Text = nombrechiffre & " x"
						affichedroite.m4.Text = nombrechiffre & " x"
					End If
					If trh2 = 1 Then
						affichedroite.m5.Text = nombrechiffre & " x"
						affichedroite.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		
		' Third placement, tried only if neither horizontal placement snapped: the tile snaps into
		' the cell 53 pixels below a placed tile, checked on its b key.
		If trg1 = 0 And trg2 = 0 Then
			
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							
							If ctrl.Enabled = False And triangle32_2.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
								couleur_triangle()
								
								' Example: ctrl.Top 100 gives a target Top of 153. A tile at Top
								' 160 has 160 - 100 - 53 = 7, so it snaps to Top 153 at the same
								' Left.
								If triangle32_2.Top - ctrl.Top - 53 <= 10 And triangle32_2.Top - ctrl.Top - 53 >= -10 And triangle32_2.Left - ctrl.Left <= 10 And triangle32_2.Left - ctrl.Left >= -10 Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "b"
										chiffrage()
										chiffre2b = chiffreb
										triangle32_2.Top = ctrl.Top + 53
										triangle32_2.Left = ctrl.Left
										triangle32_2.Enabled = False
										trg3 = 1
									Else
										triangle32_2.Top = triangle32_1.Top
										triangle32_2.Left = triangle32_1.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			If trg3 = 1 Then
				
			' Row 2 comes from a placed tile exactly 30 pixels to the left. It is checked on its d
			' key with colour codes 1 or 4.
			For c = 1 To 61
				For d = 1 To 5 Step 2
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
								couleur_triangle()
								If triangle32_2.Left - 30 = ctrl2.Left And triangle32_2.Top = ctrl2.Top Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
										chiffrage()
										chiffre3d = chiffred
										trd3 = 1
									Else
										triangle32_2.Top = triangle32_1.Top
										triangle32_2.Left = triangle32_1.Left
										triangle32_2.Enabled = True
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
				For g = 1 To 5 Step 2
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
								couleur_triangle()
								' Unlike the other branches, row 3 here comes from the tile 30
								' pixels to the right on its g key, not from the tile above. Its
								' value goes into chiffre4g and sets trh3.
								If triangle32_2.Left + 30 = ctrl3.Left And triangle32_2.Top = ctrl3.Top Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
										chiffrage()
										chiffre4g = chiffreg
										trh3 = 1
									Else
										triangle32_2.Top = triangle32_1.Top
										triangle32_2.Left = triangle32_1.Left
										triangle32_2.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
			End If
			
			' Occupancy test again, undoing the drop if another placed tile shares the exact
			' position.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							
							If ctrl4.Enabled = False Then
								If triangle32_2.Top = ctrl4.Top And triangle32_2.Left = ctrl4.Left And ctrl4.Name <> "triangle32_2" Then
									
									triangle32_2.Enabled = True
									triangle32_2.Top = triangle32_1.Top
									triangle32_2.Left = triangle32_1.Left
									triangle32_2.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			' Row 1 pairs the b value of the tile above with the tile's own h value. Row 3 pairs
			' chiffre4g with chiffre1d.
			If trg3 = 1 Then
				affichehaut = New calculseul
				affichehaut.Show()
				
				If operation = 1 Then
					affichehaut.chiffre1.Text = chiffre2b
					affichehaut.chiffre2.Text = chiffre1h
					affichehaut.signe1.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre2b > chiffre1h Then
						affichehaut.chiffre1.Text = chiffre2b
						affichehaut.chiffre2.Text = chiffre1h
						
					Else
						affichehaut.chiffre1.Text = chiffre1h
						affichehaut.chiffre2.Text = chiffre2b
					End If
					affichehaut.signe1.Text = "-"
					
					
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						affichehaut.chiffre1.Text = chiffre2b
						affichehaut.chiffre2.Text = chiffre1h
					Else
						affichehaut.chiffre1.Text = chiffre1h
						affichehaut.chiffre2.Text = chiffre2b
					End If
					affichehaut.signe1.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre2b > chiffre1h Then
						affichehaut.chiffre1.Text = chiffre2b
						affichehaut.chiffre2.Text = chiffre1h
					Else
						affichehaut.chiffre1.Text = chiffre1h
						affichehaut.chiffre2.Text = chiffre2b
					End If
					affichehaut.signe1.Text = ":"
				End If
				If trd3 = 1 Then
					
					If operation = 1 Then
						affichehaut.chiffre3.Text = chiffre3d
						affichehaut.chiffre4.Text = chiffre1g
						affichehaut.signe2.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre3d > chiffre1g Then
							affichehaut.chiffre3.Text = chiffre3d
							affichehaut.chiffre4.Text = chiffre1g
						Else
							affichehaut.chiffre3.Text = chiffre1g
							affichehaut.chiffre4.Text = chiffre3d
						End If
						affichehaut.signe2.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							affichehaut.chiffre3.Text = chiffre3d
							affichehaut.chiffre4.Text = chiffre1g
						Else
							affichehaut.chiffre3.Text = chiffre1g
							affichehaut.chiffre4.Text = chiffre3d
						End If
						affichehaut.signe2.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre3d > chiffre1g Then
							affichehaut.chiffre3.Text = chiffre3d
							affichehaut.chiffre4.Text = chiffre1g
						Else
							affichehaut.chiffre3.Text = chiffre1g
							affichehaut.chiffre4.Text = chiffre3d
						End If
						affichehaut.signe2.Text = ":"
					End If
				End If
				
				If trh3 = 1 Then
					If operation = 1 Then
						affichehaut.chiffre5.Text = chiffre4g
						affichehaut.chiffre6.Text = chiffre1d
						affichehaut.signe3.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre4g > chiffre1d Then
							affichehaut.chiffre5.Text = chiffre4g
							affichehaut.chiffre6.Text = chiffre1d
						Else
							affichehaut.chiffre5.Text = chiffre1d
							affichehaut.chiffre6.Text = chiffre4g
						End If
						affichehaut.signe3.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							affichehaut.chiffre5.Text = chiffre4g
							affichehaut.chiffre6.Text = chiffre1d
						Else
							affichehaut.chiffre5.Text = chiffre1d
							affichehaut.chiffre6.Text = chiffre4g
						End If
						affichehaut.signe3.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre4g > chiffre1d Then
							affichehaut.chiffre5.Text = chiffre4g
							affichehaut.chiffre6.Text = chiffre1d
						Else
							affichehaut.chiffre5.Text = chiffre1d
							affichehaut.chiffre6.Text = chiffre4g
						End If
						affichehaut.signe3.Text = ":"
					End If
				End If
				
				' Missing rows and the total are handled as in the other two forms.
				If trd3 = 0 Then
					affichehaut.chiffre3.Text = "/"
					affichehaut.chiffre4.Text = "/"
					affichehaut.resultat2.Text = "/"
					affichehaut.resultat2.Enabled = False
				End If
				If trh3 = 0 Then
					affichehaut.chiffre5.Text = "/"
					affichehaut.chiffre6.Text = "/"
					affichehaut.resultat3.Text = "/"
					affichehaut.resultat3.Enabled = False
				End If
				If trd3 = 0 And trh3 = 0 Then
					affichehaut.total.Text = "/"
					affichehaut.total.Enabled = False
				End If
				If chiffremultiple = 1 Then
					affichehaut.m1.Text = nombrechiffre & " x"
					affichehaut.m2.Text = nombrechiffre & " x"
					If trd3 = 1 Then
						affichehaut.m3.Text = nombrechiffre & " x"
						affichehaut.m4.Text = nombrechiffre & " x"
					End If
					
					If trh3 = 1 Then
						affichehaut.m5.Text = nombrechiffre & " x"
						affichehaut.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		
		' None of the three placements snapped, so the tile goes back to triangle32_1's position.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle32_2.Top = triangle32_1.Top
			triangle32_2.Left = triangle32_1.Left
		End If
		' Counts each successful placement in compteurtriangle and shows the new count in the
		' compteur control.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
	End Sub
End Class
