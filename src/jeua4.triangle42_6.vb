' Handles the release of the draggable piece triangle42_6 on the board: a right click swaps it for
' triangle42_1, and a left release tries to snap it next to a piece already placed. Placed pieces
' are the disabled controls in Panel1 named "triangleN_M". The handler tries three positions in a
' fixed order: to the right of a placed piece, then to its left, then below it. A later position
' is tried only when the earlier ones found no match. For each neighbor, couleur_triangle fills
' couleur from couleur1, and chiffrage fills chiffreg, chiffred or chiffreb from chiffre. A
' mismatch or an overlap sends the piece back to triangle42_1's spot. A successful placement opens
' a calculseul form with up to three exercises, each pairing this piece's numbers with its
' neighbors' numbers, and bumps the placed-piece counter.
Option Strict Off
Option Explicit On

Partial Public Class jeua4
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Most working variables (the loop counters, ctrl, the tr* flags and the chiffre* values) are
	''' not declared here. Option Explicit is on, so they are declared outside this method, and
	''' their values persist between calls. Option Strict Off allows the late-bound member access
	''' used on ctrl and on calls such as triangle42_1.top.
	''' </summary>
	Private Sub triangle42_6_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_6.MouseUpEvent
		
		' Only one of these three forms is ever created per call. The right, left and below blocks
		' are mutually exclusive because each later block requires the earlier flags to be 0.
		Dim df As calculseul
		Dim gh As calculseul
		Dim ik As calculseul
		
		'UPGRADE_NOTE: Button était utilisé conjointement à la propriété Click. Cliquez ICI pour plus d'informations. 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="93EEA46B-B8E1-48D9-8757-CAC6504C545C"'
		If eventArgs.button = 2 Then
			' Right button swaps this piece for triangle42_1. The handler leaves here, so the
			' attachment checks below do not run.
			triangle42_6.Visible = False
			' triangle42_1 becomes the visible piece at its own current position. None of the
			' placement state is touched on this path.
			triangle42_1.Visible = True
			triangle42_1.BringToFront()
			Exit Sub
		End If
		'UPGRADE_NOTE: Button était utilisé conjointement à la propriété Click. Cliquez ICI pour plus d'informations. 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="93EEA46B-B8E1-48D9-8757-CAC6504C545C"'
		If eventArgs.button = 1 Then
			' The drag flag is cleared only on a left release. A right release has already exited
			' above, so it leaves _mouseDown as it was.
			_mouseDown = False
			
		End If
		
		' These nine flags are shared fields, so they must be reset here. Otherwise a match from
		' the previous drop would leak into this one and open the wrong exercises. The digit 1, 2
		' or 3 selects the right, left or below attachment mode. g, d and h mark the first, second
		' and third neighbor.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		
		trg2 = 0
		trd2 = 0
		trh2 = 0
		
		trg3 = 0
		trd3 = 0
		trh3 = 0
		
		'1er dizaine
		
		chiffre1g = 3
		' These are the fixed numbers of this piece's three sides. The exercise forms pair them
		' with the numbers read from the neighbors.
		chiffre1d = 7
		chiffre1h = 7
		
		' This scan builds every name from "triangle1_1" to "triangle61_5" using the odd suffixes
		' 1, 3 and 5, which gives 183 names. It compares each name with every control in Panel1.
		' The even-suffixed pieces are only checked later, for overlap.
		For a = 1 To 61
			
			
			For b = 1 To 5 Step 2
				
				triangle = "triangle" & a & "_" & b
				
				
				For Each ctrl In Panel1.Controls

					
					If ctrl.Name = triangle Then
						' A disabled control is treated as a placed piece. The Top condition
						' accepts the drop only when the piece sits at least one piece height
						' above socle1's top, so drops on or near the base are ignored here.
						If ctrl.Enabled = False And triangle42_6.Top < (socle1.Top - triangle1_1.Height) Then
							
							' Mid from character 9 skips the eight letters of "triangle". For
							' "triangle12_3" it yields "12_3", because a length of 12 just takes
							' the rest of the string. The resulting key is "coul12_3d".
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()
							' This accepts a drop within 10 pixels of the slot just right of the
							' placed piece, whose Left is ctrl.Left + 30. Example: with ctrl at
							' Top 200 and Left 200, a drop at Top 205 and Left 236 gives
							' differences of 5 and 6. The drop passes and snaps to Top 200, Left
							' 230.
							If triangle42_6.Top - ctrl.Top <= 10 And triangle42_6.Top - ctrl.Top >= -10 And triangle42_6.Left - (ctrl.Left + 30) <= 10 And triangle42_6.Left - (ctrl.Left + 30) >= -10 Then
								' For the right-of position, any couleur from 1 to 4 is accepted.
								' Any other value rejects the drop.
								If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
									
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									chiffrage()
									chiffre2d = chiffred
									
									' Snapping to exact coordinates is what lets the neighbor and
									' overlap checks below use exact equality instead of the
									' 10-pixel tolerance.
									triangle42_6.Top = ctrl.Top
									triangle42_6.Left = ctrl.Left + 30
									
									' Disabling the piece marks it as placed, so later drops of
									' other pieces can attach to it through the same scans.
									triangle42_6.Enabled = False
									trg1 = 1
								Else
									
									' On a rejected couleur, the piece returns to triangle42_1's
									' position and the handler stops. No form opens, and the
									' counter is left unchanged.
									triangle42_6.Top = triangle42_1.top
									triangle42_6.Left = triangle42_1.left
									Exit Sub
								End If
							End If
						End If
					End If
					
				Next ctrl
			Next b
			
		Next a
		
		' After snapping, this looks for a second placed piece exactly 30 pixels to the right. It
		' uses that piece's "g" key, and its number goes into chiffre3g.
		If trg1 = 1 Then
			For c = 1 To 61
				
				
				For d = 1 To 5 Step 2
					
					triangle2 = "triangle" & c & "_" & d
					
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								If (triangle42_6.Left + 30) = ctrl2.Left And triangle42_6.Top = ctrl2.Top Then
									' Only couleur 1 or 4 is accepted here. Any other value undoes
									' the placement.
									If couleur = 1 Or couleur = 4 Then
										
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										
										' The piece was disabled at the snap, so a rejection must
										' re-enable it. Otherwise it would stay locked as a placed
										' piece at triangle42_1's spot.
										triangle42_6.Top = triangle42_1.top
										triangle42_6.Left = triangle42_1.left
										triangle42_6.Enabled = True
										Exit Sub
									End If
									
								End If
							End If
						End If
						
					Next ctrl2
				Next d
				
			Next c
		End If
		
		' This looks for a placed piece exactly 53 pixels higher in the same column. Example: with
		' this piece at Top 253, it looks for one at Top 200. Only couleur 2 or 4 passes, and the
		' number goes into chiffre4b.
		If trg1 = 1 Then
			For f = 1 To 61
				
				
				For g = 1 To 5 Step 2
					
					triangle3 = "triangle" & f & "_" & g
					
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
								couleur_triangle()
								If (triangle42_6.Top - 53) = ctrl3.Top And triangle42_6.Left = ctrl3.Left Then
									If couleur = 2 Or couleur = 4 Then
										
										chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
										chiffrage()
										chiffre4b = chiffreb
										trh1 = 1
									Else
										
										triangle42_6.Top = triangle42_1.top
										triangle42_6.Left = triangle42_1.left
										triangle42_6.Enabled = True
										Exit Sub
									End If
									
								End If
							End If
						End If
						
					Next ctrl3
				Next g
				
			Next f
		End If
		
		' This is the overlap check. A placed even-suffixed piece at exactly the same coordinates
		' means the slot is taken. The piece is then reset, and the handler exits before any form
		' or counter update. The check runs even when nothing snapped.
		For h = 1 To 61
			
			
			For i = 2 To 6 Step 2
				
				triangle4 = "triangle" & h & "_" & i
				
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							
							' The name test is needed because triangle42_6 itself is in this
							' even-suffix scan and always matches its own position.
							If triangle42_6.Top = ctrl4.Top And triangle42_6.Left = ctrl4.Left And ctrl4.Name <> "triangle42_6" Then
								triangle42_6.Enabled = True
								triangle42_6.Top = triangle42_1.top
								triangle42_6.Left = triangle42_1.left
								triangle42_6.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next ctrl4
			Next i
			
		Next h
		
		' Each exercise line pairs one side number of this piece with the number of the neighbor
		' side touching it. Here chiffre2d is paired with own g, chiffre3g with own d, and
		' chiffre4b with own h.
		If trg1 = 1 Then
			
			df = New calculseul()
			df.Show()
			' operation selects the exercise. 1 is addition, 2 is subtraction, 3 is multiplication
			' and 4 is division. Any other value leaves the first line's fields untouched.
			If operation = 1 Then
				df.chiffre1.Text = CStr(chiffre2d)
				df.chiffre2.Text = CStr(chiffre1g)
				df.signe1.Text = "+"
			ElseIf operation = 2 Then
				' For subtraction the larger number is placed first, so the expected result is not
				' negative. Example: 7 and 3 become "7 - 3". On a tie the Else branch runs, which
				' gives the same text.
				If chiffre2d > chiffre1g Then
					df.chiffre1.Text = CStr(chiffre2d)
					df.chiffre2.Text = CStr(chiffre1g)
				Else
					df.chiffre1.Text = CStr(chiffre1g)
					df.chiffre2.Text = CStr(chiffre2d)
				End If
				df.signe1.Text = "-"
			ElseIf operation = 3 Then
				Randomize()
				' 2 * Rnd() lies in [0, 2), so Int gives 0 or 1 and mul is 1 or 2. This picks the
				' operand order at random, because multiplication is order-free.
				mul = CInt(Int((2 * Rnd()) + 1))
				If mul = 1 Then
					df.chiffre1.Text = CStr(chiffre2d)
					df.chiffre2.Text = CStr(chiffre1g)
				Else
					df.chiffre1.Text = CStr(chiffre1g)
					df.chiffre2.Text = CStr(chiffre2d)
				End If
				df.signe1.Text = "x"
			ElseIf operation = 4 Then
				' Division also puts the larger number first. Example: chiffre2d 2 with chiffre1g
				' 3 gives "3 : 2".
				If chiffre2d > chiffre1g Then
					df.chiffre1.Text = CStr(chiffre2d)
					df.chiffre2.Text = CStr(chiffre1g)
				Else
					df.chiffre1.Text = CStr(chiffre1g)
					df.chiffre2.Text = CStr(chiffre2d)
				End If
				df.signe1.Text = ":"
			End If
			
			' The second line is filled only when a neighbor was found on the far side. It pairs
			' chiffre3g with own d (7) under the same operation rules.
			If trd1 = 1 Then
				If operation = 1 Then
					df.chiffre3.Text = CStr(chiffre3g)
					df.chiffre4.Text = CStr(chiffre1d)
					df.signe2.Text = "+"
				ElseIf operation = 2 Then
					If chiffre3g > chiffre1d Then
						df.chiffre3.Text = CStr(chiffre3g)
						df.chiffre4.Text = CStr(chiffre1d)
					Else
						df.chiffre3.Text = CStr(chiffre1d)
						df.chiffre4.Text = CStr(chiffre3g)
					End If
					df.signe2.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = CInt(Int((2 * Rnd()) + 1))
					If mul = 1 Then
						df.chiffre3.Text = CStr(chiffre3g)
						df.chiffre4.Text = CStr(chiffre1d)
					Else
						df.chiffre3.Text = CStr(chiffre1d)
						df.chiffre4.Text = CStr(chiffre3g)
					End If
					df.signe2.Text = "x"
				ElseIf operation = 4 Then
					If chiffre3g > chiffre1d Then
						df.chiffre3.Text = CStr(chiffre3g)
						df.chiffre4.Text = CStr(chiffre1d)
					Else
						df.chiffre3.Text = CStr(chiffre1d)
						df.chiffre4.Text = CStr(chiffre3g)
					End If
					df.signe2.Text = ":"
				End If
			End If
			
			' The third line uses the neighbor above, pairing chiffre4b with own h (7).
			If trh1 = 1 Then
				If operation = 1 Then
					df.chiffre5.Text = CStr(chiffre4b)
					df.chiffre6.Text = CStr(chiffre1h)
					df.signe3.Text = "+"
				ElseIf operation = 2 Then
					If chiffre4b > chiffre1h Then
						df.chiffre5.Text = CStr(chiffre4b)
						df.chiffre6.Text = CStr(chiffre1h)
					Else
						df.chiffre5.Text = CStr(chiffre1h)
						df.chiffre6.Text = CStr(chiffre4b)
					End If
					df.signe3.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = CInt(Int((2 * Rnd()) + 1))
					If mul = 1 Then
						df.chiffre5.Text = CStr(chiffre4b)
						df.chiffre6.Text = CStr(chiffre1h)
					Else
						df.chiffre5.Text = CStr(chiffre1h)
						df.chiffre6.Text = CStr(chiffre4b)
					End If
					df.signe3.Text = "x"
				ElseIf operation = 4 Then
					If chiffre4b > chiffre1h Then
						df.chiffre5.Text = CStr(chiffre4b)
						df.chiffre6.Text = CStr(chiffre1h)
					Else
						df.chiffre5.Text = CStr(chiffre1h)
						df.chiffre6.Text = CStr(chiffre4b)
					End If
					df.signe3.Text = ":"
				End If
			End If
			
			' Lines without a neighbor show "/" and have their result box disabled, so only the
			' real exercises can be answered.
			If trd1 = 0 Then
				df.chiffre3.Text = "/"
				df.chiffre4.Text = "/"
				df.resultat2.Text = "/"
				df.resultat2.Enabled = False
			End If
			
			If trh1 = 0 Then
				df.chiffre5.Text = "/"
				df.chiffre6.Text = "/"
				df.resultat3.Text = "/"
				df.resultat3.Enabled = False
			End If
			
			' The total is blanked and disabled only when the first line is the sole exercise.
			If trd1 = 0 And trh1 = 0 Then
				df.total.Text = "/"
				df.total.Enabled = False
			End If
			
			' When chiffremultiple is 1, each filled operand gets a label with nombrechiffre
			' followed by " x". Lines marked "/" get no label.
			If chiffremultiple = 1 Then
				
				df.m1.Text = nombrechiffre & " x"
				df.m2.Text = nombrechiffre & " x"
				If trd1 = 1 Then
					df.m3.Text = nombrechiffre & " x"
					df.m4.Text = nombrechiffre & " x"
				End If
				If trh1 = 1 Then
					df.m5.Text = nombrechiffre & " x"
					df.m6.Text = nombrechiffre & " x"
				End If
			End If
			
		End If
		
		' This is the left-of mode, tried only when nothing matched on the right. The slot is 30
		' pixels left of the placed piece, and the key uses that piece's "g" side.
		If trg1 = 0 Then
			For a = 1 To 61
				
				
				For b = 1 To 5 Step 2
					
					triangle = "triangle" & a & "_" & b
					
					For Each ctrl In Panel1.Controls
						
						
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And triangle42_6.Top < (socle1.Top - triangle1_1.Height) Then
								
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()
								' This is the same 10-pixel tolerance, around ctrl.Left - 30.
								' Example: with ctrl at Left 200, a drop at Left 165 is 5 pixels
								' off and snaps to Left 170.
								If triangle42_6.Top - ctrl.Top <= 10 And triangle42_6.Top - ctrl.Top >= -10 And triangle42_6.Left - (ctrl.Left - 30) <= 10 And triangle42_6.Left - (ctrl.Left - 30) >= -10 Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										
										chiffre2g = chiffreg
										
										triangle42_6.Top = ctrl.Top
										triangle42_6.Left = ctrl.Left - 30
										
										triangle42_6.Enabled = False
										trg2 = 1
										' gauche is set only in this mode and is not read within
										' this method.
										gauche = 1
									Else
										triangle42_6.Top = triangle42_1.top
										triangle42_6.Left = triangle42_1.left
										Exit Sub
									End If
									
								End If
							End If
						End If
						
					Next ctrl
				Next b
				
			Next a
			
			' The second neighbor lies exactly 30 pixels to the left. Any couleur from 1 to 4
			' passes, and its "d" number goes into chiffre3d.
			If trg2 = 1 Then
				
				
				For c = 1 To 61
					
					
					For d = 1 To 5 Step 2
						
						triangle2 = "triangle" & c & "_" & d
						
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If (triangle42_6.Left - 30) = ctrl2.Left And triangle42_6.Top = ctrl2.Top Then
										If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle42_6.Top = triangle42_1.top
											triangle42_6.Left = triangle42_1.left
											triangle42_6.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
							
						Next ctrl2
					Next d
					
				Next c
			End If
			
			
			
			' The piece above is checked just as in the right-of mode and shares chiffre4b with
			' it. This is harmless, because only one mode runs per call.
			If trg2 = 1 Then
				
				For f = 1 To 61
					
					
					For g = 1 To 5 Step 2
						
						triangle3 = "triangle" & f & "_" & g
						
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
									couleur_triangle()
									If (triangle42_6.Top - 53) = ctrl3.Top And triangle42_6.Left = ctrl3.Left Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
											chiffrage()
											chiffre4b = chiffreb
											trh2 = 1
										Else
											triangle42_6.Top = triangle42_1.top
											triangle42_6.Left = triangle42_1.left
											triangle42_6.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
							
						Next ctrl3
					Next g
					
				Next f
			End If
			
			
			' The overlap check repeats after the left-of mode, because the piece may have been
			' moved since the first check.
			For h = 1 To 61
				
				
				For i = 2 To 6 Step 2
					
					triangle4 = "triangle" & h & "_" & i
					
					
					
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								
								If triangle42_6.Top = ctrl4.Top And triangle42_6.Left = ctrl4.Left And ctrl4.Name <> "triangle42_6" Then
									triangle42_6.Enabled = True
									triangle42_6.Top = triangle42_1.top
									triangle42_6.Left = triangle42_1.left
									triangle42_6.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
				
			Next h
			
			' Here the pairs are swapped compared with the right-of mode. chiffre2g goes with own
			' d, chiffre3d with own g, and chiffre4b with own h.
			If trg2 = 1 Then
				
				gh = New calculseul()
				gh.Show()
				If operation = 1 Then
					gh.chiffre1.Text = CStr(chiffre2g)
					gh.chiffre2.Text = CStr(chiffre1d)
					gh.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2g > chiffre1d Then
						gh.chiffre1.Text = CStr(chiffre2g)
						gh.chiffre2.Text = CStr(chiffre1d)
					Else
						gh.chiffre1.Text = CStr(chiffre1d)
						gh.chiffre2.Text = CStr(chiffre2g)
					End If
					gh.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = CInt(Int((2 * Rnd()) + 1))
					If mul = 1 Then
						gh.chiffre1.Text = CStr(chiffre2g)
						gh.chiffre2.Text = CStr(chiffre1d)
					Else
						gh.chiffre1.Text = CStr(chiffre1d)
						gh.chiffre2.Text = CStr(chiffre2g)
					End If
					gh.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2g > chiffre1d Then
						gh.chiffre1.Text = CStr(chiffre2g)
						gh.chiffre2.Text = CStr(chiffre1d)
					Else
						gh.chiffre1.Text = CStr(chiffre1d)
						gh.chiffre2.Text = CStr(chiffre2g)
					End If
					gh.signe1.Text = ":"
				End If
				If trd2 = 1 Then
					If operation = 1 Then
						gh.chiffre3.Text = CStr(chiffre3d)
						gh.chiffre4.Text = CStr(chiffre1g)
						gh.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							gh.chiffre3.Text = CStr(chiffre3d)
							gh.chiffre4.Text = CStr(chiffre1g)
						Else
							gh.chiffre3.Text = CStr(chiffre1g)
							gh.chiffre4.Text = CStr(chiffre3d)
						End If
						gh.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = CInt(Int((2 * Rnd()) + 1))
						If mul = 1 Then
							gh.chiffre3.Text = CStr(chiffre3d)
							gh.chiffre4.Text = CStr(chiffre1g)
						Else
							gh.chiffre3.Text = CStr(chiffre1g)
							gh.chiffre4.Text = CStr(chiffre3d)
						End If
						gh.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							gh.chiffre3.Text = CStr(chiffre3d)
							gh.chiffre4.Text = CStr(chiffre1g)
						Else
							gh.chiffre3.Text = CStr(chiffre1g)
							gh.chiffre4.Text = CStr(chiffre3d)
						End If
						gh.signe2.Text = ":"
					End If
				End If
				
				If trh2 = 1 Then
					If operation = 1 Then
						gh.chiffre5.Text = CStr(chiffre4b)
						gh.chiffre6.Text = CStr(chiffre1h)
						gh.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4b > chiffre1h Then
							gh.chiffre5.Text = CStr(chiffre4b)
							gh.chiffre6.Text = CStr(chiffre1h)
						Else
							gh.chiffre5.Text = CStr(chiffre1h)
							gh.chiffre6.Text = CStr(chiffre4b)
						End If
						gh.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = CInt(Int((2 * Rnd()) + 1))
						If mul = 1 Then
							gh.chiffre5.Text = CStr(chiffre4b)
							gh.chiffre6.Text = CStr(chiffre1h)
						Else
							gh.chiffre5.Text = CStr(chiffre1h)
							gh.chiffre6.Text = CStr(chiffre4b)
						End If
						gh.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4b > chiffre1h Then
							gh.chiffre5.Text = CStr(chiffre4b)
							gh.chiffre6.Text = CStr(chiffre1h)
						Else
							gh.chiffre5.Text = CStr(chiffre1h)
							gh.chiffre6.Text = CStr(chiffre4b)
						End If
						gh.signe3.Text = ":"
					End If
				End If
				
				If trd2 = 0 Then
					gh.chiffre3.Text = "/"
					gh.chiffre4.Text = "/"
					gh.resultat2.Text = "/"
					gh.resultat2.Enabled = False
				End If
				
				If trh2 = 0 Then
					gh.chiffre5.Text = "/"
					gh.chiffre6.Text = "/"
					gh.resultat3.Text = "/"
					gh.resultat3.Enabled = False
				End If
				
				If trd2 = 0 And trh2 = 0 Then
					gh.total.Text = "/"
					gh.total.Enabled = False
				End If
				
				If chiffremultiple = 1 Then
					
					gh.m1.Text = nombrechiffre & " x"
					gh.m2.Text = nombrechiffre & " x"
					If trd2 = 1 Then
						gh.m3.Text = nombrechiffre & " x"
						gh.m4.Text = nombrechiffre & " x"
					End If
					If trh2 = 1 Then
						gh.m5.Text = nombrechiffre & " x"
						gh.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		
		
		' This is the below mode, reached only when neither side matched. The piece attaches
		' beneath a placed piece, and the key uses that piece's "b" side.
		If trg1 = 0 And trg2 = 0 Then
			
			For a = 1 To 61
				
				
				For b = 1 To 5 Step 2
					
					triangle = "triangle" & a & "_" & b
					
					For Each ctrl In Panel1.Controls
						
						
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And triangle42_6.Top < (socle1.Top - triangle1_1.Height) Then
								
								couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
								couleur_triangle()
								' This accepts a drop whose Top is within 10 pixels of ctrl.Top +
								' 53 and whose Left is within 10 pixels of ctrl.Left. Example:
								' with ctrl at Top 200, a drop at Top 260 gives 7 and passes.
								If triangle42_6.Top - ctrl.Top - 53 <= 10 And triangle42_6.Top - ctrl.Top - 53 >= -10 And triangle42_6.Left - ctrl.Left <= 10 And triangle42_6.Left - ctrl.Left >= -10 Then
									If couleur = 2 Or couleur = 4 Then
										
										chiffre = "coul" & Mid(triangle, 9, 12) & "b"
										chiffrage()
										chiffre2b = chiffreb
										
										' The piece is snapped one row (53 pixels) under the
										' matched piece, in the same column.
										triangle42_6.Top = ctrl.Top + 53
										triangle42_6.Left = ctrl.Left
										
										triangle42_6.Enabled = False
										trg3 = 1
									Else
										
										triangle42_6.Top = triangle42_1.top
										triangle42_6.Left = triangle42_1.left
										Exit Sub
									End If
									
								End If
							End If
						End If
						
					Next ctrl
				Next b
				
			Next a
			
			' In this mode the second neighbor is on the left, exactly 30 pixels away. Its "d"
			' number goes into chiffre3d.
			If trg3 = 1 Then
				
				For c = 1 To 61
					
					
					For d = 1 To 5 Step 2
						
						triangle2 = "triangle" & c & "_" & d
						
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If (triangle42_6.Left - 30) = ctrl2.Left And triangle42_6.Top = ctrl2.Top Then
										If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle42_6.Top = triangle42_1.top
											triangle42_6.Left = triangle42_1.left
											triangle42_6.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
							
						Next ctrl2
					Next d
					
				Next c
			End If
			
			
			
			' The third neighbor is on the right, exactly 30 pixels away. Only couleur 1 or 4
			' passes, and its "g" number goes into chiffre4g.
			If trg3 = 1 Then
				
				
				For f = 1 To 61
					
					
					For g = 1 To 5 Step 2
						
						triangle3 = "triangle" & f & "_" & g
						
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()
									If (triangle42_6.Left + 30) = ctrl3.Left And triangle42_6.Top = ctrl3.Top Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											chiffrage()
											chiffre4g = chiffreg
											trh3 = 1
										Else
											triangle42_6.Top = triangle42_1.top
											triangle42_6.Left = triangle42_1.left
											triangle42_6.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
							
						Next ctrl3
					Next g
					
				Next f
			End If
			
			
			' The same overlap check is needed here, because the below snap can land on an
			' occupied slot.
			For h = 1 To 61
				
				
				For i = 2 To 6 Step 2
					
					triangle4 = "triangle" & h & "_" & i
					
					
					
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								
								If triangle42_6.Top = ctrl4.Top And triangle42_6.Left = ctrl4.Left And ctrl4.Name <> "triangle42_6" Then
									triangle42_6.Enabled = True
									triangle42_6.Top = triangle42_1.top
									triangle42_6.Left = triangle42_1.left
									triangle42_6.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
				
			Next h
			
			' In the below mode, chiffre2b goes with own h, chiffre3d with own g, and chiffre4g
			' with own d.
			If trg3 = 1 Then
				
				ik = New calculseul()
				ik.Show()
				If operation = 1 Then
					ik.chiffre1.Text = CStr(chiffre2b)
					ik.chiffre2.Text = CStr(chiffre1h)
					ik.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2b > chiffre1h Then
						ik.chiffre1.Text = CStr(chiffre2b)
						ik.chiffre2.Text = CStr(chiffre1h)
					Else
						ik.chiffre1.Text = CStr(chiffre1h)
						ik.chiffre2.Text = CStr(chiffre2b)
					End If
					ik.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = CInt(Int((2 * Rnd()) + 1))
					If mul = 1 Then
						ik.chiffre1.Text = CStr(chiffre2b)
						ik.chiffre2.Text = CStr(chiffre1h)
					Else
						ik.chiffre1.Text = CStr(chiffre1h)
						ik.chiffre2.Text = CStr(chiffre2b)
					End If
					ik.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2b > chiffre1h Then
						ik.chiffre1.Text = CStr(chiffre2b)
						ik.chiffre2.Text = CStr(chiffre1h)
					Else
						ik.chiffre1.Text = CStr(chiffre1h)
						ik.chiffre2.Text = CStr(chiffre2b)
					End If
					ik.signe1.Text = ":"
				End If
				
				If trd3 = 1 Then
					If operation = 1 Then
						ik.chiffre3.Text = CStr(chiffre3d)
						ik.chiffre4.Text = CStr(chiffre1g)
						ik.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							ik.chiffre3.Text = CStr(chiffre3d)
							ik.chiffre4.Text = CStr(chiffre1g)
						Else
							ik.chiffre3.Text = CStr(chiffre1g)
							ik.chiffre4.Text = CStr(chiffre3d)
						End If
						ik.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = CInt(Int((2 * Rnd()) + 1))
						If mul = 1 Then
							ik.chiffre3.Text = CStr(chiffre3d)
							ik.chiffre4.Text = CStr(chiffre1g)
						Else
							ik.chiffre3.Text = CStr(chiffre1g)
							ik.chiffre4.Text = CStr(chiffre3d)
						End If
						ik.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							ik.chiffre3.Text = CStr(chiffre3d)
							ik.chiffre4.Text = CStr(chiffre1g)
						Else
							ik.chiffre3.Text = CStr(chiffre1g)
							ik.chiffre4.Text = CStr(chiffre3d)
						End If
						ik.signe2.Text = ":"
					End If
				End If
				
				If trh3 = 1 Then
					If operation = 1 Then
						ik.chiffre5.Text = CStr(chiffre4g)
						ik.chiffre6.Text = CStr(chiffre1d)
						ik.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4g > chiffre1d Then
							ik.chiffre5.Text = CStr(chiffre4g)
							ik.chiffre6.Text = CStr(chiffre1d)
						Else
							ik.chiffre5.Text = CStr(chiffre1d)
							ik.chiffre6.Text = CStr(chiffre4g)
						End If
						ik.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = CInt(Int((2 * Rnd()) + 1))
						If mul = 1 Then
							ik.chiffre5.Text = CStr(chiffre4g)
							ik.chiffre6.Text = CStr(chiffre1d)
						Else
							ik.chiffre5.Text = CStr(chiffre1d)
							ik.chiffre6.Text = CStr(chiffre4g)
						End If
						ik.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4g > chiffre1d Then
							ik.chiffre5.Text = CStr(chiffre4g)
							ik.chiffre6.Text = CStr(chiffre1d)
						Else
							ik.chiffre5.Text = CStr(chiffre1d)
							ik.chiffre6.Text = CStr(chiffre4g)
						End If
						ik.signe3.Text = ":"
					End If
					
				End If
				
				If trd3 = 0 Then
					ik.chiffre3.Text = "/"
					ik.chiffre4.Text = "/"
					ik.resultat2.Text = "/"
					ik.resultat2.Enabled = False
				End If
				
				If trh3 = 0 Then
					ik.chiffre5.Text = "/"
					ik.chiffre6.Text = "/"
					ik.resultat3.Text = "/"
					ik.resultat3.Enabled = False
				End If
				
				If trd3 = 0 And trh3 = 0 Then
					ik.total.Text = "/"
					ik.total.Enabled = False
				End If
				
				If chiffremultiple = 1 Then
					
					ik.m1.Text = nombrechiffre & " x"
					ik.m2.Text = nombrechiffre & " x"
					If trd3 = 1 Then
						ik.m3.Text = nombrechiffre & " x"
						ik.m4.Text = nombrechiffre & " x"
					End If
					If trh3 = 1 Then
						ik.m5.Text = nombrechiffre & " x"
						ik.m6.Text = nombrechiffre & " x"
					End If
				End If
				
			End If
		End If
		
		' If no mode matched, the piece returns to triangle42_1's spot. It stays enabled, so it
		' can be dragged again.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle42_6.Top = triangle42_1.top
			triangle42_6.Left = triangle42_1.left
		End If
		
		' The counter grows only when a placement survived all checks, because every rejection
		' path has already exited.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = CStr(compteurtriangle)
		End If
	End Sub
End Class
