' Handles the release of the draggable piece triangle57_2 on Panel1. A right click swaps it for
' triangle57_3, while any other release tries to lock it against an already fixed piece: first to
' that piece's right, then to its left, then below it. Each attempt builds a key such as
' "coul12_3d" from the fixed piece's name and a side letter. It then calls couleur_triangle, which
' fills couleur from couleur1, and chiffrage, which fills chiffred, chiffreg or chiffreb from
' chiffre, and it records the outcome in the trg/trd/trh flags. A lock opens one calculseul form
' that pairs each touching side's number with this piece's own chiffre1g, chiffre1d or chiffre1h
' under the sign chosen by operation. A colour mismatch or an overlap sends the piece back to
' triangle57_1's position, and each successful lock raises compteurtriangle.
Option Strict Off
Option Explicit On
Imports AxTransPicture
Partial Public Class jeua3
	Inherits System.Windows.Forms.Form
	

	
	''' <summary>
	''' Runs when any mouse button is released over triangle57_2. The three placement attempts run
	''' in a fixed order, and each later one runs only when the earlier ones set no trg flag.
	''' </summary>
	Private Sub triangle57_2_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_2.MouseUpEvent
		' At most one of these three forms is created per call, because the second attempt needs
		' trg1 = 0 and the third needs both trg1 and trg2 to be 0.
		Dim calculuneseule As calculseul
		Dim calculdeuxieme As calculseul
		Dim calcultroisieme As calculseul
		
		' The right button hides this piece and brings triangle57_3 to the front. The snap checks
		' below do not run for triangle57_2.
		If eventArgs.button = 2 Then
			triangle57_2.Visible = False
			triangle57_3.Visible = True
			triangle57_3.BringToFront()
			Exit Sub
		End If
		' Only button 1 clears _mouseDown; any other button value except 2 reaches the snap checks
		' with _mouseDown unchanged.
		If eventArgs.button = 1 Then
			_mouseDown = False
		End If
		' All nine flags are cleared on every release, so values from an earlier drop cannot open
		' a form or raise the counter now. trgN marks a lock for attempt N, and trdN and trhN mark
		' the extra touching sides found after that lock.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		' These are the numbers of this piece's own sides, and every equation pairs one of them
		' with the number read from the touching side of a fixed piece. They are constants here,
		' so each drop of triangle57_2 uses 3, 6 and 1.
		chiffre1g = 3
		chiffre1d = 6
		chiffre1h = 1
		
		'gestion trg1,trd1,trh1

		
		For a = 1 To 61
			' Candidate fixed pieces are triangle1_1 to triangle61_5 with an odd suffix of 1, 3 or
			' 5, which gives 183 names. Each name is matched by scanning every control in Panel1.
			For b = 1 To 5 Step 2
				triangle = "triangle" & a & "_" & b
				
				' Only disabled controls count as fixed pieces. The piece must also sit higher
				' than socle1's top by at least one triangle1_1 height before any lock is tried.
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle And ctrl.Enabled = False And triangle57_2.Top < socle1.Top - triangle1_1.Height Then
						' Mid from position 9 drops the eight letters of "triangle", so
						' triangle12_3 gives the key "coul12_3d"; the length 12 just takes the
						' rest of the name. The answer of couleur_triangle is read back from
						' couleur.
						couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
						couleur_triangle()
						
						
						
						' The drop must land within 10 pixels either way of the spot 30 pixels
						' right of the fixed piece, at the same height. Example: a fixed piece at
						' Left 100, Top 200 and a drop at Left 137, Top 195 give 137 - 130 = 7 and
						' 195 - 200 = -5, both inside the window, so the piece snaps to Left 130,
						' Top 200.
						If triangle57_2.Top - ctrl.Top <= 10 And triangle57_2.Top - ctrl.Top >= -10 And triangle57_2.Left - (ctrl.Left + 30) <= 10 And triangle57_2.Left - (ctrl.Left + 30) >= -10 Then
							' The fixed piece's d side accepts a neighbour only for couleur 2 or
							' 4; any other value rejects the drop outright.
							If couleur = 2 Or couleur = 4 Then
								' chiffrage is driven by chiffre the same way couleur_triangle is
								' driven by couleur1, and the number for a d key is read from
								' chiffred.
								chiffre = "coul" & Mid(triangle, 9, 12) & "d"
								chiffrage()
								chiffre2d = chiffred
								triangle57_2.Top = ctrl.Top
								triangle57_2.Left = ctrl.Left + 30
								' Disabling the placed piece makes it pass the same Enabled =
								' False test the loops use to find fixed pieces. The scan goes on
								' after a lock, so a later name that matches can move the piece
								' again.
								triangle57_2.Enabled = False
								trg1 = 1
								
							Else
								
								' A colour mismatch returns the piece to triangle57_1's position
								' and ends the handler, so no later check, form or counter update
								' runs.
								triangle57_2.Top = triangle57_1.Top
								triangle57_2.Left = triangle57_1.Left
								
								Exit Sub
							End If
						End If
					End If
					
				Next 
				
			Next 
		Next 
		
		
		' The neighbour checks compare positions exactly, with no 10-pixel window. This works only
		' because the lock above copied the fixed piece's coordinates onto this piece.
		If trg1 = 1 Then
			
			For c = 1 To 61
				For d = 1 To 5 Step 2
					triangle2 = "triangle" & c & "_" & d
					
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								' The piece sought here lies to the right, so its g key is the
								' side that touches this piece.
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								
								' A fixed piece exactly 30 pixels right at the same Top touches
								' this piece's right side. couleur 3 or 4 accepts it and records
								' chiffre3g for the second equation.
								If triangle57_2.Left + 30 = ctrl2.Left And triangle57_2.Top = ctrl2.Top Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										
										' A mismatch here undoes the lock: the piece goes back to
										' triangle57_1's position and is enabled again, so the
										' loops no longer treat it as fixed.
										triangle57_2.Top = triangle57_1.Top
										triangle57_2.Left = triangle57_1.Left
										triangle57_2.Enabled = True
										
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
		End If
		
		' The piece 53 pixels higher at the same Left is the one above. Its b key accepts couleur
		' 1 to 4 and gives chiffre4b for the third equation.
		If trg1 = 1 Then
			
			For f = 1 To 61
				For g = 1 To 5 Step 2
					triangle3 = "triangle" & f & "_" & g
					
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
								couleur_triangle()
								
								If triangle57_2.Top - 53 = ctrl3.Top And triangle57_2.Left = ctrl3.Left Then
									If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
										chiffrage()
										chiffre4b = chiffreb
										trh1 = 1
									Else
										
										triangle57_2.Top = triangle57_1.Top
										triangle57_2.Left = triangle57_1.Left
										triangle57_2.Enabled = True
										
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
		End If
		' This overlap check runs whether or not a lock happened. Any fixed piece with an even
		' suffix 2, 4 or 6 at exactly this piece's position sends it back. The name test excludes
		' triangle57_2 itself, which would otherwise match once the lock above disabled it.
		For h = 1 To 61
			For i = 2 To 6 Step 2
				triangle4 = "triangle" & h & "_" & i
				
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							If triangle57_2.Top = ctrl4.Top And triangle57_2.Left = ctrl4.Left And ctrl4.Name <> "triangle57_2" Then
								' Either way the piece ends up re-enabled at triangle57_1's
								' position, and the handler stops before any form opens or the
								' counter changes.
								triangle57_2.Enabled = True
								triangle57_2.Top = triangle57_1.Top
								triangle57_2.Left = triangle57_1.Left
								triangle57_2.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next 
			Next 
		Next 
		
		
		
		If trg1 = 1 Then
			
			' The form is shown before its fields are filled. Show does not wait for it to close,
			' so the handler goes on and returns while the form stays open.
			calculuneseule = New calculseul
			calculuneseule.Show()
			' Row one pairs chiffre2d from the fixed piece with chiffre1g. For operations 2 and 4
			' the larger number is written first, so 4 and 3 appear as 4 - 3 rather than 3 - 4;
			' for operation 1 the order is fixed.
			If operation = 1 Then
				calculuneseule.chiffre1.Text = CStr(chiffre2d)
				calculuneseule.chiffre2.Text = CStr(chiffre1g)
				calculuneseule.signe1.Text = "+"
			ElseIf operation = 2 Then 
				If chiffre2d > chiffre1g Then
					' With Option Strict Off the numbers are converted to text implicitly here,
					' while the addition branch uses CStr.
					calculuneseule.chiffre1.Text = chiffre2d
					calculuneseule.chiffre2.Text = chiffre1g
				Else
					calculuneseule.chiffre1.Text = chiffre1g
					calculuneseule.chiffre2.Text = chiffre2d
				End If
				calculuneseule.signe1.Text = "-"
			ElseIf operation = 3 Then 
				Randomize()
				' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd + 1) is 1
				' or 2. For example, Rnd 0.7 gives Int(2.4) = 2, which swaps the two factors.
				mul = Int((2 * Rnd()) + 1)
				If mul = 1 Then
					calculuneseule.chiffre1.Text = chiffre2d
					calculuneseule.chiffre2.Text = chiffre1g
				Else
					calculuneseule.chiffre1.Text = chiffre1g
					calculuneseule.chiffre2.Text = chiffre2d
				End If
				calculuneseule.signe1.Text = "x"
			ElseIf operation = 4 Then 
				If chiffre2d > chiffre1g Then
					calculuneseule.chiffre1.Text = chiffre2d
					calculuneseule.chiffre2.Text = chiffre1g
				Else
					calculuneseule.chiffre1.Text = chiffre1g
					calculuneseule.chiffre2.Text = chiffre2d
				End If
				calculuneseule.signe1.Text = ":"
			End If
			' Rows two and three follow the same pattern, with chiffre3g against chiffre1d and
			' chiffre4b against chiffre1h. Each is filled only when its side was found.
			If trd1 = 1 Then
				
				If operation = 1 Then
					calculuneseule.chiffre3.Text = CStr(chiffre3g)
					calculuneseule.chiffre4.Text = CStr(chiffre1d)
					calculuneseule.signe2.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre3g > chiffre1d Then
						calculuneseule.chiffre3.Text = chiffre3g
						calculuneseule.chiffre4.Text = chiffre1d
					Else
						calculuneseule.chiffre3.Text = chiffre1d
						calculuneseule.chiffre4.Text = chiffre3g
					End If
					calculuneseule.signe2.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						
						calculuneseule.chiffre3.Text = chiffre3g
						calculuneseule.chiffre4.Text = chiffre1d
					Else
						
						calculuneseule.chiffre3.Text = chiffre1d
						calculuneseule.chiffre4.Text = chiffre3g
					End If
					calculuneseule.signe2.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre3g > chiffre1d Then
						calculuneseule.chiffre3.Text = chiffre3g
						calculuneseule.chiffre4.Text = chiffre1d
					Else
						
						calculuneseule.chiffre3.Text = chiffre1d
						calculuneseule.chiffre4.Text = chiffre3g
					End If
					calculuneseule.signe2.Text = ":"
				End If
				
			End If
			If trh1 = 1 Then
				
				If operation = 1 Then
					calculuneseule.chiffre5.Text = CStr(chiffre4b)
					calculuneseule.chiffre6.Text = CStr(chiffre1h)
					calculuneseule.signe3.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre4b > chiffre1h Then
						calculuneseule.chiffre5.Text = chiffre4b
						calculuneseule.chiffre6.Text = chiffre1h
					Else
						calculuneseule.chiffre5.Text = chiffre1h
						calculuneseule.chiffre6.Text = chiffre4b
					End If
					calculuneseule.signe3.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calculuneseule.chiffre5.Text = chiffre4b
						calculuneseule.chiffre6.Text = chiffre1h
					Else
						calculuneseule.chiffre5.Text = chiffre1h
						calculuneseule.chiffre6.Text = chiffre4b
					End If
					calculuneseule.signe3.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre4b > chiffre1h Then
						calculuneseule.chiffre5.Text = chiffre4b
						calculuneseule.chiffre6.Text = chiffre1h
					Else
						calculuneseule.chiffre5.Text = chiffre1h
						calculuneseule.chiffre6.Text = chiffre4b
					End If
					calculuneseule.signe3.Text = ":"
				End If
				
			End If
			' A side with no touching piece gets "/" in its cells and its result box is disabled.
			' When neither extra side touched, the total box is disabled too, leaving only row one
			' to answer.
			If trd1 = 0 Then
				calculuneseule.chiffre3.Text = "/"
				calculuneseule.chiffre4.Text = "/"
				calculuneseule.resultat2.Text = "/"
				calculuneseule.resultat2.Enabled = False
			End If
			If trh1 = 0 Then
				calculuneseule.chiffre5.Text = "/"
				calculuneseule.chiffre6.Text = "/"
				calculuneseule.resultat3.Text = "/"
				calculuneseule.resultat3.Enabled = False
			End If
			If trd1 = 0 And trh1 = 0 Then
				calculuneseule.total.Text = "/"
				calculuneseule.total.Enabled = False
			End If
			
			' When chiffremultiple is 1, each used operand label m1 to m6 is prefixed with
			' nombrechiffre and " x". Labels of rows shown as "/" stay untouched.
			If chiffremultiple = 1 Then
				calculuneseule.m1.Text = CStr(nombrechiffre) & " x"
				calculuneseule.m2.Text = CStr(nombrechiffre) & " x"
				If trd1 = 1 Then
					calculuneseule.m3.Text = CStr(nombrechiffre) & " x"
					calculuneseule.m4.Text = CStr(nombrechiffre) & " x"
				End If
				If trh1 = 1 Then
					calculuneseule.m5.Text = CStr(nombrechiffre) & " x"
					calculuneseule.m6.Text = CStr(nombrechiffre) & " x"
				End If
			End If
			
		End If
		
		' The second attempt runs only when the first found no lock. Here the piece should sit 30
		' pixels to the left of a fixed piece, so that piece's g key is checked and must give
		' couleur 3 or 4.
		If trg1 = 0 Then
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
					
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle And ctrl.Enabled = False And triangle57_2.Top < socle1.Top - triangle1_1.Height Then
							couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
							couleur_triangle()
							
							' This uses the same 10-pixel window, centred on ctrl.Left - 30.
							' Example: a fixed piece at Left 100 and a drop at Left 75 give 75 -
							' 70 = 5, so the piece snaps to Left 70.
							If triangle57_2.Top - ctrl.Top <= 10 And triangle57_2.Top - ctrl.Top >= -10 And triangle57_2.Left - (ctrl.Left - 30) <= 10 And triangle57_2.Left - (ctrl.Left - 30) >= -10 Then
								If couleur = 3 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "g"
									chiffrage()
									chiffre2g = chiffreg
									triangle57_2.Top = ctrl.Top
									triangle57_2.Left = ctrl.Left - 30
									triangle57_2.Enabled = False
									trg2 = 1
									gauche = 1
									
								Else
									
									triangle57_2.Top = triangle57_1.Top
									triangle57_2.Left = triangle57_1.Left
									
									Exit Sub
								End If
							End If
						End If
						
					Next 
					
				Next 
			Next 
			
			
			If trg2 = 1 Then
				
				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
						
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									
									' This mirrors the first attempt: a fixed piece 30 pixels
									' further left touches this piece's left side, so its d key is
									' read, and chiffre3d later pairs with chiffre1g.
									If triangle57_2.Left - 30 = ctrl2.Left And triangle57_2.Top = ctrl2.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											
											triangle57_2.Top = triangle57_1.Top
											triangle57_2.Left = triangle57_1.Left
											triangle57_2.Enabled = True
											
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
									
									' The piece above is found with the same Top - 53 test and b
									' key as in the first attempt. It also writes chiffre4b.
									If triangle57_2.Top - 53 = ctrl3.Top And triangle57_2.Left = ctrl3.Left Then
										If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
											chiffrage()
											chiffre4b = chiffreb
											trh2 = 1
										Else
											
											triangle57_2.Top = triangle57_1.Top
											triangle57_2.Left = triangle57_1.Left
											triangle57_2.Enabled = True
											
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			' The overlap guard is repeated because this attempt may have moved the piece onto an
			' even-suffixed fixed piece.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
					
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle57_2.Top = ctrl4.Top And triangle57_2.Left = ctrl4.Left And ctrl4.Name <> "triangle57_2" Then
									triangle57_2.Enabled = True
									triangle57_2.Top = triangle57_1.Top
									triangle57_2.Left = triangle57_1.Left
									triangle57_2.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			If trg2 = 1 Then
				
				calculdeuxieme = New calculseul
				calculdeuxieme.Show()
				' Row one pairs chiffre2g with chiffre1d, because this piece's right side touches
				' the fixed piece's left side.
				If operation = 1 Then
					calculdeuxieme.chiffre1.Text = CStr(chiffre2g)
					calculdeuxieme.chiffre2.Text = CStr(chiffre1d)
					calculdeuxieme.signe1.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre2g > chiffre1d Then
						calculdeuxieme.chiffre1.Text = chiffre2g
						calculdeuxieme.chiffre2.Text = chiffre1d
					Else
						calculdeuxieme.chiffre1.Text = chiffre1d
						calculdeuxieme.chiffre2.Text = chiffre2g
					End If
					calculdeuxieme.signe1.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calculdeuxieme.chiffre1.Text = chiffre2g
						calculdeuxieme.chiffre2.Text = chiffre1d
					Else
						calculdeuxieme.chiffre1.Text = chiffre1d
						calculdeuxieme.chiffre2.Text = chiffre2g
					End If
					calculdeuxieme.signe1.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre2g > chiffre1d Then
						calculdeuxieme.chiffre1.Text = chiffre2g
						calculdeuxieme.chiffre2.Text = chiffre1d
					Else
						calculdeuxieme.chiffre1.Text = chiffre1d
						calculdeuxieme.chiffre2.Text = chiffre2g
					End If
					calculdeuxieme.signe1.Text = ":"
				End If
				' Row two pairs chiffre3d with chiffre1g and row three pairs chiffre4b with
				' chiffre1h, with the same ordering rules as the first form.
				If trd2 = 1 Then
					
					If operation = 1 Then
						calculdeuxieme.chiffre3.Text = CStr(chiffre3d)
						calculdeuxieme.chiffre4.Text = CStr(chiffre1g)
						calculdeuxieme.signe2.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre3d > chiffre1g Then
							calculdeuxieme.chiffre3.Text = chiffre3d
							calculdeuxieme.chiffre4.Text = chiffre1g
						Else
							calculdeuxieme.chiffre3.Text = chiffre1g
							calculdeuxieme.chiffre4.Text = chiffre3d
						End If
						calculdeuxieme.signe2.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							
							calculdeuxieme.chiffre3.Text = chiffre3d
							calculdeuxieme.chiffre4.Text = chiffre1g
						Else
							
							calculdeuxieme.chiffre3.Text = chiffre1g
							calculdeuxieme.chiffre4.Text = chiffre3d
						End If
						calculdeuxieme.signe2.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre3d > chiffre1g Then
							calculdeuxieme.chiffre3.Text = chiffre3d
							calculdeuxieme.chiffre4.Text = chiffre1g
						Else
							
							calculdeuxieme.chiffre3.Text = chiffre1g
							calculdeuxieme.chiffre4.Text = chiffre3d
						End If
						calculdeuxieme.signe2.Text = ":"
					End If
					
				End If
				If trh2 = 1 Then
					
					If operation = 1 Then
						calculdeuxieme.chiffre5.Text = CStr(chiffre4b)
						calculdeuxieme.chiffre6.Text = CStr(chiffre1h)
						calculdeuxieme.signe3.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre4b > chiffre1h Then
							calculdeuxieme.chiffre5.Text = chiffre4b
							calculdeuxieme.chiffre6.Text = chiffre1h
						Else
							calculdeuxieme.chiffre5.Text = chiffre1h
							calculdeuxieme.chiffre6.Text = chiffre4b
						End If
						calculdeuxieme.signe3.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calculdeuxieme.chiffre5.Text = chiffre4b
							calculdeuxieme.chiffre6.Text = chiffre1h
						Else
							calculdeuxieme.chiffre5.Text = chiffre1h
							calculdeuxieme.chiffre6.Text = chiffre4b
						End If
						calculdeuxieme.signe3.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre4b > chiffre1h Then
							calculdeuxieme.chiffre5.Text = chiffre4b
							calculdeuxieme.chiffre6.Text = chiffre1h
						Else
							calculdeuxieme.chiffre5.Text = chiffre1h
							calculdeuxieme.chiffre6.Text = chiffre4b
						End If
						calculdeuxieme.signe3.Text = ":"
					End If
					
				End If
				' Unused rows are blanked and disabled exactly as for the first form.
				If trd2 = 0 Then
					calculdeuxieme.chiffre3.Text = "/"
					calculdeuxieme.chiffre4.Text = "/"
					calculdeuxieme.resultat2.Text = "/"
					calculdeuxieme.resultat2.Enabled = False
				End If
				If trh2 = 0 Then
					calculdeuxieme.chiffre5.Text = "/"
					calculdeuxieme.chiffre6.Text = "/"
					calculdeuxieme.resultat3.Text = "/"
					calculdeuxieme.resultat3.Enabled = False
				End If
				If trd2 = 0 And trh2 = 0 Then
					calculdeuxieme.total.Text = "/"
					calculdeuxieme.total.Enabled = False
				End If
				
				If chiffremultiple = 1 Then
					calculdeuxieme.m1.Text = CStr(nombrechiffre) & " x"
					calculdeuxieme.m2.Text = CStr(nombrechiffre) & " x"
					If trd2 = 1 Then
						calculdeuxieme.m3.Text = CStr(nombrechiffre) & " x"
						calculdeuxieme.m4.Text = CStr(nombrechiffre) & " x"
					End If
					If trh2 = 1 Then
						calculdeuxieme.m5.Text = CStr(nombrechiffre) & " x"
						calculdeuxieme.m6.Text = CStr(nombrechiffre) & " x"
					End If
				End If
				
			End If
			
		End If
		'trg2,trd2,tfh2
		
		
		If trg1 = 0 And trg2 = 0 Then
			' The third attempt runs only when neither side lock happened. The piece should sit 53
			' pixels below a fixed piece at the same Left, and that piece's b key accepts couleur
			' 1 to 4.
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
					
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle And ctrl.Enabled = False And triangle57_2.Top < socle1.Top - triangle1_1.Height Then
							couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
							couleur_triangle()
							
							' Example: a fixed piece at Top 200 and a drop at Top 260 give 260 -
							' 200 - 53 = 7, inside the 10-pixel window, so the piece snaps to Top
							' 253.
							If triangle57_2.Top - ctrl.Top - 53 <= 10 And triangle57_2.Top - ctrl.Top - 53 >= -10 And triangle57_2.Left - ctrl.Left <= 10 And triangle57_2.Left - ctrl.Left >= -10 Then
								If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "b"
									chiffrage()
									chiffre2b = chiffreb
									triangle57_2.Top = ctrl.Top + 53
									triangle57_2.Left = ctrl.Left
									triangle57_2.Enabled = False
									trg3 = 1
								Else
									
									triangle57_2.Top = triangle57_1.Top
									triangle57_2.Left = triangle57_1.Left
									
									Exit Sub
								End If
								
							End If
							
						End If
					Next 
				Next 
			Next 
			If trg3 = 1 Then
				
				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
						
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									
									' With the piece below its anchor, the extra sides checked are
									' left and right. A piece 30 pixels left gives chiffre3d for
									' chiffre1g.
									If triangle57_2.Left - 30 = ctrl2.Left And triangle57_2.Top = ctrl2.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											
											triangle57_2.Top = triangle57_1.Top
											triangle57_2.Left = triangle57_1.Left
											triangle57_2.Enabled = True
											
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
									
									' A piece 30 pixels right gives chiffre4g for chiffre1d. On
									' this path it is recorded in trh3 even though it is a side
									' neighbour.
									If triangle57_2.Left + 30 = ctrl3.Left And triangle57_2.Top = ctrl3.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											chiffrage()
											chiffre4g = chiffreg
											trh3 = 1
										Else
											
											triangle57_2.Top = triangle57_1.Top
											triangle57_2.Left = triangle57_1.Left
											triangle57_2.Enabled = True
											
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			' The overlap guard is run a third time after the downward snap.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
					
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle57_2.Top = ctrl4.Top And triangle57_2.Left = ctrl4.Left And ctrl4.Name <> "triangle57_2" Then
									triangle57_2.Enabled = True
									triangle57_2.Top = triangle57_1.Top
									triangle57_2.Left = triangle57_1.Left
									triangle57_2.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next 
				Next 
			Next 
			If trg3 = 1 Then
				
				calcultroisieme = New calculseul
				calcultroisieme.Show()
				' Row one pairs chiffre2b with chiffre1h, since the fixed piece above touches this
				' piece through its b side.
				If operation = 1 Then
					calcultroisieme.chiffre1.Text = CStr(chiffre2b)
					calcultroisieme.chiffre2.Text = CStr(chiffre1h)
					calcultroisieme.signe1.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre2b > chiffre1h Then
						calcultroisieme.chiffre1.Text = chiffre2b
						calcultroisieme.chiffre2.Text = chiffre1h
					Else
						calcultroisieme.chiffre1.Text = chiffre1h
						calcultroisieme.chiffre2.Text = chiffre2b
					End If
					calcultroisieme.signe1.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calcultroisieme.chiffre1.Text = chiffre2b
						calcultroisieme.chiffre2.Text = chiffre1h
					Else
						calcultroisieme.chiffre1.Text = chiffre1h
						calcultroisieme.chiffre2.Text = chiffre2b
					End If
					calcultroisieme.signe1.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre2b > chiffre1h Then
						calcultroisieme.chiffre1.Text = chiffre2b
						calcultroisieme.chiffre2.Text = chiffre1h
					Else
						calcultroisieme.chiffre1.Text = chiffre1h
						calcultroisieme.chiffre2.Text = chiffre2b
					End If
					calcultroisieme.signe1.Text = ":"
				End If
				If trd3 = 1 Then
					
					If operation = 1 Then
						calcultroisieme.chiffre3.Text = CStr(chiffre3d)
						calcultroisieme.chiffre4.Text = CStr(chiffre1g)
						calcultroisieme.signe2.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre3d > chiffre1g Then
							calcultroisieme.chiffre3.Text = chiffre3d
							calcultroisieme.chiffre4.Text = chiffre1g
						Else
							calcultroisieme.chiffre3.Text = chiffre1g
							calcultroisieme.chiffre4.Text = chiffre3d
						End If
						calcultroisieme.signe2.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calcultroisieme.chiffre3.Text = chiffre3d
							calcultroisieme.chiffre4.Text = chiffre1g
						Else
							calcultroisieme.chiffre3.Text = chiffre1g
							calcultroisieme.chiffre4.Text = chiffre3d
						End If
						calcultroisieme.signe2.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre3d > chiffre1g Then
							calcultroisieme.chiffre3.Text = chiffre3d
							calcultroisieme.chiffre4.Text = chiffre1g
						Else
							
							calcultroisieme.chiffre3.Text = chiffre1g
							calcultroisieme.chiffre4.Text = chiffre3d
						End If
						calcultroisieme.signe2.Text = ":"
					End If
					
				End If
				' Row three uses chiffre4g and chiffre1d, matching the right-hand neighbour
				' recorded in trh3.
				If trh3 = 1 Then
					
					If operation = 1 Then
						calcultroisieme.chiffre5.Text = CStr(chiffre4g)
						calcultroisieme.chiffre6.Text = CStr(chiffre1d)
						calcultroisieme.signe3.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre4g > chiffre1d Then
							calcultroisieme.chiffre5.Text = chiffre4g
							calcultroisieme.chiffre6.Text = chiffre1d
						Else
							calcultroisieme.chiffre5.Text = chiffre1d
							calcultroisieme.chiffre6.Text = chiffre4g
						End If
						calcultroisieme.signe3.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calcultroisieme.chiffre5.Text = chiffre4g
							calcultroisieme.chiffre6.Text = chiffre1d
						Else
							calcultroisieme.chiffre5.Text = chiffre1d
							calcultroisieme.chiffre6.Text = chiffre4g
						End If
						calcultroisieme.signe3.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre4g > chiffre1d Then
							calcultroisieme.chiffre5.Text = chiffre4g
							calcultroisieme.chiffre6.Text = chiffre1d
						Else
							calcultroisieme.chiffre5.Text = chiffre1d
							calcultroisieme.chiffre6.Text = chiffre4g
						End If
						calcultroisieme.signe3.Text = ":"
					End If
					
				End If
				If trd3 = 0 Then
					calcultroisieme.chiffre3.Text = "/"
					calcultroisieme.chiffre4.Text = "/"
					calcultroisieme.resultat2.Text = "/"
					calcultroisieme.resultat2.Enabled = False
				End If
				If trh3 = 0 Then
					calcultroisieme.chiffre5.Text = "/"
					calcultroisieme.chiffre6.Text = "/"
					calcultroisieme.resultat3.Text = "/"
					calcultroisieme.resultat3.Enabled = False
				End If
				If trd3 = 0 And trh3 = 0 Then
					calcultroisieme.total.Text = "/"
					calcultroisieme.total.Enabled = False
				End If
				
				If chiffremultiple = 1 Then
					calcultroisieme.m1.Text = CStr(nombrechiffre) & " x"
					calcultroisieme.m2.Text = CStr(nombrechiffre) & " x"
					If trd3 = 1 Then
						calcultroisieme.m3.Text = CStr(nombrechiffre) & " x"
						calcultroisieme.m4.Text = CStr(nombrechiffre) & " x"
					End If
					If trh3 = 1 Then
						calcultroisieme.m5.Text = CStr(nombrechiffre) & " x"
						calcultroisieme.m6.Text = CStr(nombrechiffre) & " x"
					End If
				End If
				
			End If
			
		End If
		
		
		
		' When no attempt locked the piece, it returns to triangle57_1's position. Unlike the
		' early exits, this leaves Enabled as it was.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			
			triangle57_2.Top = triangle57_1.Top
			triangle57_2.Left = triangle57_1.Left
		End If
		' Reaching this point with a flag set means no mismatch or overlap exit happened, so
		' compteurtriangle counts only completed locks and compteur displays it.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = CStr(compteurtriangle)
		End If
		
	End Sub
End Class
