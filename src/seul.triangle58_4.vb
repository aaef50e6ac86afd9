' Handles the release of the draggable triangle piece triangle58_4 on the board in Panel1. A right
' click swaps it for triangle58_5, while a left release tries to snap it beside or below a piece
' already placed. Three placement attempts run in order: to the right of a placed piece, to its
' left, then below it. Each later attempt runs only when the earlier ones found no match. After a
' snap, the piece's other two sides are checked against neighbours at fixed offsets (30 px across,
' 53 px down), and each touching pair of numbers is sent to a new calculseul form as an arithmetic
' line chosen by operation. Shared form fields (the tr flags, the chiffre values, couleur,
' chiffre, compteurtriangle) carry state between this handler, couleur_triangle and chiffrage, and
' a mismatch or overlap sends the piece back to triangle58_1's position.
Option Strict Off
Option Explicit On
Partial Public Class seul
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' Runs when a mouse button is released over triangle58_4; button 2 is the right button and 1
	''' the left, following the usual Visual Basic mouse button constants.
	''' </summary>
	Private Sub triangle58_4_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_4.MouseUpEvent
		Dim calcul_seul3 As calculseul
		Dim calcul_seul2 As calculseul
		Dim calcul_seul As calculseul
		' A right release swaps this piece for triangle58_5, shown wherever triangle58_5 already
		' sits, and skips all placement logic.
		If eventArgs.button = 2 Then
			triangle58_4.Visible = False
			triangle58_5.Visible = True
			triangle58_5.BringToFront()
			Exit Sub
		End If
		If eventArgs.button = 1 Then
			' Clearing _mouseDown marks the drag as finished.
			_mouseDown = False
		End If
		
		' All nine match flags start at 0 on each release. For the right-of, left-of and below
		' attempts (suffixes 1, 2, 3), they record whether the main contact and the two neighbour
		' contacts were found. The tail of the method tests them to choose between returning the
		' piece and counting it.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		
		
		
		' These are this piece's own numbers on its three sides, as the pairings below show: 8 on
		' g (left), 1 on d (right) and 1 on h (top).
		chiffre1g = 8
		chiffre1d = 1
		chiffre1h = 1
		
		' Attempt 1 places the piece directly to the right of a placed piece. Only odd suffixes 1,
		' 3 and 5 at positions 1 to 61 are candidates, and each built name is found by scanning
		' every control in Panel1.
		For a = 1 To 61
			For b = 1 To 5 Step 2
				triangle = "triangle" & a & "_" & b
				For	Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' A candidate must already be placed (disabled), and the dragged piece
						' must be higher than socle1.Top minus one triangle height, so a drop on
						' the base row never snaps.
						If ctrl.Enabled = False And triangle58_4.Top < (socle1.Top - triangle1_1.Height) Then
							' Mid from character 9 drops the 8-letter prefix "triangle":
							' triangle12_3 gives "12_3", so couleur1 becomes "coul12_3d".
							' couleur_triangle runs for every placed candidate before the distance
							' test, and couleur is read only after it.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()
							' This is the snap window: the top must be within 10 px of the
							' candidate's top and the left within 10 px of candidate.Left + 30.
							' For a candidate at Top 100, Left 200, a drop at Top 106, Left 237
							' fits (6 and 7 px off), but Left 241 does not.
							If triangle58_4.Top - ctrl.Top <= 10 And triangle58_4.Top - ctrl.Top >= -10 And triangle58_4.Left - (ctrl.Left + 30) <= 10 And triangle58_4.Left - (ctrl.Left + 30) >= -10 Then
								' Only couleur 3 or 4 accepts a contact on a right side; any other
								' value on a piece inside the window rejects the drop outright.
								If couleur = 3 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									' chiffrage works from the name in chiffre, and the number is
									' read back from chiffred and kept as chiffre2d, the number
									' facing this piece's g side.
									chiffrage()
									chiffre2d = chiffred
									triangle58_4.Top = ctrl.Top
									triangle58_4.Left = ctrl.Left + 30
									' Disabling marks the piece as placed, which is how every scan
									' here recognises occupied pieces.
									triangle58_4.Enabled = False
									trg1 = 1
								Else
									' On a mismatch the piece returns to triangle58_1's position
									' and the handler ends, so no calculation form opens and the
									' counter is unchanged.
									triangle58_4.Top = triangle58_1.Top
									triangle58_4.Left = triangle58_1.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next 
			Next 
		Next 
		' This checks the neighbour to the right: a placed piece exactly 30 px right at the same
		' top, whose g side meets this piece's d side. Exact equality works because the piece now
		' sits on coordinates copied from another piece.
		If trg1 = 1 Then
			For c = 1 To 61
				For d = 1 To 5 Step 2
					triangle2 = "triangle" & c & "_" & d
					For	Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								If triangle58_4.Left + 30 = ctrl2.Left And triangle58_4.Top = ctrl2.Top Then
									' Values 1 to 4 all pass for a g side. The rejection branch
									' also re-enables the piece, undoing the Enabled = False set
									' by the snap.
									If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										triangle58_4.Top = triangle58_1.Top
										triangle58_4.Left = triangle58_1.Left
										triangle58_4.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
		End If
		
		' This checks the neighbour above: a placed piece exactly 53 px higher at the same left,
		' whose b side meets this piece's h side; only couleur 2 or 4 is accepted.
		If trg1 = 1 Then
			For f = 1 To 61
				For g = 1 To 5 Step 2
					triangle3 = "triangle" & f & "_" & g
					For	Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
								couleur_triangle()
								If triangle58_4.Top - 53 = ctrl3.Top And triangle58_4.Left = ctrl3.Left Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
										chiffrage()
										chiffre4b = chiffreb
										trh1 = 1
									Else
										triangle58_4.Top = triangle58_1.Top
										triangle58_4.Left = triangle58_1.Left
										triangle58_4.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
		End If
		' This overlap guard runs even when no snap happened. Any placed piece with an even suffix
		' (2, 4, 6) at exactly the same spot sends this piece back. The name test excludes the
		' piece itself, which also has an even suffix. Exiting here skips the form and the
		' counter.
		For h = 1 To 61
			For i = 2 To 6 Step 2
				
				triangle4 = "triangle" & h & "_" & i
				For	Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							
							If triangle58_4.Top = ctrl4.Top And triangle58_4.Left = ctrl4.Left And ctrl4.Name <> "triangle58_4" Then
								triangle58_4.Enabled = True
								triangle58_4.Top = triangle58_1.Top
								triangle58_4.Left = triangle58_1.Left
								triangle58_4.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next 
			Next 
		Next 
		
		' After a successful right-of placement, a new calculseul form is shown, Timer2 is started
		' and valide is set to "1". Each contact becomes one line: chiffre1/2 with signe1 for the
		' main contact, then chiffre3/4 with signe2 and chiffre5/6 with signe3 for the neighbours.
		If trg1 = 1 Then
			calcul_seul = New calculseul
			calcul_seul.Show()
			Timer2.Enabled = True
			valide.Text = "1"
			
			' operation selects the sign. Operation 1 adds in fixed order. Operations 2 and 4 put
			' the larger number first, so chiffre2d 3 with chiffre1g 8 shows 8 - 3; on a tie the
			' else branch runs, giving the same text.
			If operation = 1 Then
				calcul_seul.chiffre1.Text = CStr(chiffre2d)
				calcul_seul.chiffre2.Text = CStr(chiffre1g)
				calcul_seul.signe1.Text = "+"
			ElseIf operation = 2 Then 
				If chiffre2d > chiffre1g Then
					calcul_seul.chiffre1.Text = CStr(chiffre2d)
					calcul_seul.chiffre2.Text = CStr(chiffre1g)
				Else
					
					calcul_seul.chiffre1.Text = CStr(chiffre1g)
					calcul_seul.chiffre2.Text = CStr(chiffre2d)
				End If
				calcul_seul.signe1.Text = "-"
				
			ElseIf operation = 3 Then 
				' For multiplication the order is random: Rnd lies in [0, 1), so Int(2 * Rnd + 1)
				' is 1 or 2, each about half the time. Randomize reseeds from the system timer
				' before each draw.
				Randomize()
				mul = Int((2 * Rnd) + 1)
				If mul = 1 Then
					calcul_seul.chiffre1.Text = CStr(chiffre2d)
					calcul_seul.chiffre2.Text = CStr(chiffre1g)
				Else
					calcul_seul.chiffre1.Text = CStr(chiffre1g)
					calcul_seul.chiffre2.Text = CStr(chiffre2d)
				End If
				calcul_seul.signe1.Text = "x"
			ElseIf operation = 4 Then 
				If chiffre2d > chiffre1g Then
					calcul_seul.chiffre1.Text = CStr(chiffre2d)
					calcul_seul.chiffre2.Text = CStr(chiffre1g)
				Else
					calcul_seul.chiffre1.Text = CStr(chiffre1g)
					calcul_seul.chiffre2.Text = CStr(chiffre2d)
				End If
				calcul_seul.signe1.Text = ":"
			End If
			' The second line is filled only when the right-hand neighbour matched: its g number
			' against this piece's d number, with the same four sign rules.
			If trd1 = 1 Then
				
				If operation = 1 Then
					calcul_seul.chiffre3.Text = CStr(chiffre3g)
					calcul_seul.chiffre4.Text = CStr(chiffre1d)
					calcul_seul.signe2.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre3g > chiffre1d Then
						calcul_seul.chiffre3.Text = CStr(chiffre3g)
						calcul_seul.chiffre4.Text = CStr(chiffre1d)
					Else
						calcul_seul.chiffre3.Text = CStr(chiffre1d)
						calcul_seul.chiffre4.Text = CStr(chiffre3g)
					End If
					calcul_seul.signe2.Text = "-"
					
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd) + 1)
					If mul = 1 Then
						calcul_seul.chiffre3.Text = CStr(chiffre3g)
						calcul_seul.chiffre4.Text = CStr(chiffre1d)
					Else
						calcul_seul.chiffre3.Text = CStr(chiffre1d)
						calcul_seul.chiffre4.Text = CStr(chiffre3g)
					End If
					calcul_seul.signe2.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre3g > chiffre1d Then
						calcul_seul.chiffre3.Text = CStr(chiffre3g)
						calcul_seul.chiffre4.Text = CStr(chiffre1d)
					Else
						calcul_seul.chiffre3.Text = CStr(chiffre1d)
						calcul_seul.chiffre4.Text = CStr(chiffre3g)
					End If
					calcul_seul.signe2.Text = ":"
				End If
			End If
			' The third line is filled only when the piece above matched: its b number against
			' this piece's h number.
			If trh1 = 1 Then
				
				If operation = 1 Then
					calcul_seul.chiffre5.Text = CStr(chiffre4b)
					calcul_seul.chiffre6.Text = CStr(chiffre1h)
					calcul_seul.signe3.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre4b > chiffre1h Then
						calcul_seul.chiffre5.Text = CStr(chiffre4b)
						calcul_seul.chiffre6.Text = CStr(chiffre1h)
					Else
						calcul_seul.chiffre5.Text = CStr(chiffre1h)
						calcul_seul.chiffre6.Text = CStr(chiffre4b)
					End If
					calcul_seul.signe3.Text = "-"
					
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd) + 1)
					If mul = 1 Then
						calcul_seul.chiffre5.Text = CStr(chiffre4b)
						calcul_seul.chiffre6.Text = CStr(chiffre1h)
					Else
						calcul_seul.chiffre5.Text = CStr(chiffre1h)
						calcul_seul.chiffre6.Text = CStr(chiffre4b)
					End If
					calcul_seul.signe3.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre4b > chiffre1h Then
						calcul_seul.chiffre5.Text = CStr(chiffre4b)
						calcul_seul.chiffre6.Text = CStr(chiffre1h)
					Else
						calcul_seul.chiffre5.Text = CStr(chiffre1h)
						calcul_seul.chiffre6.Text = CStr(chiffre4b)
					End If
					calcul_seul.signe3.Text = ":"
				End If
			End If
			' A line with no matched neighbour shows "/" and its answer box is disabled. When both
			' neighbours are missing, total is disabled too, leaving only the first line to
			' answer.
			If trd1 = 0 Then
				calcul_seul.chiffre3.Text = "/"
				calcul_seul.chiffre4.Text = "/"
				calcul_seul.resultat2.Text = "/"
				calcul_seul.resultat2.Enabled = False
			End If
			If trh1 = 0 Then
				calcul_seul.chiffre5.Text = "/"
				calcul_seul.chiffre6.Text = "/"
				calcul_seul.resultat3.Text = "/"
				calcul_seul.resultat3.Enabled = False
			End If
			If trd1 = 0 And trh1 = 0 Then
				calcul_seul.total.Text = "/"
				calcul_seul.total.Enabled = False
			End If
			' When chiffremultiple is 1, the m labels of each active line show nombrechiffre
			' followed by " x"; lines showing "/" keep their labels as they were.
			If chiffremultiple = 1 Then
				calcul_seul.m1.Text = CStr(nombrechiffre) & " x"
				calcul_seul.m2.Text = CStr(nombrechiffre) & " x"
				If trd1 = 1 Then
					calcul_seul.m3.Text = CStr(nombrechiffre) & " x"
					calcul_seul.m4.Text = CStr(nombrechiffre) & " x"
				End If
				If trh1 = 1 Then
					calcul_seul.m5.Text = CStr(nombrechiffre) & " x"
					calcul_seul.m6.Text = CStr(nombrechiffre) & " x"
				End If
			End If
		End If
		' Attempt 2 runs only if attempt 1 found nothing, and places the piece directly to the
		' left of a placed piece. It tests the window around candidate.Left - 30 and the
		' candidate's g side, where any couleur 1 to 4 passes. gauche is set to 1 only on this
		' path.
		If trg1 = 0 Then
			
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
					For	Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And triangle58_4.Top < (socle1.Top - triangle1_1.Height) Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()
								If triangle58_4.Top - ctrl.Top <= 10 And triangle58_4.Top - ctrl.Top >= -10 And triangle58_4.Left - (ctrl.Left - 30) <= 10 And triangle58_4.Left - (ctrl.Left - 30) >= -10 Then
									If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										chiffre2g = chiffreg
										triangle58_4.Top = ctrl.Top
										triangle58_4.Left = ctrl.Left - 30
										triangle58_4.Enabled = False
										trg2 = 1
										gauche = 1
									Else
										triangle58_4.Top = triangle58_1.Top
										triangle58_4.Left = triangle58_1.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
			' This checks the neighbour further left, exactly 30 px left of the snapped piece. Its
			' d side must be couleur 3 or 4, and its number chiffre3d meets this piece's g side.
			If trg2 = 1 Then
				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
						For	Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle58_4.Left - 30 = ctrl2.Left And triangle58_4.Top = ctrl2.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle58_4.Top = triangle58_1.Top
											triangle58_4.Left = triangle58_1.Left
											triangle58_4.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			
			' As in attempt 1, the piece above must show couleur 2 or 4 on its b side; its number
			' goes to chiffre4b with flag trh2.
			If trg2 = 1 Then
				For f = 1 To 61
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & f & "_" & g
						For	Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
									couleur_triangle()
									If triangle58_4.Top - 53 = ctrl3.Top And triangle58_4.Left = ctrl3.Left Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
											chiffrage()
											chiffre4b = chiffreb
											trh2 = 1
										Else
											triangle58_4.Top = triangle58_1.Top
											triangle58_4.Left = triangle58_1.Left
											triangle58_4.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			' The same overlap guard as after attempt 1, now covering the left-of placement.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					
					triangle4 = "triangle" & h & "_" & i
					For	Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								
								If triangle58_4.Top = ctrl4.Top And triangle58_4.Left = ctrl4.Left And ctrl4.Name <> "triangle58_4" Then
									triangle58_4.Enabled = True
									triangle58_4.Top = triangle58_1.Top
									triangle58_4.Left = triangle58_1.Left
									triangle58_4.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			' The second form is built the same way. Its main line pairs the candidate's g number
			' (chiffre2g) with this piece's d (1), then the left neighbour's d with this piece's g
			' (8), then the piece above's b with this piece's h (1).
			If trg2 = 1 Then
				calcul_seul2 = New calculseul
				calcul_seul2.Show()
				Timer2.Enabled = True
				valide.Text = "1"
				
				If operation = 1 Then
					calcul_seul2.chiffre1.Text = CStr(chiffre2g)
					calcul_seul2.chiffre2.Text = CStr(chiffre1d)
					calcul_seul2.signe1.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre2g > chiffre1d Then
						calcul_seul2.chiffre1.Text = CStr(chiffre2g)
						calcul_seul2.chiffre2.Text = CStr(chiffre1d)
					Else
						
						calcul_seul2.chiffre1.Text = CStr(chiffre1d)
						calcul_seul2.chiffre2.Text = CStr(chiffre2g)
					End If
					calcul_seul2.signe1.Text = "-"
					
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd) + 1)
					If mul = 1 Then
						calcul_seul2.chiffre1.Text = CStr(chiffre2g)
						calcul_seul2.chiffre2.Text = CStr(chiffre1d)
					Else
						calcul_seul2.chiffre1.Text = CStr(chiffre1d)
						calcul_seul2.chiffre2.Text = CStr(chiffre2g)
					End If
					calcul_seul2.signe1.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre2g > chiffre1d Then
						calcul_seul2.chiffre1.Text = CStr(chiffre2g)
						calcul_seul2.chiffre2.Text = CStr(chiffre1d)
					Else
						calcul_seul2.chiffre1.Text = CStr(chiffre1d)
						calcul_seul2.chiffre2.Text = CStr(chiffre2g)
					End If
					calcul_seul2.signe1.Text = ":"
				End If
				If trd2 = 1 Then
					
					If operation = 1 Then
						calcul_seul2.chiffre3.Text = CStr(chiffre3d)
						calcul_seul2.chiffre4.Text = CStr(chiffre1g)
						calcul_seul2.signe2.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre3d > chiffre1g Then
							calcul_seul2.chiffre3.Text = CStr(chiffre3d)
							calcul_seul2.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul_seul2.chiffre3.Text = CStr(chiffre1g)
							calcul_seul2.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul_seul2.signe2.Text = "-"
						
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd) + 1)
						If mul = 1 Then
							calcul_seul2.chiffre3.Text = CStr(chiffre3d)
							calcul_seul2.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul_seul2.chiffre3.Text = CStr(chiffre1g)
							calcul_seul2.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul_seul2.signe2.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre3d > chiffre1g Then
							calcul_seul2.chiffre3.Text = CStr(chiffre3d)
							calcul_seul2.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul_seul2.chiffre3.Text = CStr(chiffre1g)
							calcul_seul2.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul_seul2.signe2.Text = ":"
					End If
				End If
				If trh2 = 1 Then
					
					If operation = 1 Then
						calcul_seul2.chiffre5.Text = CStr(chiffre4b)
						calcul_seul2.chiffre6.Text = CStr(chiffre1h)
						calcul_seul2.signe3.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre4b > chiffre1h Then
							calcul_seul2.chiffre5.Text = CStr(chiffre4b)
							calcul_seul2.chiffre6.Text = CStr(chiffre1h)
						Else
							calcul_seul2.chiffre5.Text = CStr(chiffre1h)
							calcul_seul2.chiffre6.Text = CStr(chiffre4b)
						End If
						calcul_seul2.signe3.Text = "-"
						
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd) + 1)
						If mul = 1 Then
							calcul_seul2.chiffre5.Text = CStr(chiffre4b)
							calcul_seul2.chiffre6.Text = CStr(chiffre1h)
						Else
							calcul_seul2.chiffre5.Text = CStr(chiffre1h)
							calcul_seul2.chiffre6.Text = CStr(chiffre4b)
						End If
						calcul_seul2.signe3.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre4b > chiffre1h Then
							calcul_seul2.chiffre5.Text = CStr(chiffre4b)
							calcul_seul2.chiffre6.Text = CStr(chiffre1h)
						Else
							calcul_seul2.chiffre5.Text = CStr(chiffre1h)
							calcul_seul2.chiffre6.Text = CStr(chiffre4b)
						End If
						calcul_seul2.signe3.Text = ":"
					End If
				End If
				If trd2 = 0 Then
					calcul_seul2.chiffre3.Text = "/"
					calcul_seul2.chiffre4.Text = "/"
					calcul_seul2.resultat2.Text = "/"
					calcul_seul2.resultat2.Enabled = False
				End If
				If trh2 = 0 Then
					calcul_seul2.chiffre5.Text = "/"
					calcul_seul2.chiffre6.Text = "/"
					calcul_seul2.resultat3.Text = "/"
					calcul_seul2.resultat3.Enabled = False
				End If
				If trd2 = 0 And trh2 = 0 Then
					calcul_seul2.total.Text = "/"
					calcul_seul2.total.Enabled = False
				End If
				If chiffremultiple = 1 Then
					calcul_seul2.m1.Text = CStr(nombrechiffre) & " x"
					calcul_seul2.m2.Text = CStr(nombrechiffre) & " x"
					If trd2 = 1 Then
						calcul_seul2.m3.Text = CStr(nombrechiffre) & " x"
						calcul_seul2.m4.Text = CStr(nombrechiffre) & " x"
					End If
					If trh2 = 1 Then
						calcul_seul2.m5.Text = CStr(nombrechiffre) & " x"
						calcul_seul2.m6.Text = CStr(nombrechiffre) & " x"
					End If
				End If
			End If
			
		End If
		' Attempt 3 runs only if neither side attempt matched, and places the piece directly below
		' a placed piece. The candidate's b side must be couleur 2 or 4, and its number becomes
		' chiffre2b, which meets this piece's h.
		If trg1 = 0 And trg2 = 0 Then
			
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
					For	Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And triangle58_4.Top < (socle1.Top - triangle1_1.Height) Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
								couleur_triangle()
								' triangle58_4.Top - ctrl.Top - 53 is the vertical distance from
								' the spot 53 px under the candidate. For ctrl.Top 100, a drop at
								' Top 160 gives 7, which is inside the ±10 window.
								If triangle58_4.Top - ctrl.Top - 53 <= 10 And triangle58_4.Top - ctrl.Top - 53 >= -10 And triangle58_4.Left - ctrl.Left <= 10 And triangle58_4.Left - ctrl.Left >= -10 Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "b"
										chiffrage()
										chiffre2b = chiffreb
										' The piece snaps exactly 53 px under the candidate at the
										' same left, the spacing the neighbour checks also use.
										triangle58_4.Top = ctrl.Top + 53
										triangle58_4.Left = ctrl.Left
										triangle58_4.Enabled = False
										trg3 = 1
									Else
										triangle58_4.Top = triangle58_1.Top
										triangle58_4.Left = triangle58_1.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
			' This checks the neighbour on the left, 30 px left at the same top: its d side must
			' be couleur 3 or 4, and its number is kept in chiffre3d and set against this piece's
			' g.
			If trg3 = 1 Then
				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
						For	Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle58_4.Left - 30 = ctrl2.Left And triangle58_4.Top = ctrl2.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle58_4.Top = triangle58_1.Top
											triangle58_4.Left = triangle58_1.Left
											triangle58_4.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			
			' This checks the neighbour on the right, 30 px right at the same top: its g side may
			' be couleur 1 to 4. Its number goes to chiffre4g with flag trh3, so in this form the
			' third line holds the right-hand contact rather than a piece above.
			If trg3 = 1 Then
				
				For f = 1 To 61
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & f & "_" & g
						For	Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()
									If triangle58_4.Left + 30 = ctrl3.Left And triangle58_4.Top = ctrl3.Top Then
										
										If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											chiffrage()
											chiffre4g = chiffreg
											trh3 = 1
										Else
											triangle58_4.Top = triangle58_1.Top
											triangle58_4.Left = triangle58_1.Left
											triangle58_4.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			
			' The same overlap guard again, now covering the below placement.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					
					triangle4 = "triangle" & h & "_" & i
					For	Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								
								If triangle58_4.Top = ctrl4.Top And triangle58_4.Left = ctrl4.Left And ctrl4.Name <> "triangle58_4" Then
									triangle58_4.Enabled = True
									triangle58_4.Top = triangle58_1.Top
									triangle58_4.Left = triangle58_1.Left
									triangle58_4.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next 
				Next 
			Next 
			' The third form's main line pairs chiffre2b with this piece's h, the second pairs
			' chiffre3d with g, and the third pairs chiffre4g with d, using the same sign rules
			' and "/" handling as the other forms.
			If trg3 = 1 Then
				calcul_seul3 = New calculseul
				calcul_seul3.Show()
				Timer2.Enabled = True
				valide.Text = "1"
				
				If operation = 1 Then
					calcul_seul3.chiffre1.Text = CStr(chiffre2b)
					calcul_seul3.chiffre2.Text = CStr(chiffre1h)
					calcul_seul3.signe1.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre2b > chiffre1h Then
						calcul_seul3.chiffre1.Text = CStr(chiffre2b)
						calcul_seul3.chiffre2.Text = CStr(chiffre1h)
					Else
						calcul_seul3.chiffre1.Text = CStr(chiffre1h)
						calcul_seul3.chiffre2.Text = CStr(chiffre2b)
					End If
					calcul_seul3.signe1.Text = "-"
					
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd) + 1)
					If mul = 1 Then
						calcul_seul3.chiffre1.Text = CStr(chiffre2b)
						calcul_seul3.chiffre2.Text = CStr(chiffre1h)
					Else
						calcul_seul3.chiffre1.Text = CStr(chiffre1h)
						calcul_seul3.chiffre2.Text = CStr(chiffre2b)
					End If
					calcul_seul3.signe1.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre2b > chiffre1h Then
						calcul_seul3.chiffre1.Text = CStr(chiffre2b)
						calcul_seul3.chiffre2.Text = CStr(chiffre1h)
					Else
						calcul_seul3.chiffre1.Text = CStr(chiffre1h)
						calcul_seul3.chiffre2.Text = CStr(chiffre2b)
					End If
					calcul_seul3.signe1.Text = ":"
				End If
				If trd3 = 1 Then
					
					If operation = 1 Then
						calcul_seul3.chiffre3.Text = CStr(chiffre3d)
						calcul_seul3.chiffre4.Text = CStr(chiffre1g)
						calcul_seul3.signe2.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre3d > chiffre1g Then
							calcul_seul3.chiffre3.Text = CStr(chiffre3d)
							calcul_seul3.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul_seul3.chiffre3.Text = CStr(chiffre1g)
							calcul_seul3.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul_seul3.signe2.Text = "-"
						
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd) + 1)
						If mul = 1 Then
							calcul_seul3.chiffre3.Text = CStr(chiffre3d)
							calcul_seul3.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul_seul3.chiffre3.Text = CStr(chiffre1g)
							calcul_seul3.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul_seul3.signe2.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre3d > chiffre1g Then
							calcul_seul3.chiffre3.Text = CStr(chiffre3d)
							calcul_seul3.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul_seul3.chiffre3.Text = CStr(chiffre1g)
							calcul_seul3.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul_seul3.signe2.Text = ":"
					End If
				End If
				If trh3 = 1 Then
					
					If operation = 1 Then
						calcul_seul3.chiffre5.Text = CStr(chiffre4g)
						calcul_seul3.chiffre6.Text = CStr(chiffre1d)
						calcul_seul3.signe3.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre4g > chiffre1d Then
							calcul_seul3.chiffre5.Text = CStr(chiffre4g)
							calcul_seul3.chiffre6.Text = CStr(chiffre1d)
						Else
							calcul_seul3.chiffre5.Text = CStr(chiffre1d)
							calcul_seul3.chiffre6.Text = CStr(chiffre4g)
						End If
						calcul_seul3.signe3.Text = "-"
						
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd) + 1)
						If mul = 1 Then
							calcul_seul3.chiffre5.Text = CStr(chiffre4g)
							calcul_seul3.chiffre6.Text = CStr(chiffre1d)
						Else
							calcul_seul3.chiffre5.Text = CStr(chiffre1d)
							calcul_seul3.chiffre6.Text = CStr(chiffre4g)
						End If
						calcul_seul3.signe3.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre4g > chiffre1d Then
							calcul_seul3.chiffre5.Text = CStr(chiffre4g)
							calcul_seul3.chiffre6.Text = CStr(chiffre1d)
						Else
							calcul_seul3.chiffre5.Text = CStr(chiffre1d)
							calcul_seul3.chiffre6.Text = CStr(chiffre4g)
						End If
						calcul_seul3.signe3.Text = ":"
					End If
				End If
				If trd3 = 0 Then
					calcul_seul3.chiffre3.Text = "/"
					calcul_seul3.chiffre4.Text = "/"
					calcul_seul3.resultat2.Text = "/"
					calcul_seul3.resultat2.Enabled = False
				End If
				If trh3 = 0 Then
					calcul_seul3.chiffre5.Text = "/"
					calcul_seul3.chiffre6.Text = "/"
					calcul_seul3.resultat3.Text = "/"
					calcul_seul3.resultat3.Enabled = False
				End If
				If trd3 = 0 And trh3 = 0 Then
					calcul_seul3.total.Text = "/"
					calcul_seul3.total.Enabled = False
				End If
				
				If chiffremultiple = 1 Then
					calcul_seul3.m1.Text = CStr(nombrechiffre) & " x"
					calcul_seul3.m2.Text = CStr(nombrechiffre) & " x"
					If trd3 = 1 Then
						calcul_seul3.m3.Text = CStr(nombrechiffre) & " x"
						calcul_seul3.m4.Text = CStr(nombrechiffre) & " x"
					End If
					If trh3 = 1 Then
						calcul_seul3.m5.Text = CStr(nombrechiffre) & " x"
						calcul_seul3.m6.Text = CStr(nombrechiffre) & " x"
					End If
				End If
			End If
		End If
		' No attempt matched, so the piece did not snap and goes back to triangle58_1's position.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle58_4.Top = triangle58_1.Top
			triangle58_4.Left = triangle58_1.Left
		End If
		' A snap that got past the overlap guards adds one to compteurtriangle and shows it in
		' compteur. Only one of trg1, trg2 and trg3 can be 1, because each later attempt runs only
		' while the earlier flags are 0.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = CStr(compteurtriangle)
		End If
	End Sub
End Class
