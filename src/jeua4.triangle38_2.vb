' Handles the mouse release after dragging the piece triangle38_2 over a board of triangle
' controls in Panel1. The piece snaps next to an already placed piece when it is dropped close
' enough and the colours fit; otherwise it goes back to where triangle38_1 sits. Three placements
' are tried in order: right of a piece, left of a piece, then below a piece, and a later one runs
' only if no earlier one snapped. After a snap, the other sides are checked against neighbours at
' exact offsets, and a matching side leads to a calculseul window showing one arithmetic pair per
' side. The result flags, couleur, chiffre and the move counter are fields shared with the rest of
' the form.
Option Strict Off
Option Explicit On

Partial Public Class jeua4
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Most outcomes leave through Exit Sub, and each Exit Sub skips the move counter at the end. A
	''' colour mismatch on any checked side or an overlap sends the piece back to triangle38_1's
	''' position. The calculation window is opened only after the overlap scan for that placement
	''' has passed.
	''' </summary>
	Private Sub triangle38_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_2.MouseUpEvent
		Dim calcul As calculseul
		Dim calcul2 As calculseul
		Dim calcul3 As calculseul
		' A right-button release swaps which control is shown, from triangle38_2 to triangle38_3,
		' with no placement or counting. BringToFront keeps the shown control above the other
		' pieces in the panel.
		If e.button = 2 Then
			triangle38_2.Visible = False
			triangle38_3.Visible = True
			triangle38_3.BringToFront()
			Exit Sub
		End If
		
		' Left-button release ends the drag by clearing _mouseDown. The placement logic below runs
		' for any button other than 2.
		If e.button = 1 Then
			_mouseDown = False
		End If
		
		' The nine result flags are fields, so they are reset here on every drop. Without this
		' reset, a snap from an earlier drop would open a window or bump the counter again.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		
		' These are this piece's own fixed numbers, one per side letter. Each number is paired
		' with the neighbour's number on the touching side, for example 8 with the number a
		' left-hand piece offers on its d side.
		chiffre1g = 8
		chiffre1d = 4
		chiffre1h = 9
		
		'triangle par triangle, si la fin du flash est au dessus de ds ldt ou au bon endroit(gauche, bas ou droite, les flèches doivent se coller en changeant de couleur
		For a = 1 To 61
			' Only controls whose suffix is 1, 3 or 5 are tested as anchors here. Controls ending
			' in 2, 4 or 6 are checked only by the overlap scan further down.
			For b = 1 To 5 Step 2
				' The name is built, then Panel1.Controls is searched for a control with that
				' exact name. Names with no matching control simply produce no iteration that
				' matches.
				triangle = "triangle" & CStr(a) & "_" & CStr(b)
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' A disabled control is one that is already placed, since a snapped piece
						' is set Enabled = False. The drop must also be higher than socle1's top
						' minus one piece height; a piece released lower never snaps to anything.
						If ctrl.Enabled = False And triangle38_2.Top < (socle1.Top - triangle1_1.Height) Then
							' Mid from position 9 drops the 8-letter prefix "triangle", so
							' "triangle12_3" gives "coul12_3d". The final letter selects which
							' side's colour to look up.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							
							' couleur is tested right after this call, so the check uses whatever
							' couleur_triangle leaves in couleur for the name set in couleur1.
							couleur_triangle()
							
							' The drop must lie within 10 pixels, both ways, of the spot 30 pixels
							' right of the anchor at the same height. For example, with an anchor
							' at Left 100, Top 200, a drop at Left 137, Top 205 gives differences
							' 7 and 5 and snaps to Left 130, Top 200.
							If (triangle38_2.Top - ctrl.Top <= 10) And (triangle38_2.Top - ctrl.Top >= - 10) And (triangle38_2.Left - (ctrl.Left + 30) <= 10) And (triangle38_2.Left - (ctrl.Left + 30) >= - 10) Then
								' On this side only colour codes 2 or 4 fit. Code 4 is accepted in
								' every side test in the method.
								If couleur = 2 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									chiffrage()
									chiffre2d = chiffred
									triangle38_2.Top = ctrl.Top
									triangle38_2.Left = ctrl.Left + 30
									triangle38_2.Enabled = False
									trg1 = 1
								Else
									' A close drop with the wrong colour is rejected outright, and
									' the piece returns to triangle38_1's position. No window
									' opens and no move is counted.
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
		
		' Neighbour checks run only after a snap, because they compare against the snapped
		' coordinates with exact equality and no tolerance.
		If trg1 = 1 Then
			For c = 1 To 61
				For d = 1 To 5 Step 2
					triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								
								couleur_triangle()
								
								' After the snap, a right-hand neighbour sits exactly 30 pixels
								' right at the same Top. Its g side is paired with this piece's
								' chiffre1d.
								If (triangle38_2.Left + 30 = ctrl2.Left) And (triangle38_2.Top = ctrl2.Top) Then 
									' A mismatch here also re-enables the piece, so it can be
									' dragged again after being sent back.
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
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
		
		' The upper neighbour is checked independently of the right-hand one. Either, both or
		' neither may match, and each sets only its own flag.
		If trg1 = 1 Then
			For f = 1 To 61
				For g = 1 To 5 Step 2
					triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
								
								couleur_triangle()
								
								' An upper neighbour sits exactly 53 pixels higher at the same
								' Left. Its b side is paired with chiffre1h.
								If (triangle38_2.Top - 53 = ctrl3.Top) And (triangle38_2.Left = ctrl3.Left) Then 
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
										chiffrage()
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
		
		' Here the scan covers controls ending in 2, 4 or 6. If a disabled one sits at exactly
		' this piece's coordinates, the spot is already taken and the drop is undone.
		For h = 1 To 61
			For i = 2 To 6 Step 2
				triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							' triangle38_2 is itself in this name range and is disabled after a
							' snap, so excluding its own name stops it from matching itself.
							If (triangle38_2.Top = ctrl4.Top) And (triangle38_2.Left = ctrl4.Left) And ctrl4.Name <> "triangle38_2" Then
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
		
		'4 flèches dans le bon sens
		If trg1 = 1 Then
			' One calculseul window is created per successful drop. The first pair always holds
			' the anchor's number and this piece's chiffre1g.
			calcul = New calculseul
			calcul.Show()
			
			' operation 1 shows the two numbers in their found order, with a plus sign.
			If operation = 1 Then
				calcul.chiffre1.Text = chiffre2d
				calcul.chiffre2.Text = chiffre1g
				calcul.signe1.Text = "+"
			ElseIf operation = 2 Then 
				' For subtraction and division, whichever operand compares greater goes first. For
				' example, chiffre2d 3 and chiffre1g 8 display as 8 - 3.
				If chiffre2d > chiffre1g Then
					calcul.chiffre1.Text = chiffre2d
					calcul.chiffre2.Text = chiffre1g
				Else
					calcul.chiffre1.Text = chiffre1g
					calcul.chiffre2.Text = chiffre2d
					
				End If
				calcul.signe1.Text = "-"
			ElseIf operation = 3 Then 
				' Randomize reseeds Rnd from the system timer before the operand order is drawn
				' for a multiplication.
				Randomize()
				' Rnd lies in [0, 1), so 2 * Rnd + 1 lies in [1, 3). Int therefore yields 1 or 2,
				' each equally likely, and 2 reverses the operands.
				mul = Int((2 * Rnd) + 1)
				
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
			
			' The second and third pairs are filled only when the matching neighbour flag was set.
			' Otherwise the blocks below blank them out.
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
					mul = Int((2 * Rnd) + 1)
					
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
					mul = Int((2 * Rnd) + 1)
					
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
			
			' An unmatched side shows "/" in both operands and in its result box. That result box
			' is disabled so it cannot be filled in.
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
			
			' The total box is disabled only when neither extra side matched, so the first pair
			' alone never gets a total.
			If trd1 = 0 And trh1 = 0 Then 
				calcul.total.Text = "/"
				calcul.total.Enabled = False
			End If
			
			' When chiffremultiple is 1, every active operand label gets nombrechiffre followed by
			' " x" as a prefix. Labels for blanked sides keep their default text.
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
		
		
		
		'2 fleches dans le bon sens
		If trg1 = 0 Then
			
			' The second placement runs only when the right-of placement found nothing, and it
			' mirrors that one: the piece goes 30 pixels left of an anchor and meets the anchor's
			' g side.
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & CStr(a) & "_" & CStr(b)
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And triangle38_2.Top < (socle1.Top - triangle1_1.Height) Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								
								couleur_triangle()
								' This is the same ±10 pixel window as the first placement,
								' centred 30 pixels left of the anchor instead of right.
								If (triangle38_2.Top - ctrl.Top <= 10) And (triangle38_2.Top - ctrl.Top >= - 10) And (triangle38_2.Left - (ctrl.Left - 30) <= 10) And (triangle38_2.Left - (ctrl.Left - 30) >= - 10) Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										chiffre2g = chiffreg
										triangle38_2.Top = ctrl.Top
										triangle38_2.Left = ctrl.Left - 30
										triangle38_2.Enabled = False
										trg2 = 1
										' gauche is set only by this placement. Nothing else in
										' this method reads it.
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
			
			' From the left-of position, a neighbour's d side is expected exactly 30 pixels
			' further left.
			If trg2 = 1 Then
				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									
									couleur_triangle()
									
									' The pair built from this neighbour uses chiffre3d against
									' chiffre1g, this piece's number for that side.
									If (triangle38_2.Left - 30 = ctrl2.Left) And (triangle38_2.Top = ctrl2.Top) Then 
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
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
			
			If trg2 = 1 Then
				For f = 1 To 61
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
									
									couleur_triangle()
									
									' The upper-neighbour test is the same as in the first
									' placement, and it also writes chiffre4b. Only one placement
									' can snap per drop, so the shared field is not overwritten in
									' a way that matters.
									If (triangle38_2.Top - 53 = ctrl3.Top) And (triangle38_2.Left = ctrl3.Left) Then 
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
											chiffrage()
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
			
			' This overlap scan repeats the one above for the left-of placement, with the same
			' self-exclusion.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If (triangle38_2.Top = ctrl4.Top) And (triangle38_2.Left = ctrl4.Left) And ctrl4.Name <> "triangle38_2" Then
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
			
			
			
			'3 flèches
			If trg2 = 1 Then
				' In this window the first pair is chiffre2g, from the anchor's g side, with this
				' piece's chiffre1d.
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
					mul = Int((2 * Rnd) + 1)
					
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
						mul = Int((2 * Rnd) + 1)
						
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
						calcul2.chiffre5.Text = chiffre4b
						calcul2.chiffre6.Text = chiffre1h
						calcul2.signe3.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre4b > chiffre1h Then 
							calcul2.chiffre5.Text = chiffre4b
							calcul2.chiffre6.Text = chiffre1h
						Else
							calcul2.chiffre5.Text = chiffre1h
							calcul2.chiffre6.Text = chiffre4b
						End If
						calcul2.signe3.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd) + 1)
						
						If mul = 1 Then 
							calcul2.chiffre5.Text = chiffre4b
							calcul2.chiffre6.Text = chiffre1h
						Else
							calcul2.chiffre5.Text = chiffre1h
							calcul2.chiffre6.Text = chiffre4b
						End If
						calcul2.signe3.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre4b > chiffre1h Then 
							calcul2.chiffre5.Text = chiffre4b
							calcul2.chiffre6.Text = chiffre1h
						Else
							calcul2.chiffre5.Text = chiffre1h
							calcul2.chiffre6.Text = chiffre4b
						End If
						calcul2.signe3.Text = ":"
					End If
				End If
				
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
		
		'une flèche dans le bon sens
		If trg1 = 0 And trg2 = 0 Then
			
			' The third placement runs only if neither horizontal placement snapped, and it puts
			' the piece directly below an anchor.
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & CStr(a) & "_" & CStr(b)
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And triangle38_2.Top < (socle1.Top - triangle1_1.Height) Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
								
								couleur_triangle()
								
								' The target spot is 53 pixels below the anchor at the same Left,
								' with ±10 pixels of tolerance each way. For example, an anchor at
								' Top 200 accepts drops with Top from 243 to 263.
								If (triangle38_2.Top - ctrl.Top - 53 <= 10) And (triangle38_2.Top - ctrl.Top - 53 >= - 10) And (triangle38_2.Left - ctrl.Left <= 10) And (triangle38_2.Left - ctrl.Left >= - 10) Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "b"
										chiffrage()
										chiffre2b = chiffreb
										' Snapping to Top + 53 makes the later checks at exact
										' offsets line up with this position.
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
			
			' From below, the left-hand neighbour 30 pixels away is checked on its d side and
			' paired with chiffre1g.
			If trg3 = 1 Then
				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									
									couleur_triangle()
									
									' Even though this is the third placement, its result goes
									' into chiffre3d and trd3, which feed the window's second
									' pair.
									If (triangle38_2.Left - 30 = ctrl2.Left) And (triangle38_2.Top = ctrl2.Top) Then 
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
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
			
			If trg3 = 1 Then
				For f = 1 To 61
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									
									couleur_triangle()
									
									' The right-hand neighbour's g side fills chiffre4g and trh3,
									' which feed the third pair against chiffre1d.
									If (triangle38_2.Left + 30 = ctrl3.Left) And (triangle38_2.Top = ctrl3.Top) Then 
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											chiffrage()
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
			
			For h = 1 To 61
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If (triangle38_2.Top = ctrl4.Top) And (triangle38_2.Left = ctrl4.Left) And ctrl4.Name <> "triangle38_2" Then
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
			
			
			
			'3 flèches
			If trg3 = 1 Then
				' In this window the first pair is the anchor's b number with this piece's
				' chiffre1h.
				calcul3 = New calculseul
				calcul3.Show()
				If operation = 1 Then 
					' The same operation rules apply here: plus in order, minus and divide with
					' the greater operand first, times in random order.
					calcul3.chiffre1.Text = chiffre2b
					calcul3.chiffre2.Text = chiffre1h
					calcul3.signe1.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre2b > chiffre1h Then 
						calcul3.chiffre1.Text = chiffre2b
						calcul3.chiffre2.Text = chiffre1h
					Else
						calcul3.chiffre1.Text = chiffre1h
						calcul3.chiffre2.Text = chiffre2b
					End If
					calcul3.signe1.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd) + 1)
					
					If mul = 1 Then 
						calcul3.chiffre1.Text = chiffre2b
						calcul3.chiffre2.Text = chiffre1h
					Else
						calcul3.chiffre1.Text = chiffre1h
						calcul3.chiffre2.Text = chiffre2b
					End If
					calcul3.signe1.Text = "x"
					
				ElseIf operation = 4 Then 
					If chiffre2b > chiffre1h Then 
						calcul3.chiffre1.Text = chiffre2b
						calcul3.chiffre2.Text = chiffre1h
					Else
						calcul3.chiffre1.Text = chiffre1h
						calcul3.chiffre2.Text = chiffre2b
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
						mul = Int((2 * Rnd) + 1)
						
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
				
				If trh3 = 1 Then 
					If operation = 1 Then 
						' The third pair here uses the right-hand neighbour's number with
						' chiffre1d, not the upper neighbour's as in the other windows.
						calcul3.chiffre5.Text = chiffre4g
						calcul3.chiffre6.Text = chiffre1d
						calcul3.signe3.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre4g > chiffre1d Then 
							calcul3.chiffre5.Text = chiffre4g
							calcul3.chiffre6.Text = chiffre1d
						Else
							calcul3.chiffre5.Text = chiffre1d
							calcul3.chiffre6.Text = chiffre4g
						End If
						calcul3.signe3.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd) + 1)
						
						If mul = 1 Then 
							calcul3.chiffre5.Text = chiffre4g
							calcul3.chiffre6.Text = chiffre1d
						Else
							calcul3.chiffre5.Text = chiffre1d
							calcul3.chiffre6.Text = chiffre4g
						End If
						calcul3.signe3.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre4g > chiffre1d Then 
							calcul3.chiffre5.Text = chiffre4g
							calcul3.chiffre6.Text = chiffre1d
						Else
							calcul3.chiffre5.Text = chiffre1d
							calcul3.chiffre6.Text = chiffre4g
						End If
						calcul3.signe3.Text = ":"
					End If
				End If
				
				' The blanking rules match the other windows, driven by this placement's own
				' flags.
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
		
		'aucune flèche dans le bon sens
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			' With no snap at all, the piece returns to triangle38_1's position. A drop released
			' too low, or away from every anchor, ends here.
			triangle38_2.Top = triangle38_1.Top
			triangle38_2.Left = triangle38_1.Left
		End If
		
		'si flèche au bon endroit incrémenter le compteur de mouvements
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then 
			' Only a snapped drop counts as a move. compteurtriangle is kept in a field, and its
			' value is shown in the compteur label.
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
	End Sub
End Class
