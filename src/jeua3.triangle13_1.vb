' Handles the mouse release after a drag of the game piece triangle13_1 on Panel1. It tries to
' anchor the piece against a piece already placed on the panel, in three modes tried in order:
' just right of it, just left of it, or just above it. Each mode checks colour codes for the
' anchor and for any neighbours at exact offsets, and rejects any drop that sits on an
' odd-numbered piece. If a mode succeeds, the method opens one calculseul window whose rows pair
' this piece's fixed values with the neighbours' values under the current operation, and it bumps
' the piece counter. A colour mismatch, a stacked drop or no anchor at all returns the piece to
' the position of triangle13_2.
Option Strict Off
Option Explicit On
Partial Public Class jeua3
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' The loop counters, built names, controls, colour codes, values and flags used here are
	''' declared outside this method, so their values carry over between calls and are shared with
	''' couleur_triangle and chiffrage.
	''' </summary>
	Private Sub triangle13_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_1.MouseUpEvent
		' Only one of these three windows can be created per call, because mode 2 runs only when
		' mode 1 failed and mode 3 only when both failed.
		Dim calculseul1 As calculseul
		Dim calculseul2 As calculseul
		Dim calculseul3 As calculseul
		
		' A right click hides the piece and shows triangle13_2 in front, and the placement checks
		' below do not run.
		If e.button = 2 Then
			triangle13_1.Visible = False 'jeu terminé
			triangle13_2.Visible = True
			triangle13_2.BringToFront()
			Exit Sub
		End If
		
		' Only the left button clears the drag flag, but any button other than the right one still
		' runs the placement checks below.
		If e.button = 1 Then
			_mouseDown = False
		End If
		
		' Every flag is reset on each release. The suffix 1, 2 or 3 is the anchoring mode. trg*
		' means the piece was anchored, and trd* and trh* mean a side or lower neighbour matched
		' in that mode.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		
		trg2 = 0
		trd2 = 0
		trh2 = 0
		
		trg3 = 0
		trd3 = 0
		trh3 = 0
		
		' These are this piece's fixed values. In the result rows, 4 is paired with the piece
		' touching it from the left, 9 with the piece on its right and 7 with the piece below.
		chiffre1g = 4
		chiffre1d = 9
		chiffre1b = 7
		
		' Mode 1 scans the even-numbered pieces triangle1_2 to triangle61_6. Only pieces that are
		' already placed (disabled) and higher than socle1.Top minus triangle1_1's height are used
		' as anchors. The scan does not stop at a match.
		For a = 1 To 61
			For b = 2 To 6 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls
					
					If ctrl.Name = triangle Then
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
							
							' Mid from character 9 drops the 8-letter prefix "triangle", so
							' "triangle12_4" gives "12_4" and the colour key "coul12_4d".
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							
							' couleur1 is set just before this call, and couleur is tested right
							' after it.
							couleur_triangle()
							
							' The drop must land within 10 px both ways of the spot 30 px right of
							' the anchor. For an anchor at Left 100 and Top 200, a drop at Left
							' 135 and Top 195 gives offsets of 5 and -5, so it is accepted.
							If triangle13_1.Top - ctrl.Top <= 10 And triangle13_1.Top - ctrl.Top >= -10 And triangle13_1.Left - (ctrl.Left + 30) <= 10 And triangle13_1.Left - (ctrl.Left + 30) >= -10 Then
								
								' A d-side colour code of 1 or 4 is accepted. chiffrage is then
								' run on the same key, and its chiffred result becomes the
								' anchor's value.
								If couleur = 1 Or couleur = 4 Then
									
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									chiffrage() 'on retrouve le chiffre de l'image
									chiffre2d = chiffred
									
									' Snapping to the exact offset lets the neighbour checks below
									' compare positions with plain equality instead of a
									' tolerance.
									triangle13_1.Top = ctrl.Top
									triangle13_1.Left = ctrl.Left + 30
									
									
									' Disabling the piece marks it as placed, which is the same
									' test this method applies to every other piece, so later
									' drops can anchor on it.
									triangle13_1.Enabled = False
									trg1 = 1 'triangle1_1 est glissé à gauche sur le triangle vert
								Else
									' A matching position with the wrong colour sends the piece
									' back and ends the call, so no other mode is tried.
									triangle13_1.Top = triangle13_2.Top
									triangle13_1.Left = triangle13_2.Left
									Exit Sub
								End If
							End If
						End If
					End If
					
				Next ctrl
			Next b
		Next a
		
		' Once anchored, this looks for a placed piece exactly 30 px to the right at the same
		' height. With the piece snapped to Left 130, that neighbour must be at Left 160.
		If trg1 = 1 Then
			For c = 1 To 61
				For d = 2 To 6 Step 2
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls
						
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								
								
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								
								couleur_triangle()
								
								If triangle13_1.Left + 30 = ctrl2.Left And triangle13_1.Top = ctrl2.Top Then
									
									' The neighbour's g-side code must be 1 of 3 or 4. Its value
									' then pairs with chiffre1d in row two.
									If couleur = 3 Or couleur = 4 Then
										
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage() 'on retrouve le chiffre de l'image
										chiffre3g = chiffreg
										
										trd1 = 1
										
									Else 
										' The piece was disabled when it snapped, so a rejection
										' here must also re-enable it, or it would stay marked as
										' placed at its old spot.
										triangle13_1.Top = triangle13_2.Top
										triangle13_1.Left = triangle13_2.Left
										triangle13_1.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
						
					Next ctrl2
				Next d
			Next c
		End If
		
		' This check looks for a placed piece exactly 53 px lower in the same column, whose h-side
		' code must be 2 or 4.
		If trg1 = 1 Then
			'vérifier s'il y a un triangle à droite de triangle1_1
			For f = 1 To 61
				For g = 2 To 6 Step 2
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Panel1.Controls
						
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								
								couleur_triangle()
								
								If triangle13_1.Top + 53 = ctrl3.Top And triangle13_1.Left = ctrl3.Left Then
									
									If couleur = 2 Or couleur = 4 Then
										
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
										chiffrage() 'on retrouve le chiffre de l'image
										
										chiffre4h = chiffreh
										
										trh1 = 1
										
									Else 
										' Same rollback as for the side neighbour: the piece is
										' restored and re-enabled, and the call ends before any
										' window opens.
										triangle13_1.Top = triangle13_2.Top
										triangle13_1.Left = triangle13_2.Left
										triangle13_1.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
						
					Next ctrl3
				Next g
			Next f
		End If
		
		'vérifier s'il y a un triangle dessous
		
		
		For h = 1 To 61
			' This runs whatever the outcome of mode 1. It scans the odd-numbered pieces, and any
			' placed one at exactly the same Top and Left as this piece rejects the drop.
			For i = 1 To 5 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls
					
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							' The name test is needed because triangle13_1 is itself odd-numbered
							' and, once snapped, disabled, so without it the piece would always
							' collide with itself.
							If triangle13_1.Top = ctrl4.Top And triangle13_1.Left = ctrl4.Left And ctrl4.Name <> "triangle13_1" Then 'aucun triangle dessous triangle1_1
								triangle13_1.Enabled = True
								triangle13_1.Top = triangle13_2.Top
								triangle13_1.Left = triangle13_2.Left
								triangle13_1.Enabled = True
								Exit Sub
							End If
							
						End If
					End If
					
				Next ctrl4
			Next i
		Next h
		
		
'Resultat à ajouter

		If trg1 = 1 Then
			'voir plus haut trg1,trgd1,trdh1
			calculseul1 = New calculseul
			' The window is shown first and its rows are filled in afterwards. Row one always
			' pairs the anchor's value with this piece's facing value.
			calculseul1.Show()
			' operation selects the sign: 1 plus, 2 minus, 3 times, 4 divide. Any other value
			' leaves the row's numbers and sign unset.
			If operation = 1 Then 'Plus
				calculseul1.chiffre1.Text = chiffre2d
				calculseul1.chiffre2.Text = chiffre1g
				calculseul1.signe1.Text = "+"
			ElseIf operation = 2 Then 'Moins
				' For subtraction the larger value goes first. With chiffre2d = 3 and chiffre1g =
				' 4 the row reads 4 - 3, and on a tie chiffre1g goes first.
				If chiffre2d > chiffre1g Then
					calculseul1.chiffre1.Text = chiffre2d
					calculseul1.chiffre2.Text = chiffre1g
					
				Else
					calculseul1.chiffre1.Text = chiffre1g
					calculseul1.chiffre2.Text = chiffre2d
				End If
				calculseul1.signe1.Text = "-"
			ElseIf operation = 3 Then 'multiplie
				' Int(2 * Rnd() + 1) yields 1 or 2, so the two factors appear in a random order.
				Randomize()
				mul = Int(2 * Rnd() + 1)
				If mul = 1 Then
					calculseul1.chiffre1.Text = chiffre2d
					calculseul1.chiffre2.Text = chiffre1g
				Else
					calculseul1.chiffre1.Text = chiffre1g
					calculseul1.chiffre2.Text = chiffre2d
				End If
				calculseul1.signe1.Text = "x"
			ElseIf operation = 4 Then 'divise
				' Division orders its operands the same way as subtraction, larger first.
				If chiffre2d > chiffre1g Then
					calculseul1.chiffre1.Text = chiffre2d
					calculseul1.chiffre2.Text = chiffre1g
					
				Else
					calculseul1.chiffre1.Text = chiffre1g
					calculseul1.chiffre2.Text = chiffre2d
				End If
				calculseul1.signe1.Text = ":"
				
			End If
			
			'Deuxième//////////////////////////////////////////
			
			If trd1 = 1 Then
				'voir plus haut trg1,trgd1,trdh1
				If operation = 1 Then 'Plus
					' Row two pairs the right neighbour's value, read from its g side, with this
					' piece's right value 9.
					calculseul1.chiffre3.Text = chiffre3g
					calculseul1.chiffre4.Text = chiffre1d
					calculseul1.signe2.Text = "+"
				ElseIf operation = 2 Then 'Moins
					If chiffre3g > chiffre1d Then
						calculseul1.chiffre3.Text = chiffre3g
						calculseul1.chiffre4.Text = chiffre1d
					Else
						calculseul1.chiffre3.Text = chiffre1d
						calculseul1.chiffre4.Text = chiffre3g
					End If
					calculseul1.signe2.Text = "-"
				ElseIf operation = 3 Then 'multiplie
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						calculseul1.chiffre3.Text = chiffre3g
						calculseul1.chiffre4.Text = chiffre1d
					Else
						calculseul1.chiffre3.Text = chiffre1d
						calculseul1.chiffre4.Text = chiffre3g
					End If
					calculseul1.signe2.Text = "x"
				ElseIf operation = 4 Then 'divise
					If chiffre3g > chiffre1d Then
						calculseul1.chiffre3.Text = chiffre3g
						calculseul1.chiffre4.Text = chiffre1d
					Else
						calculseul1.chiffre3.Text = chiffre1d
						calculseul1.chiffre4.Text = chiffre3g
					End If
					calculseul1.signe2.Text = ":"
					
				End If
			End If
			
			
			'troisème//////////////////////
			
			
			If trh1 = 1 Then
				'voir plus haut trg1,trgd1,trdh1
				If operation = 1 Then 'Plus
					' Row three pairs the lower neighbour's value with this piece's value 7.
					calculseul1.chiffre5.Text = chiffre4h
					calculseul1.chiffre6.Text = chiffre1b
					calculseul1.signe3.Text = "+"
				ElseIf operation = 2 Then 'Moins
					If chiffre4h > chiffre1b Then
						calculseul1.chiffre5.Text = chiffre4h
						calculseul1.chiffre6.Text = chiffre1b
					Else
						calculseul1.chiffre5.Text = chiffre1b
						calculseul1.chiffre6.Text = chiffre4h
					End If
					calculseul1.signe3.Text = "-"
				ElseIf operation = 3 Then 'multiplie
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						calculseul1.chiffre5.Text = chiffre4h
						calculseul1.chiffre6.Text = chiffre1b
					Else
						calculseul1.chiffre5.Text = chiffre1b
						calculseul1.chiffre6.Text = chiffre4h
					End If
					calculseul1.signe3.Text = "x"
				ElseIf operation = 4 Then 'divise
					If chiffre4h > chiffre1b Then
						calculseul1.chiffre5.Text = chiffre4h
						calculseul1.chiffre6.Text = chiffre1b
					Else
						calculseul1.chiffre5.Text = chiffre1b
						calculseul1.chiffre6.Text = chiffre4h
					End If
					calculseul1.signe3.Text = ":"
					
				End If
			End If
			
			
			' A row with no matched neighbour is filled with "/" and its answer box is disabled.
			If trd1 = 0 Then
				calculseul1.chiffre3.Text = "/"
				calculseul1.chiffre4.Text = "/"
				calculseul1.resultat2.Text = "/"
				calculseul1.resultat2.Enabled = False
			End If
			
			If trh1 = 0 Then
				calculseul1.chiffre5.Text = "/"
				calculseul1.chiffre6.Text = "/"
				calculseul1.resultat3.Text = "/"
				calculseul1.resultat3.Enabled = False
			End If
			
			' The total box is disabled only when both extra rows are absent, leaving a single
			' calculation.
			If trd1 = 0 And trh1 = 0 Then
				calculseul1.total.Text = "/"
				calculseul1.total.Enabled = False
			End If
			
			' When chiffremultiple is 1, each shown number gets a "nombrechiffre x" prefix label,
			' and only on rows that have operands.
			If chiffremultiple = 1 Then
				calculseul1.m1.Text = nombrechiffre & " x"
				calculseul1.m2.Text = nombrechiffre & " x"
				
				If trd1 = 1 Then
					calculseul1.m3.Text = nombrechiffre & " x"
					calculseul1.m4.Text = nombrechiffre & " x"
				End If
				
				If trh1 = 1 Then
					calculseul1.m5.Text = nombrechiffre & " x"
					calculseul1.m6.Text = nombrechiffre & " x"
				End If
				
			End If
			
		End If
		
		
		' Mode 2 mirrors mode 1: the piece is anchored 30 px left of a placed piece, and the
		' anchor's g-side code must be 3 or 4.
		If trg1 = 0 Then
			
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								
								couleur_triangle()
								
								' For an anchor at Left 100, the target is Left 70, so a drop at
								' Left 62 (offset -8) passes.
								If triangle13_1.Top - ctrl.Top <= 10 And triangle13_1.Top - ctrl.Top >= -10 And triangle13_1.Left - (ctrl.Left - 30) <= 10 And triangle13_1.Left - (ctrl.Left - 30) >= -10 Then
									
									If couleur = 3 Or couleur = 4 Then
										
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage() 'on retrouve le chiffre de l'image
										chiffre2g = chiffreg
										
										triangle13_1.Top = ctrl.Top
										triangle13_1.Left = ctrl.Left - 30
										
										
										triangle13_1.Enabled = False
										trg2 = 1 'triangle1_1 est glissé à gauche sur le triangle vert
										' gauche is set to 1 only in this mode.
										gauche = 1
										
									Else
										triangle13_1.Top = triangle13_2.Top
										triangle13_1.Left = triangle13_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
						
					Next ctrl
				Next b
			Next a
			
			If trg2 = 1 Then
				'vérifier s'il y a un triangle à gauche de triangle1_1
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									
									
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									
									couleur_triangle()
									
									' In mode 2 the side neighbour is looked for exactly 30 px
									' further left, and its d-side code must be 1 or 4.
									If triangle13_1.Left - 30 = ctrl2.Left And triangle13_1.Top = ctrl2.Top Then
										
										If couleur = 1 Or couleur = 4 Then
											
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage() 'on retrouve le chiffre de l'image
											chiffre3d = chiffred
											
											trd2 = 1
											
										Else
											triangle13_1.Top = triangle13_2.Top
											triangle13_1.Left = triangle13_2.Left
											triangle13_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
							
						Next ctrl2
					Next d
				Next c
			End If
			
			If trg2 = 1 Then
				'vérifier s'il y a un triangle à droite de triangle1_1
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
									
									couleur_triangle()
									
									' The lower-neighbour test is the same as in mode 1, but it
									' sets trh2.
									If triangle13_1.Top + 53 = ctrl3.Top And triangle13_1.Left = ctrl3.Left Then
										
										If couleur = 2 Or couleur = 4 Then
											
											chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
											chiffrage() 'on retrouve le chiffre de l'image
											
											chiffre4h = chiffreh
											trh2 = 1
											
										Else
											triangle13_1.Top = triangle13_2.Top
											triangle13_1.Left = triangle13_2.Left
											triangle13_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
							
						Next ctrl3
					Next g
				Next f
			End If
			
			' The stacking check is repeated here because mode 2 has just snapped the piece to a
			' new position.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle13_1.Top = ctrl4.Top And triangle13_1.Left = ctrl4.Left And ctrl4.Name <> "triangle13_1" Then 'aucun triangle dessous triangle1_1
									triangle13_1.Enabled = True
									triangle13_1.Top = triangle13_2.Top
									triangle13_1.Left = triangle13_2.Left
									triangle13_1.Enabled = True
									Exit Sub
								End If
								
							End If
						End If
						
					Next ctrl4
				Next i
			Next h
			
			If trg2 = 1 Then
				'voir plus haut trg2,trgd2,trdh2
				calculseul2 = New calculseul
				calculseul2.Show()
				If operation = 1 Then 'Plus
					' In window 2, row one pairs the anchor's value with this piece's right value
					' 9, and row two pairs the left neighbour with this piece's left value 4.
					calculseul2.chiffre1.Text = chiffre2g
					calculseul2.chiffre2.Text = chiffre1d
					calculseul2.signe1.Text = "+"
				ElseIf operation = 2 Then 'Moins
					If chiffre2g > chiffre1d Then
						calculseul2.chiffre1.Text = chiffre2g
						calculseul2.chiffre2.Text = chiffre1d
					Else
						calculseul2.chiffre1.Text = chiffre1d
						calculseul2.chiffre2.Text = chiffre2g
					End If
					calculseul2.signe1.Text = "-"
				ElseIf operation = 3 Then 'multiplie
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						calculseul2.chiffre1.Text = chiffre2g
						calculseul2.chiffre2.Text = chiffre1d
					Else
						calculseul2.chiffre1.Text = chiffre1d
						calculseul2.chiffre2.Text = chiffre2g
					End If
					calculseul2.signe1.Text = "x"
				ElseIf operation = 4 Then 'divise
					If chiffre2g > chiffre1d Then
						calculseul2.chiffre1.Text = chiffre2g
						calculseul2.chiffre2.Text = chiffre1d
					Else
						calculseul2.chiffre1.Text = chiffre1d
						calculseul2.chiffre2.Text = chiffre2g
					End If
					calculseul2.signe1.Text = ":"
				End If
				
				'Deuxième//////////////////////////////////////////
				
				If trd2 = 1 Then
					'voir plus haut trg2,trgd2,trdh2
					If operation = 1 Then 'Plus
						calculseul2.chiffre3.Text = chiffre3d
						calculseul2.chiffre4.Text = chiffre1g
						calculseul2.signe2.Text = "+"
					ElseIf operation = 2 Then 'Moins
						If chiffre3d > chiffre1g Then
							calculseul2.chiffre3.Text = chiffre3d
							calculseul2.chiffre4.Text = chiffre1g
						Else
							calculseul2.chiffre3.Text = chiffre1g
							calculseul2.chiffre4.Text = chiffre3d
						End If
						calculseul2.signe2.Text = "-"
					ElseIf operation = 3 Then 'multiplie
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							calculseul2.chiffre3.Text = chiffre3d
							calculseul2.chiffre4.Text = chiffre1g
						Else
							calculseul2.chiffre3.Text = chiffre1g
							calculseul2.chiffre4.Text = chiffre3d
						End If
						calculseul2.signe2.Text = "x"
					ElseIf operation = 4 Then 'divise
						If chiffre3d > chiffre1g Then
							calculseul2.chiffre3.Text = chiffre3d
							calculseul2.chiffre4.Text = chiffre1g
						Else
							calculseul2.chiffre3.Text = chiffre1g
							calculseul2.chiffre4.Text = chiffre3d
						End If
						calculseul2.signe2.Text = ":"
						
					End If
					
				End If
				
				
				'troisème//////////////////////
				
				
				If trh2 = 1 Then
					'voir plus haut trg2,trgd2,trdh2
					If operation = 1 Then 'Plus
						calculseul2.chiffre5.Text = chiffre4h
						calculseul2.chiffre6.Text = chiffre1b
						calculseul2.signe3.Text = "+"
					ElseIf operation = 2 Then 'Moins
						If chiffre4h > chiffre1b Then
							calculseul2.chiffre5.Text = chiffre4h
							calculseul2.chiffre6.Text = chiffre1b
						Else
							calculseul2.chiffre5.Text = chiffre1b
							calculseul2.chiffre6.Text = chiffre4h
						End If
						calculseul2.signe3.Text = "-"
					ElseIf operation = 3 Then 'multiplie
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							calculseul2.chiffre5.Text = chiffre4h
							calculseul2.chiffre6.Text = chiffre1b
						Else
							calculseul2.chiffre5.Text = chiffre1b
							calculseul2.chiffre6.Text = chiffre4h
						End If
						calculseul2.signe3.Text = "x"
					ElseIf operation = 4 Then 'divise
						If chiffre4h > chiffre1b Then
							calculseul2.chiffre5.Text = chiffre4h
							calculseul2.chiffre6.Text = chiffre1b
						Else
							calculseul2.chiffre5.Text = chiffre1b
							calculseul2.chiffre6.Text = chiffre4h
						End If
						calculseul2.signe3.Text = ":"
						
					End If
					
				End If
				
				
				' Unused rows of window 2 are blanked the same way as in window 1.
				If trd2 = 0 Then
					calculseul2.chiffre3.Text = "/"
					calculseul2.chiffre4.Text = "/"
					calculseul2.resultat2.Text = "/"
					calculseul2.resultat2.Enabled = False
				End If
				
				If trh2 = 0 Then
					calculseul2.chiffre5.Text = "/"
					calculseul2.chiffre6.Text = "/"
					calculseul2.resultat3.Text = "/"
					calculseul2.resultat3.Enabled = False
				End If
				
				If trd2 = 0 And trh2 = 0 Then
					calculseul2.total.Text = "/"
					calculseul2.total.Enabled = False
				End If
				
				If chiffremultiple = 1 Then
					calculseul2.m1.Text = nombrechiffre & " x"
					calculseul2.m2.Text = nombrechiffre & " x"
					'voir plus haut trg1,trgd1,trdh1
					If trd2 = 1 Then
						calculseul2.m3.Text = nombrechiffre & " x"
						calculseul2.m4.Text = nombrechiffre & " x"
					End If
					
					If trh2 = 1 Then
						calculseul2.m5.Text = nombrechiffre & " x"
						calculseul2.m6.Text = nombrechiffre & " x"
					End If
					
				End If
				
				
			End If
			
			
		End If
		' Mode 3 runs only when both side modes failed. Here the piece is anchored directly above
		' a placed piece, whose h-side code must be 2 or 4.
		If trg1 = 0 And trg2 = 0 Then
			
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								
								couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
								
								couleur_triangle()
								
								' The target Top is the anchor's Top minus 53. For an anchor at
								' Top 200, a drop at Top 150 gives 150 - 200 + 53 = 3, so it is
								' accepted.
								If triangle13_1.Top - ctrl.Top + 53 <= 10 And triangle13_1.Top - ctrl.Top + 53 >= -10 And triangle13_1.Left - ctrl.Left <= 10 And triangle13_1.Left - ctrl.Left >= -10 Then
									
									If couleur = 2 Or couleur = 4 Then
										
										chiffre = "coul" & Mid(triangle, 9, 12) & "h"
										chiffrage() 'on retrouve le chiffre de l'image
										chiffre2h = chiffreh
										
										' The snap is 53 px above the anchor, in the same column.
										triangle13_1.Top = ctrl.Top - 53
										triangle13_1.Left = ctrl.Left
										
										triangle13_1.Enabled = False
										trg3 = 1 'triangle1_1 est glissé à gauche sur le triangle vert
										
										'if triangle13_1 occupe la place d'une case noire, on la remet à l'état initial
									Else
										triangle13_1.Top = triangle13_2.Top
										triangle13_1.Left = triangle13_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
						
					Next ctrl
				Next b
			Next a
			
			If trg3 = 1 Then
				'vérifier s'il y a un triangle à gauche de triangle1_1
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									
									
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									
									couleur_triangle()
									
									' In mode 3 a left neighbour is checked first. Either this one
									' or the right neighbour below sets trd3.
									If triangle13_1.Left - 30 = ctrl2.Left And triangle13_1.Top = ctrl2.Top Then
										
										If couleur = 1 Or couleur = 4 Then
											
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage() 'on retrouve le chiffre de l'image
											chiffre3d = chiffred
											
											trd3 = 1
											
										Else
											triangle13_1.Top = triangle13_2.Top
											triangle13_1.Left = triangle13_2.Left
											triangle13_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
							
						Next ctrl2
					Next d
				Next c
			End If
			
			If trg3 = 1 Then
				'vérifier s'il y a un triangle à droite de triangle1_1
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									
									couleur_triangle()
									
									' The right neighbour must sit exactly 30 px to the right,
									' with a g-side code of 3 or 4.
									If triangle13_1.Left + 30 = ctrl3.Left And triangle13_1.Top = ctrl3.Top Then
										
										If couleur = 3 Or couleur = 4 Then
											
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											chiffrage() 'on retrouve le chiffre de l'image
											chiffre3g = chiffreg
											
											trd3 = 1
											
										Else
											triangle13_1.Top = triangle13_2.Top
											triangle13_1.Left = triangle13_2.Left
											triangle13_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
							
						Next ctrl3
					Next g
				Next f
			End If
			
			' The same stacking rejection applies after the mode-3 snap.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle13_1.Top = ctrl4.Top And triangle13_1.Left = ctrl4.Left And ctrl4.Name <> "triangle13_1" Then 'aucun triangle dessous triangle1_1
									triangle13_1.Enabled = True
									triangle13_1.Top = triangle13_2.Top
									triangle13_1.Left = triangle13_2.Left
									triangle13_1.Enabled = True
									Exit Sub
								End If
								
								
							End If
						End If
						
					Next ctrl4
				Next i
			Next h
			
			
			If trg3 = 1 Then
				'voir plus haut trg3,trgd3,trdh3
				calculseul3 = New calculseul
				calculseul3.Show()
				If operation = 1 Then 'Plus
					' In window 3, row one pairs the value of the piece below with this piece's
					' value 7.
					calculseul3.chiffre1.Text = chiffre2h
					calculseul3.chiffre2.Text = chiffre1b
					calculseul3.signe1.Text = "+"
				ElseIf operation = 2 Then 'Moins
					If chiffre2h > chiffre1b Then
						calculseul3.chiffre1.Text = chiffre2h
						calculseul3.chiffre2.Text = chiffre1b
					Else
						calculseul3.chiffre1.Text = chiffre1b
						calculseul3.chiffre2.Text = chiffre2h
					End If
					calculseul3.signe1.Text = "-"
				ElseIf operation = 3 Then 'multiplie
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						calculseul3.chiffre1.Text = chiffre2h
						calculseul3.chiffre2.Text = chiffre1b
					Else
						calculseul3.chiffre1.Text = chiffre1b
						calculseul3.chiffre2.Text = chiffre2h
					End If
					calculseul3.signe1.Text = "x"
				ElseIf operation = 4 Then 'divise
					If chiffre2h > chiffre1b Then
						calculseul3.chiffre1.Text = chiffre2h
						calculseul3.chiffre2.Text = chiffre1b
					Else
						calculseul3.chiffre1.Text = chiffre1b
						calculseul3.chiffre2.Text = chiffre2h
					End If
					calculseul3.signe1.Text = ":"
				End If
				
				'Deuxième//////////////////////////////////////////
				
				If trd3 = 1 Then
					'voir plus haut trg3,trgd3,trdh3
					If operation = 1 Then 'Plus
						calculseul3.chiffre3.Text = chiffre3d
						calculseul3.chiffre4.Text = chiffre1g
						calculseul3.signe2.Text = "+"
					ElseIf operation = 2 Then 'Moins
						If chiffre3d > chiffre1g Then
							calculseul3.chiffre3.Text = chiffre3d
							calculseul3.chiffre4.Text = chiffre1g
						Else
							calculseul3.chiffre3.Text = chiffre1g
							calculseul3.chiffre4.Text = chiffre3d
						End If
						calculseul3.signe2.Text = "-"
					ElseIf operation = 3 Then 'multiplie
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							calculseul3.chiffre3.Text = chiffre3d
							calculseul3.chiffre4.Text = chiffre1g
						Else
							calculseul3.chiffre3.Text = chiffre1g
							calculseul3.chiffre4.Text = chiffre3d
						End If
						calculseul3.signe2.Text = "x"
					ElseIf operation = 4 Then 'divise
						If chiffre3d > chiffre1g Then
							calculseul3.chiffre3.Text = chiffre3d
							calculseul3.chiffre4.Text = chiffre1g
						Else
							calculseul3.chiffre3.Text = chiffre1g
							calculseul3.chiffre4.Text = chiffre3d
						End If
						calculseul3.signe2.Text = ":"
						
					End If
				End If
				
				
				'troisème//////////////////////
				
				
				If trh3 = 1 Then
					'voir plus haut trg2,trgd2,trdh2
					If operation = 1 Then 'Plus
						calculseul3.chiffre5.Text = chiffre4h
						calculseul3.chiffre6.Text = chiffre1b
						calculseul3.signe3.Text = "+"
					ElseIf operation = 2 Then 'Moins
						If chiffre4h > chiffre1b Then
							calculseul3.chiffre5.Text = chiffre4h
							calculseul3.chiffre6.Text = chiffre1b
						Else
							calculseul3.chiffre5.Text = chiffre1b
							calculseul3.chiffre6.Text = chiffre4h
						End If
						calculseul3.signe3.Text = "-"
					ElseIf operation = 3 Then 'multiplie
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							calculseul3.chiffre5.Text = chiffre4h
							calculseul3.chiffre6.Text = chiffre1b
						Else
							calculseul3.chiffre5.Text = chiffre1b
							calculseul3.chiffre6.Text = chiffre4h
						End If
						calculseul3.signe3.Text = "x"
					ElseIf operation = 4 Then 'divise
						If chiffre4h > chiffre1b Then
							calculseul3.chiffre5.Text = chiffre4h
							calculseul3.chiffre6.Text = chiffre1b
						Else
							calculseul3.chiffre5.Text = chiffre1b
							calculseul3.chiffre6.Text = chiffre4h
						End If
						calculseul3.signe3.Text = ":"
						
					End If
				End If
				
				' Unused rows of window 3 are blanked the same way.
				If trd3 = 0 Then
					calculseul3.chiffre3.Text = "/"
					calculseul3.chiffre4.Text = "/"
					calculseul3.resultat2.Text = "/"
					calculseul3.resultat2.Enabled = False
				End If
				
				If trh3 = 0 Then
					calculseul3.chiffre5.Text = "/"
					calculseul3.chiffre6.Text = "/"
					calculseul3.resultat3.Text = "/"
					calculseul3.resultat3.Enabled = False
				End If
				
				If trd3 = 0 And trh3 = 0 Then
					calculseul3.total.Text = "/"
					calculseul3.total.Enabled = False
				End If
				
				If chiffremultiple = 1 Then
					calculseul3.m1.Text = nombrechiffre & " x"
					calculseul3.m2.Text = nombrechiffre & " x"
					'voir plus haut trg1,trgd1,trdh1
					If trd3 = 1 Then
						calculseul3.m3.Text = nombrechiffre & " x"
						calculseul3.m4.Text = nombrechiffre & " x"
						
					End If
					If trh3 = 1 Then
						calculseul3.m5.Text = nombrechiffre & " x"
						calculseul3.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		' The counter grows only when one mode anchored the piece. Every rejection path has
		' already left through Exit Sub.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
		
		' With no anchor found in any mode, the piece returns to the position of triangle13_2. It
		' stays enabled, so it can be dragged again.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle13_1.Top = triangle13_2.Top
			triangle13_1.Left = triangle13_2.Left
		End If
	End Sub
End Class
