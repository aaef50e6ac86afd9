' Handles dropping the triangle7_5 piece on the board. It tries to attach the piece beside a
' placed piece: first to that piece's right, then to its left, then above it. After a snap it
' looks for further neighbours, and any clash undoes the drop. On success it opens a calculseul
' form that pairs each touching edge digit with this piece's own edge digit, using the current
' operation. Shared fields carry state in and out of couleur_triangle and chiffrage: couleur1 and
' chiffre go in, and couleur, chiffred, chiffreg and chiffreh come back.
Option Strict Off
Option Explicit On
Imports AxTransPicture
Partial Public Class seul
	Inherits System.Windows.Forms.Form
	
	Private Sub triangle7_5_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_5.MouseUpEvent
		
		' Right button: this piece is hidden and triangle7_6 is shown in its place. The placement
		' checks below do not run.
		If eventArgs.button = 2 Then
			triangle7_5.Visible = False
			triangle7_6.Visible = True
			' BringToFront keeps the swapped-in piece drawn above any other control it overlaps in
			' the panel.
			triangle7_6.BringToFront()
			Exit Sub
		End If
		If eventArgs.button = 1 Then
			' Only a left-button release clears _mouseDown. A release of any button other than 1
			' or 2 leaves it unchanged and still runs the placement checks.
			_mouseDown = False
		End If
		
		
		
		
		' Clears the placement flags before every drop so values from an earlier drop cannot leak
		' in. trg1, trg2 and trg3 mark a snap to a piece's right, left or top. The trd and trh
		' flags mark the second and third neighbour found after that snap.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		' Fixed digits on this piece's own left, right and bottom edges. Each one is paired with
		' the touching edge digit of a neighbour when the calculation form is filled.
		chiffre1g = 5
		chiffre1d = 2
		chiffre1b = 3
		
		
		
		'Location des réponses
		For a = 1 To 61
			' Only names ending in _2, _4 or _6 are snap targets. triangle7_5 has an odd suffix,
			' so it never matches itself here.
			For b = 2 To 6 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' A target must already be placed (disabled) and must lie higher than
						' socle1's top minus one piece height. Pieces sitting lower are ignored as
						' anchors.
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
							' Mid from position 9 drops the 8 letters of "triangle". For
							' "triangle12_4" this gives "12_4", so couleur1 becomes "coul12_4d",
							' the right-edge key of that piece. couleur_triangle reads couleur1
							' and leaves the edge colour in couleur.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()
							' Accepts a drop within 10 px of the slot 30 px right of the target.
							' Example: target at Top 100, Left 200 and piece dropped at Top 106,
							' Left 222. The differences are 6 and -8, so the drop snaps to Top
							' 100, Left 230.
							If triangle7_5.Top - ctrl.Top <= 10 And triangle7_5.Top - ctrl.Top >= -10 _
								And triangle7_5.Left - (ctrl.Left + 30) <= 10 And triangle7_5.Left - (ctrl.Left + 30) >= -10 Then
								' Colours 3 and 4 are the right-edge colours that accept this
								' piece. Any other colour within range rejects the drop at once.
								If couleur = 3 Or couleur = 4 Then
									
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									chiffrage()
									' chiffrage reads chiffre and fills chiffred, which is kept as
									' the digit that is paired with chiffre1g.
									chiffre2d = chiffred
									triangle7_5.Top = ctrl.Top
									triangle7_5.Left = ctrl.Left + 30
									' Disabling the piece marks it as placed. The scan keeps going
									' afterwards, so a later piece within 10 px of the snapped
									' position is tested again and can re-snap or reject it.
									triangle7_5.Enabled = False
									trg1 = 1
								Else
									' A rejected drop sends the piece back to triangle7_2's
									' position and skips every later check, the counter and the
									' form.
									triangle7_5.Top = triangle7_2.Top
									triangle7_5.Left = triangle7_2.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next ctrl
				
			Next b
		Next a
		If trg1 = 1 Then 'Location réponses verticales
			For c = 1 To 61
				For d = 2 To 6 Step 2
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								' Exact equality works here because both pieces now sit on snapped
								' coordinates. The piece 30 px to the right of the new position is
								' a neighbour, and its left-edge colour must be 1 or 4.
								If triangle7_5.Left + 30 = ctrl2.Left And triangle7_5.Top = ctrl2.Top Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										' A mismatched right neighbour undoes the whole drop,
										' including the first snap, and re-enables the piece so it
										' can be dragged again.
										trd1 = 1
									Else
										triangle7_5.Top = triangle7_2.Top
										triangle7_5.Left = triangle7_2.Left
										triangle7_5.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl2
					
				Next d
			Next c
		End If
		If trg1 = 1 Then 'Location réponses horizontale (droite)
			For f = 1 To 61
				For g = 2 To 6 Step 2
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								couleur_triangle()
								' 53 px is the vertical step between rows. A placed piece exactly
								' 53 px lower at the same Left must show colour 2 or 4 on its "h"
								' edge, and its digit goes to chiffre4h.
								If triangle7_5.Top + 53 = ctrl3.Top And triangle7_5.Left = ctrl3.Left Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
										chiffrage()
										chiffre4h = chiffreh
										trh1 = 1
									Else
										triangle7_5.Top = triangle7_2.Top
										triangle7_5.Left = triangle7_2.Left
										triangle7_5.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl3
					
				Next g
			Next f
		End If
		' Overlap guard: any placed piece with an odd suffix that sits at exactly the snapped
		' position makes the slot taken, so the drop is undone.
		For h = 1 To 61
			For i = 1 To 5 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							
							' triangle7_5 is itself disabled and has an odd suffix at this point,
							' so its own name must be excluded or every snap would reject itself.
							If triangle7_5.Top = ctrl4.Top And triangle7_5.Left = ctrl4.Left And ctrl4.Name <> "triangle7_5" Then
								triangle7_5.Enabled = True
								triangle7_5.Top = triangle7_2.Top
								triangle7_5.Left = triangle7_2.Left
								triangle7_5.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next ctrl4
			Next i
		Next h
		
		
		
		'Si objet sur la droite alors on cree un autre triangle
		If trg1 = 1 Then
			' - - - - - - -- - - - - - - - - -
			Dim calcul As New calculseul
			' A new calculseul form is created for each successful drop. Its rows are filled
			' below, after Show, with the digit pairs to compute.
			calcul.Show() 'On démarre le calcul
			Timer2.Enabled = True
			valide.Text = "1" 'Indispensable de le mettre
			'  + , -  x
			If operation = 1 Then
				' Row 1 pairs the anchor's right-edge digit with this piece's left digit 5. For
				' example, chiffre2d = 4 gives "4 + 5".
				calcul.chiffre1.Text = chiffre2d
				calcul.chiffre2.Text = chiffre1g
				calcul.signe1.Text = "+"
			ElseIf operation = 2 Then
				' Subtraction puts the greater value first so the answer is not negative.
				' chiffre2d = 3 gives "5 - 3", and chiffre2d = 8 gives "8 - 5".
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
				' Rnd returns a value in [0, 1), so Int(Rnd()*2+1) is 1 or 2 and picks the factor
				' order with roughly even odds.
				mul = Int(Rnd() * 2 + 1)
				If mul = 1 Then
					calcul.chiffre1.Text = chiffre2d
					calcul.chiffre2.Text = chiffre1g
				Else
					calcul.chiffre1.Text = chiffre1g
					calcul.chiffre2.Text = chiffre2d
				End If
				calcul.signe1.Text = "x"
			ElseIf operation = 4 Then
				' Division uses the same greater-first order as subtraction, shown with ":" as the
				' sign.
				If chiffre2d > chiffre1g Then
					calcul.chiffre1.Text = chiffre2d
					calcul.chiffre2.Text = chiffre1g
				Else
					calcul.chiffre1.Text = chiffre1g
					calcul.chiffre2.Text = chiffre2d
				End If
				calcul.signe1.Text = ":"
			End If
			
			
			' - - - - - - -- - - - - - - - - - - - - - - - - - - - - -
			
			
			
			
			If trd1 = 1 Then
				' Row 2 pairs the right neighbour's left-edge digit with this piece's right digit
				' 2.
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
					mul = Int(Rnd() * 2 + 1)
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
			' Row 3 pairs the lower piece's "h" digit with this piece's bottom digit 3.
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
					mul = Int(Rnd() * 2 + 1)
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
			
			' Rows with no matching neighbour are shown as "/" and their answer box is disabled,
			' so only real pairs are asked for.
			If trd1 = 0 Then
				calcul.chiffre3.Text = "/"
				calcul.chiffre4.Text = "/"
				calcul.resultat2.Text = "/"
				calcul.resultat2.Enabled = False ' Pas obligé, juste pour ne pas changer le résultat
			End If
			If trh1 = 0 Then
				calcul.chiffre5.Text = "/"
				calcul.chiffre6.Text = "/"
				calcul.resultat3.Text = "/"
				calcul.resultat3.Enabled = False ' Pas obligé, juste pour ne pas changer le résultat
			End If
			
			' When only row 1 exists there is nothing to add up, so the total box is blanked out
			' too.
			If trd1 = 0 And trh1 = 0 Then
				calcul.total.Text = "/"
				calcul.total.Enabled = False ' Pas obligé, juste pour ne pas changer le résultat
			End If
			
			
			' When chiffremultiple is 1, each operand of every filled row is prefixed with
			' nombrechiffre and " x". Rows left as "/" get no prefix.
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
		' Second attempt, reached only if no right-side snap happened: look for a placed piece
		' whose left edge this piece can touch.
		If trg1 = 0 Then
			'Si objet sur la gauche alors on cree un autre triangle
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()
								' Same 10 px tolerance, but the slot is 30 px left of the target.
								' Target Left 200 and drop Left 165 gives 165 - 170 = -5, so the
								' piece snaps to 170.
								If triangle7_5.Top - ctrl.Top <= 10 And triangle7_5.Top - ctrl.Top >= -10 _
									And triangle7_5.Left - (ctrl.Left - 30) <= 10 And triangle7_5.Left - (ctrl.Left - 30) >= -10 Then
									If couleur = 1 Or couleur = 4 Then
										
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										chiffre2g = chiffreg
										triangle7_5.Top = ctrl.Top
										triangle7_5.Left = ctrl.Left - 30
										triangle7_5.Enabled = False
										trg2 = 1
										' gauche is set only on this path and is not read in this
										' method.
										gauche = 1
									Else
										triangle7_5.Top = triangle7_2.Top
										triangle7_5.Left = triangle7_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			If trg2 = 1 Then 'Location réponses verticales
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									' From the left-snapped position, a placed piece exactly 30 px
									' further left must show colour 3 or 4 on its right edge, and
									' its digit goes to chiffre3d.
									If triangle7_5.Left - 30 = ctrl2.Left And triangle7_5.Top = ctrl2.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle7_5.Top = triangle7_2.Top
											triangle7_5.Left = triangle7_2.Left
											triangle7_5.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl2
						
					Next d
				Next c
			End If
			If trg2 = 1 Then 'Location réponses horizontale (droite)
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
									couleur_triangle()
									' Same 53 px lower-row check as in the right-side path.
									If triangle7_5.Top + 53 = ctrl3.Top And triangle7_5.Left = ctrl3.Left Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
											chiffrage()
											chiffre4h = chiffreh
											trh2 = 1
										Else
											triangle7_5.Top = triangle7_2.Top
											triangle7_5.Left = triangle7_2.Left
											triangle7_5.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
						
					Next g
				Next f
			End If
			' Same overlap guard as the first path, applied to the left-snapped position.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								
								If triangle7_5.Top = ctrl4.Top And triangle7_5.Left = ctrl4.Left And ctrl4.Name <> "triangle7_5" Then
									triangle7_5.Enabled = True
									triangle7_5.Top = triangle7_2.Top
									triangle7_5.Left = triangle7_2.Left
									triangle7_5.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h
			
			
			
			If trg2 = 1 Then
				' - - - - - - -- - - - - - - - - -
				Dim calcul As New calculseul
				calcul.Show() 'On démarre le calcul
				Timer2.Enabled = True
				valide.Text = "1" 'Indispensable de le mettre
				'  + , -  x
				If operation = 1 Then
					' Row 1 now pairs the anchor's left-edge digit with this piece's right digit
					' 2. Row 2 below pairs the left neighbour's right-edge digit with this piece's
					' left digit 5.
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
					mul = Int(Rnd() * 2 + 1)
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
				
				
				' - - - - - - -- - - - - - - - - - - - - - - - - - - - - -
				
				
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
						mul = Int(Rnd() * 2 + 1)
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
						mul = Int(Rnd() * 2 + 1)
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
					calcul.resultat2.Enabled = False ' Pas obligé, juste pour ne pas changer le résultat
				End If
				If trh2 = 0 Then
					calcul.chiffre5.Text = "/"
					calcul.chiffre6.Text = "/"
					calcul.resultat3.Text = "/"
					calcul.resultat3.Enabled = False ' Pas obligé, juste pour ne pas changer le résultat
				End If
				
				If trd2 = 0 And trh2 = 0 Then
					calcul.total.Text = "/"
					calcul.total.Enabled = False ' Pas obligé, juste pour ne pas changer le résultat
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
		
		' Third attempt, reached only if neither side snap happened: place the piece one row above
		' a placed piece, touching its "h" edge.
		If trg1 = 0 And trg2 = 0 Then
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
								couleur_triangle()
								' The expression is near zero when Top is near ctrl.Top - 53. With
								' ctrl.Top = 200, any Top from 137 to 157 passes and snaps to 147.
								If triangle7_5.Top - ctrl.Top + 53 <= 10 And triangle7_5.Top - ctrl.Top + 53 >= -10 _
									And triangle7_5.Left - ctrl.Left <= 10 And triangle7_5.Left - ctrl.Left >= -10 Then
									If couleur = 2 Or couleur = 4 Then
										
										chiffre = "coul" & Mid(triangle, 9, 12) & "h"
										chiffrage()
										chiffre2h = chiffreh
										' Snapping exactly 53 px above keeps the later neighbour
										' checks, which use exact equality, aligned with the grid.
										triangle7_5.Top = ctrl.Top - 53
										triangle7_5.Left = ctrl.Left
										triangle7_5.Enabled = False
										trg3 = 1
									Else
										triangle7_5.Top = triangle7_2.Top
										triangle7_5.Left = triangle7_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			If trg3 = 1 Then 'Location réponses verticales
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									' After the vertical snap, side neighbours are checked on both
									' sides: 30 px left against its "d" edge here, and 30 px right
									' against its "g" edge next.
									If triangle7_5.Left - 30 = ctrl2.Left And triangle7_5.Top = ctrl2.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle7_5.Top = triangle7_2.Top
											triangle7_5.Left = triangle7_2.Left
											triangle7_5.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl2
						
					Next d
				Next c
			End If
			If trg3 = 1 Then 'Location réponses horizontale (gauche)
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()
									' A placed piece 30 px to the right must show colour 1 or 4 on
									' its left edge. Otherwise the drop is undone like the other
									' mismatches.
									If triangle7_5.Left + 30 = ctrl3.Left And triangle7_5.Top = ctrl3.Top Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											chiffrage()
											chiffre3g = chiffreg
											trd3 = 1
										Else
											triangle7_5.Top = triangle7_2.Top
											triangle7_5.Left = triangle7_2.Left
											triangle7_5.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
						
					Next g
				Next f
			End If
			' Overlap guard for the vertical snap, with the same self-exclusion by name.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								
								If triangle7_5.Top = ctrl4.Top And triangle7_5.Left = ctrl4.Left And ctrl4.Name <> "triangle7_5" Then
									triangle7_5.Enabled = True
									triangle7_5.Top = triangle7_2.Top
									triangle7_5.Left = triangle7_2.Left
									triangle7_5.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h
			
			
			
			' Row 1 pairs the lower piece's "h" digit with this piece's bottom digit 3, and row 2
			' reads chiffre3d against the left digit 5.
			If trg3 = 1 Then
				' - - - - - - -- - - - - - - - - -
				Dim calcul As New calculseul
				calcul.Show() 'On démarre le calcul
				Timer2.Enabled = True
				valide.Text = "1" 'Indispensable de le mettre
				'  + , -  x
				If operation = 1 Then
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
					mul = Int(Rnd() * 2 + 1)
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
				
				
				' - - - - - - -- - - - - - - - - - - - - - - - - - - - - -
				
				
				
				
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
						mul = Int(Rnd() * 2 + 1)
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
						mul = Int(Rnd() * 2 + 1)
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
					calcul.resultat2.Enabled = False ' Pas obligé, juste pour ne pas changer le résultat
				End If
				If trh3 = 0 Then
					calcul.chiffre5.Text = "/"
					calcul.chiffre6.Text = "/"
					calcul.resultat3.Text = "/"
					calcul.resultat3.Enabled = False ' Pas obligé, juste pour ne pas changer le résultat
				End If
				
				If trd3 = 0 And trh3 = 0 Then
					calcul.total.Text = "/"
					calcul.total.Enabled = False ' Pas obligé, juste pour ne pas changer le résultat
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
		
		
		' Every accepted drop adds one to compteurtriangle and shows the new count in compteur.
		' Paths that ended early with Exit Sub never reach this point.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
		' When no anchor was within range, the piece simply returns to triangle7_2's position and
		' stays enabled for another drag.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle7_5.Top = triangle7_2.Top
			triangle7_5.Left = triangle7_2.Left
		End If
		' - - - - - - - - - - - - 
		
	End Sub
End Class
