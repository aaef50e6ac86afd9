' Snaps the dragged tile triangle24_3 onto tiles already placed in Panel1 when a mouse button is
' released, then opens a calculseul form that builds arithmetic exercises from the edge values
' that meet. Three placement paths are tried in order: an anchor on the tile's left, an anchor on
' its right, then an anchor below it. Each later path runs only when the earlier ones snapped
' nothing. After a path snaps, the code checks the other sides for exact neighbours and rejects a
' drop onto an occupied slot. The handler shares state with the rest of the form through fields
' and through the helpers couleur_triangle and chiffrage, which communicate via couleur1/couleur
' and chiffre/chiffreg/chiffred/chiffreh.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class jeua3
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Any release other than the right button runs the placement checks, including a middle
	''' release. A rejected drop puts the tile back at triangle24_2's position and ends the handler
	''' early. An accepted drop leaves the tile disabled at its snapped position and increments
	''' compteurtriangle.
	''' </summary>
	Private Sub triangle24_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_3.MouseUpEvent
		' One form variable per placement path. At most one of them is created per release,
		' because the second path needs trg1 = 0 and the third needs trg1 = 0 and trg2 = 0.
		Dim calcul, calcul2, calcul3 As calculseul
		
		' The right button hides this tile and shows triangle24_4 in its place; the placement checks
		' below do not run after a right release.
		If e.button = 2 Then
			triangle24_3.Visible = False
			triangle24_4.Visible = True
			triangle24_4.BringToFront()
			Exit Sub
		End If
		
		' Only a left release clears _mouseDown.
		If e.button = 1 Then
			_mouseDown = False
		End If
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		' These are the three values this tile contributes. chiffre1g is paired with a tile on its
		' left, chiffre1d with one on its right, and chiffre1b with the tile below.
		chiffre1g = 6
		chiffre1d = 4
		chiffre1b = 9
		' First path: look for a placed anchor that this tile can sit just to the right of.
		' Candidate names use even suffixes 2, 4 and 6 for rows 1 to 61, and each name is compared
		' against every control in Panel1.
		For a = 1 To 61
			
			For b = 2 To 6 Step 2
				
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' A candidate counts only if it is disabled, which is how these scans
						' recognise a placed tile, and lies above socle1.Top minus one tile
						' height.
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
							' Mid from position 9 drops the 8-character "triangle" prefix. For
							' "triangle24_3" this gives "coul24_3d", the key for the anchor's
							' right-hand edge.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							' couleur_triangle runs for each candidate before the distance test;
							' the code below reads its outcome from couleur.
							couleur_triangle()
							' Accepts a drop within 10 px of the slot 30 px right of the anchor.
							' Example: anchor at (Left 100, Top 200) gives a target of (130, 200);
							' a drop at (137, 205) differs by 7 and 5, so it snaps.
							If triangle24_3.Top - ctrl.Top <= 10 And triangle24_3.Top - ctrl.Top >= -10 And triangle24_3.Left - (ctrl.Left + 30) <= 10 And triangle24_3.Left - (ctrl.Left + 30) >= -10 Then
								' Only colour codes 1 or 4 are compatible on this edge. Any other
								' code inside the snap range rejects the drop at once, even if
								' another anchor could still match.
								If couleur = 1 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									Call chiffrage()
									chiffre2d = chiffred
									' Snapping sets the exact grid position, so the neighbour
									' checks below can use exact equality. Disabling the tile
									' makes it count as placed for the same Enabled = False test
									' used on other tiles.
									triangle24_3.Top = ctrl.Top
									triangle24_3.Left = ctrl.Left + 30
									triangle24_3.Enabled = False
									' The scan does not stop at a match, so a later anchor within
									' range can overwrite chiffre2d and the position.
									trg1 = 1
								Else
									' Rejection sends the tile back to triangle24_2's position
									' without counting a placement.
									triangle24_3.Top = triangle24_2.Top
									triangle24_3.Left = triangle24_2.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next 
			Next b
		Next a
		
		' With the tile snapped, check for a placed tile exactly 30 px to its right, whose left
		' edge ("g") touches this tile's right edge.
		If trg1 = 1 Then
			For c = 1 To 61
				
				For d = 2 To 6 Step 2
					
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								If triangle24_3.Left + 30 = ctrl2.Left And triangle24_3.Top = ctrl2.Top Then
									' Codes 2 or 4 are accepted for a left edge. On a mismatch the
									' tile is re-enabled as well as moved, because the snap above
									' had disabled it.
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										Call chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
										
									Else
										triangle24_3.Top = triangle24_2.Top
										triangle24_3.Left = triangle24_2.Left
										triangle24_3.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next d
			Next c
		End If
		
		'++++++++++++tori++++++++++++++++++
		If trg1 = 1 Then
			' Check for a placed tile exactly 53 px lower at the same Left, using its "h" key.
			' Accepted codes are 3 or 4, and its value goes to chiffre4h.
			For f = 1 To 61
				
				For g = 2 To 6 Step 2
					
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								couleur_triangle()
								If triangle24_3.Top + 53 = ctrl3.Top And triangle24_3.Left = ctrl3.Left Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
										Call chiffrage()
										chiffre4h = chiffreh
										trh1 = 1
									Else
										triangle24_3.Top = triangle24_2.Top
										triangle24_3.Left = triangle24_2.Left
										triangle24_3.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl3
				Next g
			Next f
		End If
		
		' Occupancy check: tiles with odd suffixes 1, 3 and 5 share this tile's slots. If one is
		' already at exactly this Top and Left, the drop is rejected. The name test stops the tile
		' matching itself. This runs even when trg1 is 0, and then compares the unsnapped drop
		' position.
		For h = 1 To 61
			
			For i = 1 To 5 Step 2
				
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							If triangle24_3.Top = ctrl4.Top And triangle24_3.Left = ctrl4.Left And ctrl4.Name <> "triangle24_3" Then
								triangle24_3.Enabled = True
								triangle24_3.Top = triangle24_2.Top
								triangle24_3.Left = triangle24_2.Left
								triangle24_3.Enabled = True
								Exit Sub
							End If
						End If
						
					End If
				Next ctrl4
			Next i
		Next h
		
		
		
		' Fills the exercise form. Row 1 pairs the anchor's right-edge value with chiffre1g, row 2
		' pairs the right neighbour's value with chiffre1d, and row 3 pairs the lower value with
		' chiffre1b.
		If trg1 = 1 Then
			calcul = New calculseul
			calcul.Show()
			' operation selects the sign: 1 add, 2 subtract, 3 multiply, 4 divide. Any other value
			' leaves row 1's labels as the form created them.
			If operation = 1 Then
				calcul.chiffre1.Text = chiffre2d
				calcul.chiffre2.Text = chiffre1g
				calcul.signe1.Text = "+"
			ElseIf operation = 2 Then 
				' For subtraction the larger value, as compared by >, goes first. For example,
				' chiffre2d = 3 and chiffre1g = 6 give "6 - 3" rather than a negative result.
				If chiffre2d > chiffre1g Then
					calcul.chiffre1.Text = chiffre2d
					calcul.chiffre2.Text = chiffre1g
				Else
					calcul.chiffre1.Text = chiffre1g
					calcul.chiffre2.Text = chiffre2d
				End If
				calcul.signe1.Text = "-"
			ElseIf operation = 3 Then 
				' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. This randomly
				' picks which factor is written first.
				Randomize()
				mul = CInt(Int((2 * Rnd()) + 1))
				If mul = 1 Then
					calcul.chiffre1.Text = chiffre2d
					calcul.chiffre2.Text = chiffre1g
				Else
					calcul.chiffre1.Text = chiffre1g
					calcul.chiffre2.Text = chiffre2d
				End If
				calcul.signe1.Text = "x"
			ElseIf operation = 4 Then 
				' Division also puts the larger value first, so 6 and 3 show as "6 : 3".
				If chiffre2d > chiffre1g Then
					calcul.chiffre1.Text = chiffre2d
					calcul.chiffre2.Text = chiffre1g
				Else
					calcul.chiffre1.Text = chiffre1g
					calcul.chiffre2.Text = chiffre2d
				End If
				calcul.signe1.Text = ":"
				
			End If
			
			' Row 2 is filled only when the right-hand neighbour matched, using the same ordering
			' rules per operation as row 1.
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
					mul = CInt(Int((2 * Rnd()) + 1))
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
			
			' Row 3 is filled only when the tile below matched.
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
					mul = CInt(Int((2 * Rnd()) + 1))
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
			' Rows with no neighbour show "/" in every box, and their result box is disabled so no
			' answer can be typed there.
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
			' With only row 1 in use there is nothing to add up, so the total box is disabled too.
			If trd1 = 0 And trh1 = 0 Then
				calcul.total.Text = "/"
				calcul.total.Enabled = False
			End If
			
			' When chiffremultiple is 1, each used operand gets a "nombrechiffre x" prefix label.
			' Rows without a neighbour keep their labels unchanged.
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
		
		
		
		' Second path: the anchor is on the right, so the tile must sit 30 px left of it. The keys
		' swap: the anchor's left edge ("g", codes 2 or 4) meets this tile's right edge.
		If trg1 = 0 Then
			For a = 1 To 61
				
				For b = 2 To 6 Step 2
					
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()
								' Uses the same ±10 px tolerance, around (ctrl.Left - 30,
								' ctrl.Top).
								If triangle24_3.Top - ctrl.Top <= 10 And triangle24_3.Top - ctrl.Top >= -10 And triangle24_3.Left - (ctrl.Left - 30) <= 10 And triangle24_3.Left - (ctrl.Left - 30) >= -10 Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										Call chiffrage()
										chiffre2g = chiffreg
										triangle24_3.Top = ctrl.Top
										triangle24_3.Left = ctrl.Left - 30
										triangle24_3.Enabled = False
										trg2 = 1
										' gauche is set only on this path, and this handler never
										' clears it.
										gauche = 1
									Else
										triangle24_3.Top = triangle24_2.Top
										triangle24_3.Left = triangle24_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			'++++++++++++++2
			If trg2 = 1 Then
				' Check for a placed tile exactly 30 px to the left. Its right edge ("d", codes 1
				' or 4) meets this tile's left edge, and its value goes to chiffre3d.
				For c = 1 To 61
					
					For d = 2 To 6 Step 2
						
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle24_3.Left - 30 = ctrl2.Left And triangle24_3.Top = ctrl2.Top Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											Call chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle24_3.Top = triangle24_2.Top
											triangle24_3.Left = triangle24_2.Left
											triangle24_3.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl2
					Next d
				Next c
			End If
			
			'++++++++++++tori++++++++++++++++++
			If trg2 = 1 Then
				' Check the tile below for this path, the same way as in the first path; it also
				' writes chiffre4h.
				For f = 1 To 61
					
					For g = 2 To 6 Step 2
						
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
									couleur_triangle()
									If triangle24_3.Top + 53 = ctrl3.Top And triangle24_3.Left = ctrl3.Left Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
											Call chiffrage()
											chiffre4h = chiffreh
											trh2 = 1
										Else
											triangle24_3.Top = triangle24_2.Top
											triangle24_3.Left = triangle24_2.Left
											triangle24_3.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If
			
			' This occupancy check runs whenever the first path did not snap, including when this
			' path did not snap either.
			For h = 1 To 61
				
				For i = 1 To 5 Step 2
					
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle24_3.Top = ctrl4.Top And triangle24_3.Left = ctrl4.Left And ctrl4.Name <> "triangle24_3" Then
									triangle24_3.Enabled = True
									triangle24_3.Top = triangle24_2.Top
									triangle24_3.Left = triangle24_2.Left
									triangle24_3.Enabled = True
									Exit Sub
								End If
							End If
							
						End If
					Next ctrl4
				Next i
			Next h
			
			' Row 1 pairs the right anchor's left-edge value chiffre2g with chiffre1d. Row 2 pairs
			' the left neighbour's chiffre3d with chiffre1g.
			If trg2 = 1 Then
				calcul2 = New calculseul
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
					mul = CInt(Int((2 * Rnd()) + 1))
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
						mul = CInt(Int((2 * Rnd()) + 1))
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
						mul = CInt(Int((2 * Rnd()) + 1))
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
				' Unused rows and the total are marked "/" and disabled, as in the first form.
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
		
		' Third path, tried only when both side paths failed: the anchor lies below, and the tile
		' sits 53 px above it at the same Left.
		If trg1 = 0 And trg2 = 0 Then
			For a = 1 To 61
				
				For b = 2 To 6 Step 2
					
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
								couleur_triangle()
								' The vertical test is Top - (ctrl.Top - 53) within ±10. Example:
								' anchor Top 300 gives a target of 247, so a drop at Top 255
								' differs by 8 and snaps.
								If triangle24_3.Top - ctrl.Top + 53 <= 10 And triangle24_3.Top - ctrl.Top + 53 >= -10 And triangle24_3.Left - ctrl.Left <= 10 And triangle24_3.Left - ctrl.Left >= -10 Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "h"
										Call chiffrage()
										chiffre2h = chiffreh
										' The tile snaps to the exact slot above the anchor, and
										' its value chiffre2h is later paired with chiffre1b.
										triangle24_3.Top = ctrl.Top - 53
										triangle24_3.Left = ctrl.Left
										triangle24_3.Enabled = False
										trg3 = 1
									Else
										triangle24_3.Top = triangle24_2.Top
										triangle24_3.Left = triangle24_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			'++++++++++++++2
			If trg3 = 1 Then
				' Check for a placed tile exactly 30 px to the left, whose right-edge ("d", codes
				' 1 or 4) value goes to chiffre3d.
				For c = 1 To 61
					
					For d = 2 To 6 Step 2
						
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle24_3.Left - 30 = ctrl2.Left And triangle24_3.Top = ctrl2.Top Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											Call chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle24_3.Top = triangle24_2.Top
											triangle24_3.Left = triangle24_2.Left
											triangle24_3.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl2
					Next d
				Next c
			End If
			
			'++++++++++++tori++++++++++++++++++
			If trg3 = 1 Then
				' Check for a placed tile exactly 30 px to the right, using its "g" key with codes
				' 2 or 4. A match writes chiffre3g and sets trd3.
				For f = 1 To 61
					
					For g = 2 To 6 Step 2
						
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()
									If triangle24_3.Left + 30 = ctrl3.Left And triangle24_3.Top = ctrl3.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
											Call chiffrage()
											chiffre3g = chiffreg
											trd3 = 1
										Else
											triangle24_3.Top = triangle24_2.Top
											triangle24_3.Left = triangle24_2.Left
											triangle24_3.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If
			
			' Same occupancy check as in the other paths; it runs whenever neither side path
			' snapped.
			For h = 1 To 61
				
				For i = 1 To 5 Step 2
					
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle24_3.Top = ctrl4.Top And triangle24_3.Left = ctrl4.Left And ctrl4.Name <> "triangle24_3" Then
									triangle24_3.Enabled = True
									triangle24_3.Top = triangle24_2.Top
									triangle24_3.Left = triangle24_2.Left
									triangle24_3.Enabled = True
									Exit Sub
								End If
							End If
							
						End If
					Next ctrl4
				Next i
			Next h
			
			' Row 1 pairs the lower anchor's chiffre2h with chiffre1b, and row 2 pairs chiffre3d
			' with chiffre1g when trd3 is set.
			If trg3 = 1 Then
				calcul3 = New calculseul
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
					mul = CInt(Int((2 * Rnd()) + 1))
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
						mul = CInt(Int((2 * Rnd()) + 1))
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
				
				' Row 3 is filled only when trh3 is 1.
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
						mul = CInt(Int((2 * Rnd()) + 1))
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
				' Unused rows and the total are marked "/" and disabled, as in the other forms.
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
		
		
		' Exactly one path can set its trg flag, so each accepted release adds one to the
		' placement counter shown in compteur.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle += 1
			compteur.Text = compteurtriangle
		End If
		' A release that matched no anchor sends the tile back to triangle24_2's position. Enabled
		' is not changed here, because no snap disabled it.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle24_3.Top = triangle24_2.Top
			triangle24_3.Left = triangle24_2.Left
		End If
	End Sub
End Class
