' Handles releasing the triangle7_2 piece: a right-click swaps it for triangle7_3, while any other
' release tries to snap it next to an already placed piece whose facing edge has an accepted
' colour code. Placed pieces are recognised by being disabled, and they are found by building
' names such as triangle3_1 and walking Panel1.Controls. Up to three placements are tried in
' order: anchor on the left, then anchor on the right, then anchor above. After an anchor snaps,
' the code checks the other two edges and whether the slot is already occupied. A successful drop
' opens a calculseul window with one arithmetic pair per touching edge and increments the
' placed-piece counter; when no anchor is found, the piece goes back to triangle7_1's position.
Partial Public Class jeua2
	Inherits Form
	
	''' <summary>
	''' couleur1 and chiffre are always set just before couleur_triangle and chiffrage run, and
	''' couleur, chiffred, chiffreg or chiffreb are read right after, so each call must stay next to
	''' its setup line.
	''' </summary>
	Private Sub triangle7_2_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_2.MouseUpEvent
		' Button 2 swaps this piece for triangle7_3 and brings that one to the front. The drop
		' checks below do not run.
		If eventArgs.button = 2 Then
			triangle7_2.Visible = False
			triangle7_3.Visible = True
			triangle7_3.BringToFront()
			Exit Sub
		End If
		
		' Only a left-button release clears _mouseDown; every button other than 2 still goes
		' through the drop checks.
		If eventArgs.button = 1 Then
			_mouseDown = False
		End If
		
		' For each of the three attempts, trg records whether the anchor snapped, and trd and trh
		' record whether the second and third edges found an accepted neighbour. All nine flags
		' start at 0, so the tests below only see this drop.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		
		' These are this piece's own edge numbers: chiffre1g is paired with a neighbour on its
		' left, chiffre1d with one on its right and chiffre1h with one above.
		chiffre1g = 2
		chiffre1d = 5
		chiffre1h = 3
		
		' Attempt 1 looks for a placed anchor to the left. Only suffixes 1, 3 and 5 of rows 1 to
		' 61 are scanned.
		For a = 1 To 61
			
			For b = 1 To 5 Step 2
				
				' Example: a = 3 and b = 1 give "triangle3_1".
				triangle = "triangle" & a & "_" & b
				
				For Each ctrl In Panel1.Controls
					If (ctrl.Name = triangle) Then
						' The drop must also lie above socle1.Top minus one piece height; a lower
						' drop matches no anchor here.
						If (Not ctrl.Enabled) And (triangle7_2.Top < (socle1.Top - triangle1_1.Height)) Then
							' Mid from character 9 drops the eight-letter prefix, so "triangle3_1"
							' gives "coul3_1d", the code of the anchor's d edge. couleur_triangle
							' runs for every placed candidate, before the position test.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()
							' Snap zone: Top within 10 of the anchor's Top, and Left within 10 of
							' the anchor's Left plus 30. Example: with an anchor at Left 100, Top
							' 40, a drop at 137, 45 gives offsets 7 and 5, so the piece snaps to
							' 130, 40.
							If ((triangle7_2.Top - ctrl.Top <= 10) And (triangle7_2.Top - ctrl.Top >= -10)) And ((triangle7_2.Left - (ctrl.Left + 30) <= 10) And (triangle7_2.Left - (ctrl.Left + 30) >= -10)) Then
								' On a d edge only couleur 1 or 4 is accepted. The g edges accept
								' 3 or 4 and the b edges accept 2 or 4, so 4 fits every edge.
								If (couleur = 1) Or (couleur = 4) Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									' chiffrage gets the same coul…d name, and its chiffred result
									' becomes the anchor's number in the first row.
									chiffrage()
									chiffre2d = chiffred
									triangle7_2.Top = ctrl.Top
									triangle7_2.Left = ctrl.Left + 30
									' Disabling the piece marks it as placed, the same test this
									' method applies to other pieces, and trg1 unlocks the
									' neighbour checks and the window.
									triangle7_2.Enabled = False
									trg1 = 1
								Else
									triangle7_2.Top = triangle7_2.Top
									triangle7_2.Left = triangle7_2.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next
			Next
		Next
		
		' Once the piece has snapped, the other edges are matched by exact coordinates rather than
		' by tolerance.
		If trg1 = 1 Then
			
			For c = 1 To 61
				For d = 1 To 5 Step 2
					
					triangle2 = "triangle" & c & "_" & d
					
					For Each ctrl2 In Panel1.Controls
						If (ctrl2.Name = triangle2) Then
							If (Not ctrl2.Enabled) Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								' The neighbour must sit exactly 30 to the right on the same row,
								' and its g edge code is the one tested.
								If (triangle7_2.Left + 30 = ctrl2.Left) And (triangle7_2.Top = ctrl2.Top) Then
									' A mismatch re-enables the piece and stops the drop: the
									' piece keeps its snapped position but no longer counts as
									' placed, and no window opens.
									If (couleur = 3) Or (couleur = 4) Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										' chiffre3g is paired with chiffre1d in the second row.
										chiffre3g = chiffreg
										trd1 = 1
									Else
										triangle7_2.Top = triangle7_2.Top
										triangle7_2.Left = triangle7_2.Left
										triangle7_2.Enabled = True
										Exit Sub
									End If
									
								End If
							End If
						End If
					Next
				Next
			Next
			
		End If
		
		' The third edge for attempt 1 is a placed piece exactly 53 above in the same column, and
		' its b edge must be 2 or 4.
		If trg1 = 1 Then
			
			For f = 1 To 61
				For g = 1 To 5 Step 2
					
					triangle3 = "triangle" & f & "_" & g
					
					For Each ctrl3 In Panel1.Controls
						If (ctrl3.Name = triangle3) Then
							If (Not ctrl3.Enabled) Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
								couleur_triangle()
								' Example: a piece snapped at Top 93 matches a neighbour at Top 40
								' with the same Left.
								If (triangle7_2.Top - 53 = ctrl3.Top) And (triangle7_2.Left = ctrl3.Left) Then
									If (couleur = 2) Or (couleur = 4) Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
										chiffrage()
										' chiffre4b goes into the third row, paired with
										' chiffre1h.
										chiffre4b = chiffreb
										trh1 = 1
									Else
										triangle7_2.Top = triangle7_2.Top
										triangle7_2.Left = triangle7_2.Left
										triangle7_2.Enabled = True
										Exit Sub
									End If
									
								End If
							End If
						End If
					Next
				Next
			Next
			
		End If
		
		' Occupied-slot check: if a placed piece with suffix 2, 4 or 6 sits at exactly this
		' position, the piece is re-enabled and the drop ends before the window or counter update.
		' This check runs even when no anchor snapped.
		For h = 1 To 61
			For i = 2 To 6 Step 2
				
				triangle4 = "triangle" & h & "_" & i
				
				For Each ctrl4 In Panel1.Controls
					If (ctrl4.Name = triangle4) Then
						If (Not ctrl4.Enabled) Then
							' The name test stops this piece, which also has an even suffix and is
							' now disabled, from matching itself.
							If (triangle7_2.Top = ctrl4.Top) And (triangle7_2.Left = ctrl4.Left) And (ctrl4.Name <> "triangle7_2") Then
								triangle7_2.Enabled = True
								triangle7_2.Top = triangle7_2.Top
								triangle7_2.Left = triangle7_2.Left
								triangle7_2.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next
			Next
		Next
		
		' The window is built only after every check has passed; it is shown first and its fields
		' are filled afterwards.
		If trg1 = 1 Then
			Dim newPot As New calculseul
			newPot.Show()
			' Operation picks the sign. 1 adds in fixed order, 3 multiplies in random order, and 2
			' and 4 put the larger number first; on a tie the piece's own number comes first.
			If Operation = 1 Then
				newPot.chiffre1.Text = CStr(chiffre2d)
				newPot.chiffre2.Text = CStr(chiffre1g)
				newPot.signe1.Text = "+"
			Else
				If Operation = 2 Then
					If chiffre2d > chiffre1g Then
						newPot.chiffre1.Text = CStr(chiffre2d)
						newPot.chiffre2.Text = CStr(chiffre1g)
					Else
						newPot.chiffre1.Text = CStr(chiffre1g)
						newPot.chiffre2.Text = CStr(chiffre2d)
					End If
					newPot.signe1.Text = "-"
				Else
					If Operation = 3 Then
						Randomize()
						' Rnd lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or
						' 2. Example: Rnd 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
						mul = CInt(Int((2 * Rnd()) + 1))
						If mul = 1 Then
							newPot.chiffre1.Text = CStr(chiffre2d)
							newPot.chiffre2.Text = CStr(chiffre1g)
						Else
							newPot.chiffre1.Text = CStr(chiffre1g)
							newPot.chiffre2.Text = CStr(chiffre2d)
						End If
						newPot.signe1.Text = "x"
					Else
						If Operation = 4 Then
							If chiffre2d > chiffre1g Then
								newPot.chiffre1.Text = CStr(chiffre2d)
								newPot.chiffre2.Text = CStr(chiffre1g)
							Else
								newPot.chiffre1.Text = CStr(chiffre1g)
								newPot.chiffre2.Text = CStr(chiffre2d)
							End If
							newPot.signe1.Text = ":"
						End If
					End If
				End If
			End If
			' The second and third rows follow the same four-way rule with their own pairs, and
			' each is filled only when its edge matched.
			If trd1 = 1 Then
				If Operation = 1 Then
					newPot.chiffre3.Text = CStr(chiffre3g)
					newPot.chiffre4.Text = CStr(chiffre1d)
					newPot.signe2.Text = "+"
				Else
					If Operation = 2 Then
						If chiffre3g > chiffre1d Then
							newPot.chiffre3.Text = CStr(chiffre3g)
							newPot.chiffre4.Text = CStr(chiffre1d)
						Else
							newPot.chiffre3.Text = CStr(chiffre1d)
							newPot.chiffre4.Text = CStr(chiffre3g)
						End If
						newPot.signe2.Text = "-"
					Else
						If Operation = 3 Then
							Randomize()
							mul = CInt(Int((2 * Rnd()) + 1))
							If mul = 1 Then
								newPot.chiffre3.Text = CStr(chiffre3g)
								newPot.chiffre4.Text = CStr(chiffre1d)
							Else
								newPot.chiffre3.Text = CStr(chiffre1d)
								newPot.chiffre4.Text = CStr(chiffre3g)
							End If
							newPot.signe2.Text = "x"
						Else
							If Operation = 4 Then
								If chiffre3g > chiffre1d Then
									newPot.chiffre3.Text = CStr(chiffre3g)
									newPot.chiffre4.Text = CStr(chiffre1d)
								Else
									newPot.chiffre3.Text = CStr(chiffre1d)
									newPot.chiffre4.Text = CStr(chiffre3g)
								End If
								newPot.signe2.Text = ":"
							End If
						End If
					End If
				End If
			End If
			If trh1 = 1 Then
				If Operation = 1 Then
					newPot.chiffre5.Text = CStr(chiffre4b)
					newPot.chiffre6.Text = CStr(chiffre1h)
					newPot.signe3.Text = "+"
				Else
					If Operation = 2 Then
						If chiffre4b > chiffre1h Then
							newPot.chiffre5.Text = CStr(chiffre4b)
							newPot.chiffre6.Text = CStr(chiffre1h)
						Else
							newPot.chiffre5.Text = CStr(chiffre1h)
							newPot.chiffre6.Text = CStr(chiffre4b)
						End If
						newPot.signe3.Text = "-"
					Else
						If Operation = 3 Then
							Randomize()
							mul = CInt(Int((2 * Rnd()) + 1))
							If mul = 1 Then
								newPot.chiffre5.Text = CStr(chiffre4b)
								newPot.chiffre6.Text = CStr(chiffre1h)
							Else
								newPot.chiffre5.Text = CStr(chiffre1h)
								newPot.chiffre6.Text = CStr(chiffre4b)
							End If
							newPot.signe3.Text = "x"
						Else
							If Operation = 4 Then
								If chiffre4b > chiffre1h Then
									newPot.chiffre5.Text = CStr(chiffre4b)
									newPot.chiffre6.Text = CStr(chiffre1h)
								Else
									newPot.chiffre5.Text = CStr(chiffre1h)
									newPot.chiffre6.Text = CStr(chiffre4b)
								End If
								newPot.signe3.Text = ":"
							End If
						End If
					End If
				End If
			End If
			' Rows without a neighbour get "/" and a disabled result box, so only touching edges
			' can be answered.
			If trd1 = 0 Then
				newPot.chiffre3.Text = "/"
				newPot.chiffre4.Text = "/"
				newPot.resultat2.Text = "/"
				newPot.resultat2.Enabled = False
			End If
			If trh1 = 0 Then
				newPot.chiffre5.Text = "/"
				newPot.chiffre6.Text = "/"
				newPot.resultat3.Text = "/"
				newPot.resultat3.Enabled = False
			End If
			' With neither extra edge, the total box is disabled as well, leaving only the
			' first-row result.
			If (trd1 = 0) And (trh1 = 0) Then
				newPot.total.Text = "/"
				newPot.total.Enabled = False
			End If
			' When chiffremultiple is 1, the m labels of each filled row show nombrechiffre
			' followed by " x".
			If (chiffremultiple = 1) Then
				newPot.m1.Text = nombrechiffre & " " & "x"
				newPot.m2.Text = nombrechiffre & " " & "x"
				If (trd1 = 1) Then
					newPot.m3.Text = nombrechiffre & " " & "x"
					newPot.m4.Text = nombrechiffre & " " & "x"
				End If
				
				If (trh1 = 1) Then
					newPot.m5.Text = nombrechiffre & " " & "x"
					newPot.m6.Text = nombrechiffre & " " & "x"
				End If
				
			End If
		End If
		
		
		' Attempt 2 runs only if attempt 1 did not snap, and looks for a placed anchor to the
		' right whose g edge faces this piece.
		If (trg1 = 0) Then
			For a = 1 To 61
				
				For b = 1 To 5 Step 2
					
					triangle = "triangle" & a & "_" & b
					
					For Each ctrl In Panel1.Controls
						If (ctrl.Name = triangle) Then
							If (Not ctrl.Enabled) And (triangle7_2.Top < (socle1.Top - triangle1_1.Height)) Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()
								' The snap zone is mirrored here: Left must be within 10 of the
								' anchor's Left minus 30. Example: with an anchor at Left 200, a
								' drop at 165 gives −5, so the piece snaps to 170.
								If ((triangle7_2.Top - ctrl.Top <= 10) And (triangle7_2.Top - ctrl.Top >= -10)) And ((triangle7_2.Left - (ctrl.Left - 30) <= 10) And (triangle7_2.Left - (ctrl.Left - 30) >= -10)) Then
									' Colour 3 or 4 is accepted; a mismatch inside the zone leaves
									' the piece where it was released and ends the drop.
									If (couleur = 3) Or (couleur = 4) Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										' chiffre2g is paired with chiffre1d in the first row.
										chiffre2g = chiffreg
										triangle7_2.Top = ctrl.Top
										triangle7_2.Left = ctrl.Left - 30
										triangle7_2.Enabled = False
										trg2 = 1
										gauche = 1
									Else
										triangle7_2.Top = triangle7_2.Top
										triangle7_2.Left = triangle7_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next
			
			' Second edge: a neighbour exactly 30 to the left whose d edge is 1 or 4; its
			' chiffre3d is paired with chiffre1g.
			If trg2 = 1 Then
				
				For c = 1 To 61
					For d = 1 To 5 Step 2
						
						triangle2 = "triangle" & c & "_" & d
						
						For Each ctrl2 In Panel1.Controls
							If (ctrl2.Name = triangle2) Then
								If Not ctrl2.Enabled Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If (triangle7_2.Left - 30 = ctrl2.Left) And (triangle7_2.Top = ctrl2.Top) Then
										If (couleur = 1) Or (couleur = 4) Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle7_2.Top = triangle7_2.Top
											triangle7_2.Left = triangle7_2.Left
											triangle7_2.Enabled = True
											Exit Sub
										End If
										
									End If
								End If
							End If
						Next
					Next
				Next
				
			End If
			
			
			' The third edge repeats attempt 1's test: a piece 53 above whose b edge is 2 or 4.
			If trg2 = 1 Then
				
				For f = 1 To 61
					For g = 1 To 5 Step 2
						
						triangle3 = "triangle" & f & "_" & g
						
						For Each ctrl3 In Panel1.Controls
							If (ctrl3.Name = triangle3) Then
								If (Not ctrl3.Enabled) Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
									couleur_triangle()
									If (triangle7_2.Top - 53 = ctrl3.Top) And (triangle7_2.Left = ctrl3.Left) Then
										If (couleur = 2) Or (couleur = 4) Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
											chiffrage()
											chiffre4b = chiffreb
											trh2 = 1
										Else
											triangle7_2.Top = triangle7_2.Top
											triangle7_2.Left = triangle7_2.Left
											triangle7_2.Enabled = True
											Exit Sub
										End If
										
									End If
								End If
							End If
						Next
					Next
				Next
				
			End If
			
			' This is the same occupied-slot test, applied to the position attempt 2 may have
			' snapped to.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					
					triangle4 = "triangle" & h & "_" & i
					
					For Each ctrl4 In Panel1.Controls
						If (ctrl4.Name = triangle4) Then
							If (Not ctrl4.Enabled) Then
								If (triangle7_2.Top = ctrl4.Top) And (triangle7_2.Left = ctrl4.Left) And (ctrl4.Name <> "triangle7_2") Then
									triangle7_2.Enabled = True
									triangle7_2.Top = triangle7_2.Top
									triangle7_2.Left = triangle7_2.Left
									triangle7_2.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next
				Next
			Next
			
			' The window is filled as in attempt 1, but with chiffre2g against chiffre1d first and
			' chiffre3d against chiffre1g second.
			If trg2 = 1 Then
				Dim newPot As New calculseul
				newPot.Show()
				If Operation = 1 Then
					newPot.chiffre1.Text = CStr(chiffre2g)
					newPot.chiffre2.Text = CStr(chiffre1d)
					newPot.signe1.Text = "+"
				Else
					If Operation = 2 Then
						If chiffre2g > chiffre1d Then
							newPot.chiffre1.Text = CStr(chiffre2g)
							newPot.chiffre2.Text = CStr(chiffre1d)
						Else
							newPot.chiffre1.Text = CStr(chiffre1d)
							newPot.chiffre2.Text = CStr(chiffre2g)
						End If
						newPot.signe1.Text = "-"
					Else
						If Operation = 3 Then
							Randomize()
							mul = CInt(Int((2 * Rnd()) + 1))
							If mul = 1 Then
								newPot.chiffre1.Text = CStr(chiffre2g)
								newPot.chiffre2.Text = CStr(chiffre1d)
							Else
								newPot.chiffre1.Text = CStr(chiffre1d)
								newPot.chiffre2.Text = CStr(chiffre2g)
							End If
							newPot.signe1.Text = "x"
						Else
							If Operation = 4 Then
								If chiffre2g > chiffre1d Then
									newPot.chiffre1.Text = CStr(chiffre2g)
									newPot.chiffre2.Text = CStr(chiffre1d)
								Else
									newPot.chiffre1.Text = CStr(chiffre1d)
									newPot.chiffre2.Text = CStr(chiffre2g)
								End If
								newPot.signe1.Text = ":"
							End If
						End If
					End If
				End If
				If trd2 = 1 Then
					If Operation = 1 Then
						newPot.chiffre3.Text = CStr(chiffre3d)
						newPot.chiffre4.Text = CStr(chiffre1g)
						newPot.signe2.Text = "+"
					Else
						If Operation = 2 Then
							If chiffre3d > chiffre1g Then
								newPot.chiffre3.Text = CStr(chiffre3d)
								newPot.chiffre4.Text = CStr(chiffre1g)
							Else
								newPot.chiffre3.Text = CStr(chiffre1g)
								newPot.chiffre4.Text = CStr(chiffre3d)
							End If
							newPot.signe2.Text = "-"
						Else
							If Operation = 3 Then
								Randomize()
								mul = CInt(Int((2 * Rnd()) + 1))
								If mul = 1 Then
									newPot.chiffre3.Text = CStr(chiffre3d)
									newPot.chiffre4.Text = CStr(chiffre1g)
								Else
									newPot.chiffre3.Text = CStr(chiffre1g)
									newPot.chiffre4.Text = CStr(chiffre3d)
								End If
								newPot.signe2.Text = "x"
							Else
								If Operation = 4 Then
									If chiffre3d > chiffre1g Then
										newPot.chiffre3.Text = CStr(chiffre3d)
										newPot.chiffre4.Text = CStr(chiffre1g)
									Else
										newPot.chiffre3.Text = CStr(chiffre1g)
										newPot.chiffre4.Text = CStr(chiffre3d)
									End If
									newPot.signe2.Text = ":"
								End If
							End If
						End If
					End If
				End If
				If trh2 = 1 Then
					If Operation = 1 Then
						newPot.chiffre5.Text = CStr(chiffre4b)
						newPot.chiffre6.Text = CStr(chiffre1h)
						newPot.signe3.Text = "+"
					Else
						If Operation = 2 Then
							If chiffre4b > chiffre1h Then
								newPot.chiffre5.Text = CStr(chiffre4b)
								newPot.chiffre6.Text = CStr(chiffre1h)
							Else
								newPot.chiffre5.Text = CStr(chiffre1h)
								newPot.chiffre6.Text = CStr(chiffre4b)
							End If
							newPot.signe3.Text = "-"
						Else
							If Operation = 3 Then
								Randomize()
								mul = CInt(Int((2 * Rnd()) + 1))
								If mul = 1 Then
									newPot.chiffre5.Text = CStr(chiffre4b)
									newPot.chiffre6.Text = CStr(chiffre1h)
								Else
									newPot.chiffre5.Text = CStr(chiffre1h)
									newPot.chiffre6.Text = CStr(chiffre4b)
								End If
								newPot.signe3.Text = "x"
							Else
								If Operation = 4 Then
									If chiffre4b > chiffre1h Then
										newPot.chiffre5.Text = CStr(chiffre4b)
										newPot.chiffre6.Text = CStr(chiffre1h)
									Else
										newPot.chiffre5.Text = CStr(chiffre1h)
										newPot.chiffre6.Text = CStr(chiffre4b)
									End If
									newPot.signe3.Text = ":"
								End If
							End If
						End If
					End If
				End If
				If trd2 = 0 Then
					newPot.chiffre3.Text = "/"
					newPot.chiffre4.Text = "/"
					newPot.resultat2.Text = "/"
					newPot.resultat2.Enabled = False
				End If
				If trh2 = 0 Then
					newPot.chiffre5.Text = "/"
					newPot.chiffre6.Text = "/"
					newPot.resultat3.Text = "/"
					newPot.resultat3.Enabled = False
				End If
				If (trd2 = 0) And (trh2 = 0) Then
					newPot.total.Text = "/"
					newPot.total.Enabled = False
				End If
				If (chiffremultiple = 1) Then
					newPot.m1.Text = nombrechiffre & " " & "x"
					newPot.m2.Text = nombrechiffre & " " & "x"
					If (trd2 = 1) Then
						newPot.m3.Text = nombrechiffre & " " & "x"
						newPot.m4.Text = nombrechiffre & " " & "x"
					End If
					
					If (trh2 = 1) Then
						newPot.m5.Text = nombrechiffre & " " & "x"
						newPot.m6.Text = nombrechiffre & " " & "x"
					End If
					
				End If
			End If
		End If
		
		
		' Attempt 3 runs only if neither side anchor snapped, and looks for a placed anchor above
		' whose b edge faces this piece.
		If (trg1 = 0) And (trg2 = 0) Then
			
			For a = 1 To 61
				
				For b = 1 To 5 Step 2
					
					triangle = "triangle" & a & "_" & b
					
					For Each ctrl In Panel1.Controls
						If (ctrl.Name = triangle) Then
							If (Not ctrl.Enabled) And (triangle7_2.Top < (socle1.Top - triangle1_1.Height)) Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
								couleur_triangle()
								' The piece must sit about 53 below the anchor with Left within
								' 10. Example: with an anchor at Top 40, a drop at Top 100 gives
								' 100 − 40 − 53 = 7, so Top snaps to 93.
								If (triangle7_2.Top - ctrl.Top - 53 <= 10) And (triangle7_2.Top - ctrl.Top - 53 >= -10) And ((triangle7_2.Left - ctrl.Left <= 10) And (triangle7_2.Left - ctrl.Left >= -10)) Then
									If (couleur = 2) Or (couleur = 4) Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "b"
										chiffrage()
										chiffre2b = chiffreb
										' This +53 offset matches the row step used by the exact
										' above-neighbour tests.
										triangle7_2.Top = ctrl.Top + 53
										triangle7_2.Left = ctrl.Left
										triangle7_2.Enabled = False
										trg3 = 1
									Else
										triangle7_2.Top = triangle7_2.Top
										triangle7_2.Left = triangle7_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next
			
			' With the anchor above, the side edges fill the second and third rows: first a left
			' neighbour whose d edge is 1 or 4, then a right neighbour whose g edge is 3 or 4.
			If trg3 = 1 Then
				
				For c = 1 To 61
					For d = 1 To 5 Step 2
						
						triangle2 = "triangle" & c & "_" & d
						
						For Each ctrl2 In Panel1.Controls
							If (ctrl2.Name = triangle2) Then
								If (Not ctrl2.Enabled) Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If (triangle7_2.Left - 30 = ctrl2.Left) And (triangle7_2.Top = ctrl2.Top) Then
										If (couleur = 1) Or (couleur = 4) Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle7_2.Top = triangle7_2.Top
											triangle7_2.Left = triangle7_2.Left
											triangle7_2.Enabled = True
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
							If (ctrl3.Name = triangle3) Then
								If (Not ctrl3.Enabled) Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()
									If (triangle7_2.Left + 30 = ctrl3.Left) And (triangle7_2.Top = ctrl3.Top) Then
										If (couleur = 3) Or (couleur = 4) Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											chiffrage()
											chiffre4g = chiffreg
											trh3 = 1
										Else
											triangle7_2.Top = triangle7_2.Top
											triangle7_2.Left = triangle7_2.Left
											triangle7_2.Enabled = True
											Exit Sub
										End If
										
									End If
								End If
							End If
						Next
					Next
				Next
				
			End If
			
			' This is the occupied-slot test for the position attempt 3 may have snapped to.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					
					triangle4 = "triangle" & h & "_" & i
					
					For Each ctrl4 In Panel1.Controls
						If (ctrl4.Name = triangle4) Then
							If (Not ctrl4.Enabled) Then
								If (triangle7_2.Top = ctrl4.Top) And (triangle7_2.Left = ctrl4.Left) And (ctrl4.Name <> "triangle7_2") Then
									triangle7_2.Enabled = True
									triangle7_2.Top = triangle7_2.Top
									triangle7_2.Left = triangle7_2.Left
									triangle7_2.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next
				Next
			Next
			
			' For attempt 3 the rows are chiffre2b against chiffre1h, then chiffre3d against
			' chiffre1g, then chiffre4g against chiffre1d.
			If trg3 = 1 Then
				Dim newPot As New calculseul
				newPot.Show()
				If Operation = 1 Then
					newPot.chiffre1.Text = CStr(chiffre2b)
					newPot.chiffre2.Text = CStr(chiffre1h)
					newPot.signe1.Text = "+"
				Else
					If Operation = 2 Then
						If chiffre2b > chiffre1h Then
							newPot.chiffre1.Text = CStr(chiffre2b)
							newPot.chiffre2.Text = CStr(chiffre1h)
						Else
							newPot.chiffre1.Text = CStr(chiffre1h)
							newPot.chiffre2.Text = CStr(chiffre2b)
						End If
						newPot.signe1.Text = "-"
					Else
						If Operation = 3 Then
							Randomize()
							mul = CInt(Int((2 * Rnd()) + 1))
							If mul = 1 Then
								newPot.chiffre1.Text = CStr(chiffre2b)
								newPot.chiffre2.Text = CStr(chiffre1h)
							Else
								newPot.chiffre1.Text = CStr(chiffre1h)
								newPot.chiffre2.Text = CStr(chiffre2b)
							End If
							newPot.signe1.Text = "x"
						Else
							If Operation = 4 Then
								If chiffre2b > chiffre1h Then
									newPot.chiffre1.Text = CStr(chiffre2b)
									newPot.chiffre2.Text = CStr(chiffre1h)
								Else
									newPot.chiffre1.Text = CStr(chiffre1h)
									newPot.chiffre2.Text = CStr(chiffre2b)
								End If
								newPot.signe1.Text = ":"
							End If
						End If
					End If
				End If
				If trd3 = 1 Then
					If Operation = 1 Then
						newPot.chiffre3.Text = CStr(chiffre3d)
						newPot.chiffre4.Text = CStr(chiffre1g)
						newPot.signe2.Text = "+"
					Else
						If Operation = 2 Then
							If chiffre3d > chiffre1g Then
								newPot.chiffre3.Text = CStr(chiffre3d)
								newPot.chiffre4.Text = CStr(chiffre1g)
							Else
								newPot.chiffre3.Text = CStr(chiffre1g)
								newPot.chiffre4.Text = CStr(chiffre3d)
							End If
							newPot.signe2.Text = "-"
						Else
							If Operation = 3 Then
								Randomize()
								mul = CInt(Int((2 * Rnd()) + 1))
								If mul = 1 Then
									newPot.chiffre3.Text = CStr(chiffre3d)
									newPot.chiffre4.Text = CStr(chiffre1g)
								Else
									newPot.chiffre3.Text = CStr(chiffre1g)
									newPot.chiffre4.Text = CStr(chiffre3d)
								End If
								newPot.signe2.Text = "x"
							Else
								If Operation = 4 Then
									If chiffre3d > chiffre1g Then
										newPot.chiffre3.Text = CStr(chiffre3d)
										newPot.chiffre4.Text = CStr(chiffre1g)
									Else
										newPot.chiffre3.Text = CStr(chiffre1g)
										newPot.chiffre4.Text = CStr(chiffre3d)
									End If
									newPot.signe2.Text = ":"
								End If
							End If
						End If
					End If
				End If
				If trh3 = 1 Then
					If Operation = 1 Then
						newPot.chiffre5.Text = CStr(chiffre4g)
						newPot.chiffre6.Text = CStr(chiffre1d)
						newPot.signe3.Text = "+"
					Else
						If Operation = 2 Then
							If chiffre4g > chiffre1d Then
								newPot.chiffre5.Text = CStr(chiffre4g)
								newPot.chiffre6.Text = CStr(chiffre1d)
							Else
								newPot.chiffre5.Text = CStr(chiffre1d)
								newPot.chiffre6.Text = CStr(chiffre4g)
							End If
							newPot.signe3.Text = "-"
						Else
							If Operation = 3 Then
								Randomize()
								mul = CInt(Int((2 * Rnd()) + 1))
								If mul = 1 Then
									newPot.chiffre5.Text = CStr(chiffre4g)
									newPot.chiffre6.Text = CStr(chiffre1d)
								Else
									newPot.chiffre5.Text = CStr(chiffre1d)
									newPot.chiffre6.Text = CStr(chiffre4g)
								End If
								newPot.signe3.Text = "x"
							Else
								If Operation = 4 Then
									If chiffre4g > chiffre1d Then
										newPot.chiffre5.Text = CStr(chiffre4g)
										newPot.chiffre6.Text = CStr(chiffre1d)
									Else
										newPot.chiffre5.Text = CStr(chiffre1d)
										newPot.chiffre6.Text = CStr(chiffre4g)
									End If
									newPot.signe3.Text = ":"
								End If
							End If
						End If
					End If
				End If
				If trd3 = 0 Then
					newPot.chiffre3.Text = "/"
					newPot.chiffre4.Text = "/"
					newPot.resultat2.Text = "/"
					newPot.resultat2.Enabled = False
				End If
				If trh3 = 0 Then
					newPot.chiffre5.Text = "/"
					newPot.chiffre6.Text = "/"
					newPot.resultat3.Text = "/"
					newPot.resultat3.Enabled = False
				End If
				If (trd3 = 0) And (trh3 = 0) Then
					newPot.total.Text = "/"
					newPot.total.Enabled = False
				End If
				If (chiffremultiple = 1) Then
					newPot.m1.Text = nombrechiffre & " " & "x"
					newPot.m2.Text = nombrechiffre & " " & "x"
					If (trd3 = 1) Then
						newPot.m3.Text = nombrechiffre & " " & "x"
						newPot.m4.Text = nombrechiffre & " " & "x"
					End If
					
					If (trh3 = 1) Then
						newPot.m5.Text = nombrechiffre & " " & "x"
						newPot.m6.Text = nombrechiffre & " " & "x"
					End If
					
				End If
			End If
		End If
		
		
		' Reached only when no anchor snapped and no check ended the drop early, so the piece is
		' put back at triangle7_1's position.
		If (trg1 = 0) And (trg2 = 0) And (trg3 = 0) Then
			triangle7_2.Top = triangle7_1.Top
			triangle7_2.Left = triangle7_1.Left
		End If
		
		' The counter grows by one for each accepted placement; drops that left through Exit Sub
		' never reach this line.
		If (trg1 = 1) Or (trg2 = 1) Or (trg3 = 1) Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = CStr(compteurtriangle)
		End If
		
	End Sub
End Class
