' Handles the release of the draggable piece triangle2_4 on this form: a right-button release
' swaps it for triangle2_5, while any other release tries to snap it beside a piece already placed
' in Panel1. Attachment is tried in a fixed order: first to the right of a placed piece, then to
' its left, then below it. Each later attempt runs only if the earlier ones found nothing. A snap
' is accepted only if the shared edge passes a colour test, done by setting couleur1, calling
' couleur_triangle and reading couleur. The same holds for any further neighbour it touches, and
' it is rejected if it lands exactly on another placed piece. On success it reads edge numbers by
' setting chiffre, calling chiffrage and reading chiffreg, chiffred or chiffreb. It then opens a
' calculseul form with one to three operand pairs and bumps the placed-piece counter.
Option Strict Off
Option Explicit On
Partial Public Class jeua3
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' A rejected drop never disables the piece, and it returns to the spot of triangle2_1. An
	''' accepted drop leaves it disabled, and Enabled = False is what every search below treats as
	''' "already placed".
	''' </summary>
	Private Sub triangle2_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_4.MouseUpEvent
		' Button 2 swaps the visible piece for triangle2_5 and skips all snapping, so no counter
		' change or calculation happens.
		If e.button = 2 Then
			triangle2_4.Visible = False
			triangle2_5.Visible = True
			triangle2_5.BringToFront()
			Exit Sub
		End If
		' Only button 1 clears the drag flag. Any button other than 2 still runs the snapping
		' logic below.
		If e.button = 1 Then
			_mouseDown = False
		End If
		
		' These flags are form-level and would keep values from the previous drop. The g, d and h
		' flags of each of the three attempts must start at 0 because every later branch keys off
		' them.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		
		' Fixed edge numbers of this piece, paired below with the numbers read from neighbours: 2
		' on its g side, 8 on its d side and 5 on its h side.
		chiffre1g = 2
		chiffre1d = 8
		chiffre1h = 5
		
		' Attempt 1, attach to the right. Candidates are looked up by name, triangle<a>_<b> with a
		' from 1 to 61 and b in 1, 3, 5, by scanning all Panel1 controls for each name.
		For a = 1 To 61
			For b = 1 To 5 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' Only placed (disabled) candidates count. Snapping is only allowed while
						' the piece's Top is above socle1.Top minus one triangle height.
						If (ctrl.Enabled = False) And (triangle2_4.Top < (socle1.Top - triangle1_1.Height)) Then
							' Mid from position 9 strips the 8-letter "triangle" prefix and keeps
							' the rest, so "triangle12_3" gives "coul12_3d", the key of that
							' piece's d edge.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							' couleur_triangle is called before the position test, so couleur is
							' refreshed for every placed candidate, not just the one that matches.
							couleur_triangle()
							' Tolerance of 10 px on each axis around the slot one width (30 px) to
							' the right. For example, ctrl at Left 100, Top 200 and the piece at
							' Left 137, Top 195 gives offsets 7 and -5, so it snaps.
							If (triangle2_4.Top - ctrl.Top <= 10) And (triangle2_4.Top - ctrl.Top >= -10) And (triangle2_4.Left - (ctrl.Left + 30) <= 10) And ((triangle2_4.Left) - (ctrl.Left + 30) >= -10) Then
								' Codes 2 and 4 are accepted here. A candidate in range with any
								' other code sends the piece back and ends the handler, so no
								' later attempt runs.
								If (couleur = 2 Or couleur = 4) Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									chiffrage()
									chiffre2d = chiffred
									' Aligns exactly with the slot, so the neighbour tests below
									' can use exact equality instead of the 10 px tolerance.
									triangle2_4.Top = ctrl.Top
									triangle2_4.Left = ctrl.Left + 30
									triangle2_4.Enabled = False
									trg1 = 1
								Else
									triangle2_4.Top = triangle2_1.Top
									triangle2_4.Left = triangle2_1.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next ctrl
			Next b
		Next a
		
		' With the piece fixed, look for a placed piece directly to its right (Left + 30, same
		' Top). Its g edge must pass the colour test (codes 3 or 4) and supplies the second
		' operand pair.
		If trg1 = 1 Then
			For c = 1 To 61
				For d = 1 To 5 Step 2
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								If ((triangle2_4.Left + 30) = ctrl2.Left) And (triangle2_4.Top = ctrl2.Top) Then
									If (couleur = 3 Or couleur = 4) Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										triangle2_4.Top = triangle2_1.Top
										triangle2_4.Left = triangle2_1.Left
										' A mismatch here undoes the snap: the piece is moved back
										' and re-enabled, even though trg1 is already 1. The
										' handler exits before any form or counter update.
										triangle2_4.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl2
				Next d
			Next c
		End If
		
		' Look for a placed piece exactly 53 px above at the same Left. Its b edge must give code
		' 1 or 4 and supplies the third pair, matched with this piece's h number.
		If trg1 = 1 Then
			For f = 1 To 61
				For g = 1 To 5 Step 2
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
								couleur_triangle()
								If ((triangle2_4.Top - 53) = ctrl3.Top) And (triangle2_4.Left = ctrl3.Left) Then
									If (couleur = 1 Or couleur = 4) Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
										chiffrage()
										chiffre4b = chiffreb
										trh1 = 1
									Else
										triangle2_4.Top = triangle2_1.Top
										triangle2_4.Left = triangle2_1.Left
										triangle2_4.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl3
				Next g
			Next f
		End If
		
		' Rejects a drop that lands exactly on another placed piece with an even suffix (2, 4, 6).
		' The name test skips triangle2_4 itself, which is disabled once snapped. This runs even
		' when trg1 is 0, so an exact overlap also resets the piece before the left attempt.
		For h = 1 To 61
			For i = 2 To 6 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							If (triangle2_4.Top = ctrl4.Top) And (triangle2_4.Left = ctrl4.Left) And ctrl4.Name <> "triangle2_4" Then
								triangle2_4.Enabled = True
								triangle2_4.Top = triangle2_1.Top
								triangle2_4.Left = triangle2_1.Left
								triangle2_4.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next ctrl4
			Next i
		Next h
		
		' Builds the exercise. Slot 1 always pairs the left neighbour's d number with this piece's
		' g number. Slots 2 and 3 are filled only when the matching neighbour was found.
		If trg1 = 1 Then
			Dim calcul As New calculseul
			calcul.Show()
			' operation picks the sign. For subtraction (2) and division (4) the larger number
			' goes first, so 8 and 2 show as 8 - 2, not 2 - 8.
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
				' Rnd is in [0, 1), so Rnd*2+1 is in [1, 3) and Int yields 1 or 2. This randomly
				' swaps the factor order for multiplication only.
				mul = Int((Rnd() * 2) + 1)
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
			
			' Second pair: the right neighbour's g number against this piece's d number (8).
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
					mul = Int((Rnd() * 2) + 1)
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
			
			' Third pair: the upper neighbour's b number against this piece's h number (5).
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
					mul = Int((Rnd() * 2) + 1)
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
			
			' Absent pairs show "/" and their result fields are disabled, so only the present
			' pairs can be answered.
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
			
			' The total field is disabled only when slot 1 is the sole pair.
			If trd1 = 0 And trh1 = 0 Then
				calcul.total.Text = "/"
				calcul.total.Enabled = False
			End If
			
			' When chiffremultiple is 1, each shown operand is labelled with nombrechiffre
			' followed by " x". Labels m3 to m6 are set only for pairs that exist.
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
		
		''''''''''''GAUCHE
		If trg1 = 0 Then
			' Attempt 2, attach to the left, tried only if attempt 1 did not snap. The candidate's
			' g edge must give code 3 or 4, and the piece goes to ctrl.Left - 30 within the same
			' 10 px tolerance.
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If (ctrl.Enabled = False) And (triangle2_4.Top < (socle1.Top - triangle1_1.Height)) Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()
								If (triangle2_4.Top - ctrl.Top <= 10) And (triangle2_4.Top - ctrl.Top >= -10) And (triangle2_4.Left - (ctrl.Left - 30) <= 10) And ((triangle2_4.Left) - (ctrl.Left - 30) >= -10) Then
									If (couleur = 3 Or couleur = 4) Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										chiffre2g = chiffreg
										triangle2_4.Top = ctrl.Top
										triangle2_4.Left = ctrl.Left - 30
										triangle2_4.Enabled = False
										trg2 = 1
										' gauche records that the piece was placed by the
										' left-attach rule. It is set only in this branch.
										gauche = 1
									Else
										triangle2_4.Top = triangle2_1.Top
										triangle2_4.Left = triangle2_1.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			
			' Neighbour to the left of the placed piece (Left - 30). Its d edge must give code 2
			' or 4 and pairs with this piece's g number.
			If trg2 = 1 Then
				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If ((triangle2_4.Left - 30) = ctrl2.Left) And (triangle2_4.Top = ctrl2.Top) Then
										If (couleur = 2 Or couleur = 4) Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle2_4.Top = triangle2_1.Top
											triangle2_4.Left = triangle2_1.Left
											triangle2_4.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl2
					Next d
				Next c
			End If
			
			' Neighbour 53 px above, with the same b-edge rule (codes 1 or 4) as in attempt 1. The
			' result goes into the same chiffre4b field.
			If trg2 = 1 Then
				For f = 1 To 61
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
									couleur_triangle()
									If ((triangle2_4.Top - 53) = ctrl3.Top) And (triangle2_4.Left = ctrl3.Left) Then
										If (couleur = 1 Or couleur = 4) Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
											chiffrage()
											chiffre4b = chiffreb
											trh2 = 1
										Else
											triangle2_4.Top = triangle2_1.Top
											triangle2_4.Left = triangle2_1.Left
											triangle2_4.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If
			
			' Same overlap rejection as after attempt 1, now judged at the left-snap position.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If (triangle2_4.Top = ctrl4.Top) And (triangle2_4.Left = ctrl4.Left) And ctrl4.Name <> "triangle2_4" Then
									triangle2_4.Enabled = True
									triangle2_4.Top = triangle2_1.Top
									triangle2_4.Left = triangle2_1.Left
									triangle2_4.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h
			
			' Slot 1 pairs the right-hand piece's g number with this piece's d number. Slot 2
			' pairs the left neighbour's d number with this piece's g number. Slot 3 pairs the
			' upper neighbour's b number with this piece's h number.
			If trg2 = 1 Then
				Dim calcul As New calculseul
				calcul.Show()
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
					mul = Int((Rnd() * 2) + 1)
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
						mul = Int((Rnd() * 2) + 1)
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
						mul = Int((Rnd() * 2) + 1)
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
				
				' Same "/" placeholders and disabling as in attempt 1, driven by trd2 and trh2.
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
		
		' Attempt 3, hang below a placed piece, tried only when neither side attach snapped. The
		' candidate's b edge must give code 1 or 4.
		If trg1 = 0 And trg2 = 0 Then
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If (ctrl.Enabled = False) And (triangle2_4.Top < (socle1.Top - triangle1_1.Height)) Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
								couleur_triangle()
								' The target slot is 53 px below the candidate at the same Left,
								' with the 10 px tolerance. For example, ctrl.Top 200 and the
								' piece's Top 258 give 258 - 200 - 53 = 5, which is in range.
								If (((triangle2_4.Top - ctrl.Top) - 53 <= 10) And (triangle2_4.Top - ctrl.Top - 53 >= -10)) And (triangle2_4.Left - ctrl.Left <= 10) And ((triangle2_4.Left - ctrl.Left) >= -10) Then
									
									If (couleur = 1 Or couleur = 4) Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "b"
										chiffrage()
										chiffre2b = chiffreb
										' Moves the piece exactly one row (53 px) under the
										' candidate, then disables it as placed.
										triangle2_4.Top = ctrl.Top + 53
										triangle2_4.Left = ctrl.Left
										triangle2_4.Enabled = False
										trg3 = 1
									Else
										triangle2_4.Top = triangle2_1.Top
										triangle2_4.Left = triangle2_1.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			
			' Neighbour on the left (Left - 30, same Top). Its d edge must give code 2 or 4 and
			' fills the second pair with this piece's g number.
			If trg3 = 1 Then
				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If ((triangle2_4.Left - 30) = ctrl2.Left) And (triangle2_4.Top = ctrl2.Top) Then
										If (couleur = 2 Or couleur = 4) Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle2_4.Top = triangle2_1.Top
											triangle2_4.Left = triangle2_1.Left
											triangle2_4.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl2
					Next d
				Next c
			End If
			
			' Neighbour on the right (Left + 30, same Top). Its g edge must give code 3 or 4 and
			' fills the third pair with this piece's d number, unlike attempts 1 and 2, where the
			' third pair comes from above.
			If trg3 = 1 Then
				For f = 1 To 61
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()
									If ((triangle2_4.Left + 30) = ctrl3.Left) And (triangle2_4.Top = ctrl3.Top) Then
										If (couleur = 3 Or couleur = 4) Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											chiffrage()
											chiffre4g = chiffreg
											trh3 = 1
										Else
											triangle2_4.Top = triangle2_1.Top
											triangle2_4.Left = triangle2_1.Left
											triangle2_4.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If
			
			' Same overlap rejection as the other attempts, at the below-snap position.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If (triangle2_4.Top = ctrl4.Top) And (triangle2_4.Left = ctrl4.Left) And ctrl4.Name <> "triangle2_4" Then
									triangle2_4.Enabled = True
									triangle2_4.Top = triangle2_1.Top
									triangle2_4.Left = triangle2_1.Left
									triangle2_4.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h
			
			' Slot 1 pairs the upper piece's b number with this piece's h number (5). Sign and
			' order follow operation just as in the other attempts.
			If trg3 = 1 Then
				Dim calcul4 As New calculseul
				calcul4.Show()
				If operation = 1 Then
					calcul4.chiffre1.Text = chiffre2b
					calcul4.chiffre2.Text = chiffre1h
					calcul4.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2b > chiffre1h Then
						calcul4.chiffre1.Text = chiffre2b
						calcul4.chiffre2.Text = chiffre1h
					Else
						calcul4.chiffre1.Text = chiffre1h
						calcul4.chiffre2.Text = chiffre2b
					End If
					calcul4.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((Rnd() * 2) + 1)
					If mul = 1 Then
						calcul4.chiffre1.Text = chiffre2b
						calcul4.chiffre2.Text = chiffre1h
					Else
						calcul4.chiffre1.Text = chiffre1h
						calcul4.chiffre2.Text = chiffre2b
					End If
					
					calcul4.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2b > chiffre1h Then
						calcul4.chiffre1.Text = chiffre2b
						calcul4.chiffre2.Text = chiffre1h
					Else
						calcul4.chiffre1.Text = chiffre1h
						calcul4.chiffre2.Text = chiffre2b
					End If
					calcul4.signe1.Text = ":"
				End If
				
				' Second pair: the left neighbour's d number against this piece's g number (2).
				If trd3 = 1 Then
					If operation = 1 Then
						calcul4.chiffre3.Text = chiffre3d
						calcul4.chiffre4.Text = chiffre1g
						calcul4.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							calcul4.chiffre3.Text = chiffre3d
							calcul4.chiffre4.Text = chiffre1g
						Else
							calcul4.chiffre3.Text = chiffre1g
							calcul4.chiffre4.Text = chiffre3d
						End If
						calcul4.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((Rnd() * 2) + 1)
						If mul = 1 Then
							calcul4.chiffre3.Text = chiffre3d
							calcul4.chiffre4.Text = chiffre1g
						Else
							calcul4.chiffre3.Text = chiffre1g
							calcul4.chiffre4.Text = chiffre3d
						End If
						
						calcul4.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							calcul4.chiffre3.Text = chiffre3d
							calcul4.chiffre4.Text = chiffre1g
						Else
							calcul4.chiffre3.Text = chiffre1g
							calcul4.chiffre4.Text = chiffre3d
						End If
						calcul4.signe2.Text = ":"
					End If
				End If
				
				' Third pair: the right neighbour's g number against this piece's d number (8).
				If trh3 = 1 Then
					If operation = 1 Then
						calcul4.chiffre5.Text = chiffre4g
						calcul4.chiffre6.Text = chiffre1d
						calcul4.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4g > chiffre1d Then
							calcul4.chiffre5.Text = chiffre4g
							calcul4.chiffre6.Text = chiffre1d
						Else
							calcul4.chiffre5.Text = chiffre1d
							calcul4.chiffre6.Text = chiffre4g
						End If
						calcul4.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((Rnd() * 2) + 1)
						If mul = 1 Then
							calcul4.chiffre5.Text = chiffre4g
							calcul4.chiffre6.Text = chiffre1d
						Else
							calcul4.chiffre5.Text = chiffre1d
							calcul4.chiffre6.Text = chiffre4g
						End If
						calcul4.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4g > chiffre1d Then
							calcul4.chiffre5.Text = chiffre4g
							calcul4.chiffre6.Text = chiffre1d
						Else
							calcul4.chiffre5.Text = chiffre1d
							calcul4.chiffre6.Text = chiffre4g
						End If
						calcul4.signe3.Text = ":"
					End If
				End If
				
				If trd3 = 0 Then
					calcul4.chiffre3.Text = "/"
					calcul4.chiffre4.Text = "/"
					calcul4.resultat2.Text = "/"
					calcul4.resultat2.Enabled = False
				End If
				
				If trh3 = 0 Then
					calcul4.chiffre5.Text = "/"
					calcul4.chiffre6.Text = "/"
					calcul4.resultat3.Text = "/"
					calcul4.resultat3.Enabled = False
				End If
				
				' The total is disabled when neither side neighbour was found.
				If trd3 = 0 And trh3 = 0 Then
					calcul4.total.Text = "/"
					calcul4.total.Enabled = False
				End If
				
				If chiffremultiple = 1 Then
					calcul4.m1.Text = nombrechiffre & " x"
					calcul4.m2.Text = nombrechiffre & " x"
					If trd3 = 1 Then
						calcul4.m3.Text = nombrechiffre & " x"
						calcul4.m4.Text = nombrechiffre & " x"
					End If
					If trh3 = 1 Then
						calcul4.m5.Text = nombrechiffre & " x"
						calcul4.m6.Text = nombrechiffre & " x"
					End If
				End If
				
			End If
		End If
		
		' No attempt snapped, so the piece returns to the spot of triangle2_1. It stays enabled
		' because no branch disabled it.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle2_4.Top = triangle2_1.Top
			triangle2_4.Left = triangle2_1.Left
		End If
		
		' Counted only on a successful snap. Every rejection above exits early, so it never
		' reaches this increment.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
	End Sub
End Class
