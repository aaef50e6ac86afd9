' Handles the release of a dragged triangle piece on the board panel. A right-click swaps it for
' its twin control. Otherwise it tries to snap the piece next to an already placed piece and opens
' a calculation window. Three anchor searches run in order of precedence: a placed piece to the
' left, then one to the right, then one 53 pixels lower, each within 10 pixels of the drop point,
' and a later search runs only if the earlier ones found nothing. After a snap, exact-position
' checks collect up to two more neighbours; their side values are read through the shared
' couleur1, couleur, chiffre and chiffreX fields around calls to couleur_triangle and chiffrage. A
' colour mismatch, or landing exactly on a placed odd-suffix piece, sends the piece back to
' triangle23_2's position and ends the handler, while a successful snap fills a new calculseul
' window and advances the move counter.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class jeua3
	Inherits System.Windows.Forms.Form




''' <summary>
''' Works only through form-level fields, not locals, so the flag resets below are what keep one
''' drop's results from leaking into the next.
''' </summary>
Private Sub triangle23_1_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_1.MouseUpEvent
		Dim Button As Short = eventArgs.button
		
		' A right-click swaps in triangle23_2 and returns, so the placement search below does not
		' run.
		If Button = 2 Then
			triangle23_1.Visible = False 'pour le temps d'enlever tous les cadres blancs
			triangle23_2.Visible = True
			' BringToFront moves the twin to the top of the panel's z-order, so it is drawn above
			' the pieces around it.
			triangle23_2.BringToFront()
			Exit Sub
		End If
		
		If Button = 1 Then
			' Any other button leaves _mouseDown unchanged, but the placement logic below still
			' runs.
			_mouseDown = False
		End If
		
		' trg marks the anchor found, trd a neighbour at the side and trh a neighbour lower down;
		' the suffix 1, 2 or 3 tells which anchor search (left, right, lower) set it.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		
		trg2 = 0
		trd2 = 0
		trh2 = 0
		
		trg3 = 0
		trd3 = 0
		trh3 = 0
		
		' These are this piece's own values for its left, right and bottom sides; each operation
		' pairs one of them with the touching side value of a neighbour.
		chiffre1g = 7
		chiffre1d = 8
		chiffre1b = 3
		
		'On regarde s'il y a un triangle gauche en face
		For a = 1 To 61
			' Only even-suffix pieces (_2, _4, _6) can be anchors, so triangle23_1 can never match
			' itself. Names absent from Panel1 just never match, and each of the 183 names costs a
			' full pass over Panel1.Controls.
			For b = 2 To 6 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' Anchors must already be placed (disabled) and sit above socle1.Top minus
						' one piece height; lower pieces are ignored by this search.
						If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
							' Mid from position 9 skips the eight letters of "triangle", so
							' "triangle5_2" yields the key "coul5_2d". The length 12 only caps the
							' copy, and the d suffix picks the anchor side that touches this
							' piece's left edge.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							Call couleur_triangle()
							' Snap test: the drop must be within 10 pixels, inclusive, of the slot
							' 30 pixels right of the anchor. Anchor at Left 100, Top 200 and a
							' drop at Left 137, Top 195 gives 137 − 130 = 7 and 195 − 200 = −5, so
							' it matches and snaps to Left 130, Top 200.
							If triangle23_1.Top - ctrl.Top <= 10 And triangle23_1.Top - ctrl.Top >= - 10 And (triangle23_1.Left - (ctrl.Left + 30) <= 10) And ((triangle23_1.Left - (ctrl.Left + 30)) >= - 10) Then
								If couleur = 2 Or couleur = 4 Then 'on verifie si la couleur de ce triangle peut coller aux deux autres
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									' chiffrage turns the same key into that side's number, which
									' is read back from chiffred and kept as chiffre2d for the
									' first operation.
									Call chiffrage()
									chiffre2d = chiffred
									' Snapping to exact coordinates is what lets the neighbour
									' searches below use plain equality instead of a tolerance.
									triangle23_1.Top = ctrl.Top
									triangle23_1.Left = ctrl.Left + 30
									' Disabling marks the piece as placed, the same state this
									' handler requires of every anchor and neighbour it accepts.
									triangle23_1.Enabled = False
									' The loops keep scanning after a match, so if several anchors
									' fall within range, the last one scanned decides the position
									' and chiffre2d.
									trg1 = 1
								Else
									' An anchor in range with the wrong colour aborts the whole
									' drop: the piece returns to where triangle23_2 sits, and no
									' window or counter is touched.
									triangle23_1.Top = triangle23_2.Top
									triangle23_1.Left = triangle23_2.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next 
			Next 
		Next 
		
		If trg1 = 1 Then 'Si il y a un triangle a gauche on cherche les triangles de droite et en haut qui peuvent aller avec 
			
			For c = 1 To 61
				For d = 2 To 6 Step 2
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								' The g key reads the neighbour's left side, the one that touches
								' this piece's right edge.
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								Call couleur_triangle()
								' The right neighbour must sit exactly 30 pixels further right at
								' the same Top. The socle filter is not applied here.
								If triangle23_1.Left + 30 = ctrl2.Left And triangle23_1.Top = ctrl2.Top Then
									' A g side accepts colours 3 and 4, a d side 2 and 4, and an h
									' side 1 and 4, so colour 4 fits on any side.
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										Call chiffrage()
										' Kept as chiffre3g for the second operation row.
										chiffre3g = chiffreg
										trd1 = 1
									Else
										triangle23_1.Top = triangle23_2.Top
										triangle23_1.Left = triangle23_2.Left
										' The piece must be re-enabled because the anchor step
										' disabled it; otherwise it would stay marked as placed at
										' its starting position.
										triangle23_1.Enabled = True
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
				For g = 2 To 6 Step 2
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								Call couleur_triangle()
								' The lower neighbour has the same Left and a Top exactly 53
								' greater; a piece at Top 200 looks for one at Top 253.
								If triangle23_1.Top + 53 = ctrl3.Top And triangle23_1.Left = ctrl3.Left Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
										Call chiffrage()
										' Kept as chiffre4h for the third operation row.
										chiffre4h = chiffreh
										trh1 = 1
									Else
										triangle23_1.Top = triangle23_2.Top
										triangle23_1.Left = triangle23_2.Left
										triangle23_1.Enabled = True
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
			' Odd suffixes _1, _3 and _5 are checked here, and this guard runs even when no anchor
			' was found. triangle23_1 falls in this range and already holds the compared
			' coordinates, which is why it is excluded by name.
			For i = 1 To 5 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							'si le triangle 23 est sur un triangle 12 ou 45 et a le meme top et left de ce triangle alors il doit etre reenabled et remis a sa position initial 
							If triangle23_1.Top = ctrl4.Top And triangle23_1.Left = ctrl4.Left And ctrl4.Name <> "triangle23_1" Then
								triangle23_1.Enabled = True
								triangle23_1.Top = triangle23_2.Top
								triangle23_1.Left = triangle23_2.Left
								triangle23_1.Enabled = True
								Exit Sub 
							End If
						End If
					End If
				Next 
			Next 
		Next 
		
		
		
		If trg1 = 1 Then 'remplissage des chiffres des operations gauches
			
			' Each successful drop creates and shows a new calculseul window before its fields are
			' filled.
			Dim calcul As New calculseul
			calcul.Show()
			
			' operation picks the arithmetic: 1 is +, 2 is −, 3 is × and 4 is :. Any other value
			' leaves the operand and sign boxes untouched.
			If operation = 1 Then
				calcul.chiffre1.Text = chiffre2d
				calcul.chiffre2.Text = chiffre1g
				calcul.signe1.Text = "+"
				
			ElseIf operation = 2 Then
				' For subtraction and division the value comparing greater goes first. A neighbour
				' value of 5 against the own value 7 fails the test, so the window shows 7 − 5; on
				' a tie the else branch gives the same pair.
				If chiffre2d > chiffre1g Then
					calcul.chiffre1.Text = chiffre2d
					calcul.chiffre2.Text = chiffre1g
				Else
					calcul.chiffre1.Text = chiffre1g
					calcul.chiffre2.Text = chiffre2d
				End If
				calcul.signe1.Text = "-"
				
			ElseIf operation = 3 Then 'pour la multiplication il faut attribuer aleatoirement le nombre multiplie/multiplicateur d'ou l'attribution d'un chiffre au hasard (0 ou 1)
				Randomize()
				' Rnd returns a value in [0, 1), so 2 × Rnd + 1 lies in [1, 3) and Int gives 1 or
				' 2, each about half the time. Randomize reseeds from the system timer first.
				mul = Int((2 * Rnd()) + 1)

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
			
			
			' The second row is filled only when a right neighbour was found; it pairs that
			' neighbour's value with this piece's right value, chiffre1d.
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
					mul = Int((2 * Rnd()) + 1)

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
			
			' The third row pairs the lower neighbour's value with this piece's bottom value,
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
					mul = Int((2 * Rnd()) + 1)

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
			
			If trd1 = 0 Then 'si il n'y a pas de triangle en droite on change la valeur actuelle afin de ne pas le compter
				calcul.chiffre3.Text = "/"
				calcul.chiffre4.Text = "/"
				calcul.resultat2.Text = "/"
				calcul.resultat2.Enabled = False
			End If
			
			If trh1 = 0 Then 'si il n'y a pas de triangle en haut
				calcul.chiffre5.Text = "/"
				calcul.chiffre6.Text = "/"
				calcul.resultat3.Text = "/"
				calcul.resultat3.Enabled = False
			End If
			
			If trd1 = 0 And trh1 = 0 Then 'si il n existe ni de triangle a droite ni en haut
				calcul.total.Text = "/"
				calcul.total.Enabled = False
			End If
			
			If chiffremultiple = 1 Then 'pour ne pas avoir de résultat incohérent liés à la multiplication dans le cas de [Ex : 30 * 1 et 30 * 3 on aurait eu le meme triangle il faut donc laisser un espace]
				' When chiffremultiple is 1, every operand box of a row in use gets the prefix
				' nombrechiffre followed by " x". With nombrechiffre 30 this shows "30 x", and
				' rows set to "/" keep their m boxes unchanged.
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
		
		'meme chose mais avec la recherche vers les triangles droites
		
		If trg1 = 0 Then
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							' Mirror of the first search: the anchor sits to the right, so the g
							' side of the anchor is read instead of the d side.
							If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								Call couleur_triangle()
								' The target slot is 30 pixels left of the anchor. Anchor at Left
								' 200 and a drop at Left 165 gives 165 − 170 = −5, inside the
								' range, so the piece snaps to Left 170.
								If triangle23_1.Top - ctrl.Top <= 10 And triangle23_1.Top - ctrl.Top >= - 10 And (triangle23_1.Left - (ctrl.Left - 30) <= 10) And ((triangle23_1.Left - (ctrl.Left - 30)) >= - 10) Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										Call chiffrage()
										chiffre2g = chiffreg
										triangle23_1.Top = ctrl.Top
										triangle23_1.Left = ctrl.Left - 30
										triangle23_1.Enabled = False
										trg2 = 1
										' gauche is set only on this branch.
										gauche = 1
									Else
										triangle23_1.Top = triangle23_2.Top
										triangle23_1.Left = triangle23_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			If trg2 = 1 Then
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									Call couleur_triangle()
									' With the anchor on the right, the exact search now looks 30
									' pixels to the left and reads that piece's d side.
									If triangle23_1.Left - 30 = ctrl2.Left And triangle23_1.Top = ctrl2.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											Call chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle23_1.Top = triangle23_2.Top
											triangle23_1.Left = triangle23_2.Left
											triangle23_1.Enabled = True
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
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
									Call couleur_triangle()
									If triangle23_1.Top + 53 = ctrl3.Top And triangle23_1.Left = ctrl3.Left Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
											Call chiffrage()
											chiffre4h = chiffreh
											trh2 = 1
										Else
											triangle23_1.Top = triangle23_2.Top
											triangle23_1.Left = triangle23_2.Left
											triangle23_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			
			' The occupancy guard runs again because the right-anchor snap may have moved the
			' piece to a new slot.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								'si le triangle 23 est sur un triangle 12 ou 45 et a le meme top et left de ce triangle alors il doit etre reenabled et remis a sa position initial 
								If triangle23_1.Top = ctrl4.Top And triangle23_1.Left = ctrl4.Left And ctrl4.Name <> "triangle23_1" Then
									triangle23_1.Enabled = True
									triangle23_1.Top = triangle23_2.Top
									triangle23_1.Left = triangle23_2.Left
									triangle23_1.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			If trg2 = 1 Then
				Dim calcul As New calculseul
				calcul.Show()
				
				If operation = 1 Then
					' The operand pairs are mirrored: the anchor's left value chiffre2g goes
					' against this piece's right value chiffre1d, and later the left neighbour's
					' chiffre3d goes against chiffre1g.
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
					mul = Int((2 * Rnd()) + 1)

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
						mul = Int((2 * Rnd()) + 1)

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
				
				If trh2 = 1 Then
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
						mul = Int((2 * Rnd()) + 1)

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
		
		
		' Last resort: only when neither side search snapped does the piece try to sit 53 pixels
		' higher than a placed piece.
		If trg1 = 0 And trg2 = 0 Then
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
								Call couleur_triangle()
								' The test is Top − anchorTop + 53 within ±10 and Left within ±10.
								' An anchor at Top 300, Left 100 with a drop at Top 250, Left 104
								' gives 250 − 300 + 53 = 3 and 104 − 100 = 4, so the piece snaps
								' to Top 247, Left 100.
								If triangle23_1.Top - ctrl.Top + 53 <= 10 And triangle23_1.Top - ctrl.Top + 53 >= - 10 And triangle23_1.Left - ctrl.Left <= 10 And triangle23_1.Left - ctrl.Left >= - 10 Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "h"
										Call chiffrage()
										chiffre2h = chiffreh
										triangle23_1.Top = ctrl.Top - 53
										triangle23_1.Left = ctrl.Left
										triangle23_1.Enabled = False
										trg3 = 1
									Else
										triangle23_1.Top = triangle23_2.Top
										triangle23_1.Left = triangle23_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			If trg3 = 1 Then
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									Call couleur_triangle()
									If triangle23_1.Left - 30 = ctrl2.Left And triangle23_1.Top = ctrl2.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											Call chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle23_1.Top = triangle23_2.Top
											triangle23_1.Left = triangle23_2.Left
											triangle23_1.Enabled = True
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
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									Call couleur_triangle()
									' Both side neighbours of the higher slot set trd3; the left
									' one supplies chiffre3d and the right one chiffre3g.
									If triangle23_1.Left + 30 = ctrl3.Left And triangle23_1.Top = ctrl3.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											Call chiffrage()
											chiffre3g = chiffreg
											trd3 = 1
										Else
											triangle23_1.Top = triangle23_2.Top
											triangle23_1.Left = triangle23_2.Left
											triangle23_1.Enabled = True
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
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								'si le triangle 23 est sur un triangle 12 ou 45 et a le meme top et left de ce triangle alors il doit etre reenabled et remis a sa position initial 
								If triangle23_1.Top = ctrl4.Top And triangle23_1.Left = ctrl4.Left And ctrl4.Name <> "triangle23_1" Then
									triangle23_1.Enabled = True
									triangle23_1.Top = triangle23_2.Top
									triangle23_1.Left = triangle23_2.Left
									triangle23_1.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			If trg3 = 1 Then
				Dim calcul As New calculseul
				calcul.Show()
				
				If operation = 1 Then
					' The first row pairs the lower anchor's value chiffre2h with this piece's
					' bottom value chiffre1b.
					calcul.chiffre1.Text = chiffre2h
					calcul.chiffre2.Text = chiffre1b
					calcul.signe1.Text = "+"
					
				ElseIf operation = 2 Then
					If chiffre2h > chiffre1b Then
						calcul.chiffre1.Text = chiffre2h
						calcul.chiffre2.Text = chiffre1b
					Else
						calcul.chiffre1.Text = chiffre1b
						calcul.chiffre2.Text = chiffre2h
					End If
					calcul.signe1.Text = "-"
					
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)

					If mul = 1 Then
						calcul.chiffre1.Text = chiffre2h
						calcul.chiffre2.Text = chiffre1b
					Else
						calcul.chiffre1.Text = chiffre1b
						calcul.chiffre2.Text = chiffre2h
					End If
					calcul.signe1.Text = "x"
					
				ElseIf operation = 4 Then
					If chiffre2h > chiffre1b Then
						calcul.chiffre1.Text = chiffre2h
						calcul.chiffre2.Text = chiffre1b
					Else
						calcul.chiffre1.Text = chiffre1b
						calcul.chiffre2.Text = chiffre2h
					End If
					calcul.signe1.Text = ":"
				End If
				
				' Whichever side neighbour set trd3, this row uses chiffre3d against chiffre1g.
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
						mul = Int((2 * Rnd()) + 1)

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
				
				If trh3 = 1 Then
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
						mul = Int((2 * Rnd()) + 1)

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
		
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then 'pour le deplacement dans le compteur de jeu
			' The counter rises by one per successful drop, whichever of the three searches
			' succeeded, and compteur shows the running total.
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
		
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then 'renvoi a la position de depart si le triangle posé n'est pas bon
			' Nothing snapped, so the piece goes back to triangle23_2's position and stays
			' enabled, since no search disabled it.
			triangle23_1.Top = triangle23_2.Top
			triangle23_1.Left = triangle23_2.Left
		End If
	End Sub
End Class
