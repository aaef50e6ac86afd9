' Handles the release of the draggable piece triangle54_4 on Panel1. It tries to snap the piece
' beside an already placed piece, checks the edge colours of the pieces it would touch and, when
' the drop is accepted, opens a new calculseul form filled with number pairs. Three placement
' attempts run in order, each only if the earlier ones did not snap: 30 pixels right of a placed
' piece, 30 pixels left of one, then 53 pixels below one. Placed pieces are recognised by Enabled
' = False, and colours and numbers pass through the shared fields couleur1/couleur and chiffre via
' couleur_triangle and chiffrage. A rejected placement sends the piece back to triangle54_1's
' position and leaves early, while an accepted one increments compteurtriangle.
Option Strict Off
Option Explicit On

Partial Public Class seul
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' The form-level flags trg1..trh3 record what each attempt found: trgN means attempt N snapped
	''' the piece, and trdN and trhN mean that attempt's two extra neighbour checks matched. The
	''' calculseul form only shows the pairs whose flag is 1.
	''' </summary>
	Private Sub triangle54_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_4.MouseUpEvent
		' A right click hides this piece and shows triangle54_5, and the rest of the handler does
		' not run for triangle54_4.
		If e.button = 2 Then
			triangle54_4.Visible = False
			triangle54_5.Visible = True
			triangle54_5.BringToFront()
			Exit Sub
		End If
		
		' Only button 1 clears _mouseDown, but any non-right button still runs the placement logic
		' below.
		If e.button = 1 Then
			_mouseDown = False
		End If
		' These are form fields, so they must be cleared on every release. A leftover 1 from an
		' earlier drop would skip attempts 2 and 3 or fill the form with old pairs.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		
		trg2 = 0
		trd2 = 0
		trh2 = 0
		
		trg3 = 0
		trd3 = 0
		trh3 = 0
		
		' These are this piece's own three numbers. Each is paired in the form with the number a
		' neighbour shows across the touching edge, for example chiffre1g with chiffre2d in
		' attempt 1.
		chiffre1g = 3
		chiffre1d = 2
		chiffre1h = 9
		
		' The scan builds names triangle1_1 to triangle61_5 with odd suffixes only, so
		' triangle54_4 is never its own candidate. Each name is compared against every control in
		' Panel1.
		For a = 1 To 61
			For b = 1 To 5 Step 2
				triangle = "triangle" & a & "_" & b
				For	Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' Only placed (disabled) pieces count. The piece must also sit higher than
						' the base by at least a piece height: if socle1.Top were 500 and
						' triangle1_1.Height 50, Top would have to be below 450.
						If ctrl.Enabled = False And triangle54_4.Top < socle1.Top - triangle1_1.Height Then 
							' Mid from position 9 drops the 8-character "triangle" prefix, so
							' "triangle12_3" gives "coul12_3d". The handler reads couleur right
							' after couleur_triangle, so it relies on that call turning couleur1
							' into couleur.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()
							
							' The tolerance is ±10 px around the slot 30 px right of the placed
							' piece. With ctrl at Left 100 and Top 200, a drop at (137, 195) gives
							' differences of 7 and -5, so it passes and the piece snaps to (130,
							' 200).
							If triangle54_4.Top - ctrl.Top <= 10 And triangle54_4.Top - ctrl.Top >= - 10 And triangle54_4.Left - (ctrl.Left + 30) <= 10 And triangle54_4.Left - (ctrl.Left + 30) >= - 10 Then
								' Only colours 3 or 4 on the placed piece's "d" edge accept this
								' piece. Any other colour rejects the drop at once.
								If couleur = 3 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									' The handler relies on chiffrage filling chiffred from
									' chiffre, and keeps that value in chiffre2d for the
									' calculation form.
									chiffrage()
									chiffre2d = chiffred
									triangle54_4.Top = ctrl.Top
									triangle54_4.Left = ctrl.Left + 30
									' Disabling marks the piece as placed, the same mark these
									' scans look for on other pieces. The loop keeps going, so
									' later candidates are compared against the snapped position.
									triangle54_4.Enabled = False
									trg1 = 1
								Else
									' A rejected snap returns the piece to triangle54_1's spot.
									' Exit Sub skips the form and the counter.
									triangle54_4.Top = triangle54_1.Top
									triangle54_4.Left = triangle54_1.Left
									Exit Sub
								End If
								
							End If
							
						End If
					End If
				Next 
			Next 
		Next 
		
		'à droite
		If trg1 = 1 Then
			' Now that the piece is aligned to a placed piece, exact equality finds a placed piece
			' 30 px to its right at the same Top, read through that piece's "g" edge.
			For c = 1 To 61
				For d = 1 To 5 Step 2
					triangle2 = "triangle" & c & "_" & d
					For	Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then 
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								
								If triangle54_4.Left + 30 = ctrl2.Left And triangle54_4.Top = ctrl2.Top Then
									' Any colour from 1 to 4 is accepted here; only other values
									' reject.
									If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										triangle54_4.Top = triangle54_1.Top
										triangle54_4.Left = triangle54_1.Left
										' The snap disabled the piece, so a rejection must
										' re-enable it. A disabled control receives no mouse input
										' and could not be dragged again.
										triangle54_4.Enabled = True
										Exit Sub
									End If
									
								End If
							End If
						End If
					Next 
				Next 
			Next 
		End If
		
		'au dessus
		If trg1 = 1 Then
			' This looks for a placed piece exactly 53 px higher at the same Left, read through
			' its "b" edge; only colours 1 or 4 are accepted.
			For f = 1 To 61
				For g = 1 To 5 Step 2
					triangle3 = "triangle" & f & "_" & g
					For	Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then 
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
								couleur_triangle()
								
								If triangle54_4.Top - 53 = ctrl3.Top And triangle54_4.Left = ctrl3.Left Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
										chiffrage()
										chiffre4b = chiffreb
										trh1 = 1
									Else
										triangle54_4.Top = triangle54_1.Top
										triangle54_4.Left = triangle54_1.Left
										triangle54_4.Enabled = True
										Exit Sub
									End If
									
								End If
							End If
						End If
					Next 
				Next 
			Next 
		End If
		
		
		' This occupancy check covers placed pieces with even suffixes, excluding this piece by
		' name. It runs even when nothing snapped, so a drop exactly on top of such a piece is
		' sent back without a form.
		For h = 1 To 61
			For i = 2 To 6 Step 2
				triangle4 = "triangle" & h & "_" & i
				For	Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then 
							If triangle54_4.Top = ctrl4.Top And triangle54_4.Left = ctrl4.Left And ctrl4.Name <> "triangle54_4" Then
								triangle54_4.Enabled = True
								triangle54_4.Top = triangle54_1.Top
								triangle54_4.Left = triangle54_1.Left
								triangle54_4.Enabled = True
								Exit Sub
								
							End If
						End If
					End If
				Next 
			Next 
		Next 
		
		' Each accepted drop opens a fresh calculseul form. Pair 1 is chiffre2d with chiffre1g,
		' pair 2 is chiffre3g with chiffre1d, and pair 3 is chiffre4b with chiffre1h.
		If trg1 = 1 Then
			Dim calcul4 As New calculseul
			calcul4.Show()
			Timer2.Enabled = True
			valide.Text = "1"
			' The operation value picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". For
			' "-" and ":" the larger value goes first, so 5 and 3 give "5 - 3" and 2 and 3 give "3
			' - 2". Equal values take the Else branch.
			If operation = 1 Then 'si opération combinée alors
				calcul4.chiffre1.Text = chiffre2d
				calcul4.chiffre2.Text = chiffre1g
				calcul4.signe1.Text = "+"
			ElseIf operation = 2 Then 
				If chiffre2d > chiffre1g Then
					calcul4.chiffre1.Text = chiffre2d
					calcul4.chiffre2.Text = chiffre1g
				Else
					calcul4.chiffre1.Text = chiffre1g
					calcul4.chiffre2.Text = chiffre2d
				End If
				calcul4.signe1.Text = "-"
			ElseIf operation = 3 Then 
				' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. The operand
				' order for "x" therefore flips about half the time.
				Randomize()
				mul = Int(2 * Rnd() + 1)
				If mul = 1 Then
					calcul4.chiffre1.Text = chiffre2d
					calcul4.chiffre2.Text = chiffre1g
				Else
					calcul4.chiffre1.Text = chiffre1g
					calcul4.chiffre2.Text = chiffre2d
				End If
				calcul4.signe1.Text = "x"
			ElseIf operation = 4 Then 
				If chiffre2d > chiffre1g Then
					calcul4.chiffre1.Text = chiffre2d
					calcul4.chiffre2.Text = chiffre1g
				Else
					calcul4.chiffre1.Text = chiffre1g
					calcul4.chiffre2.Text = chiffre2d
				End If
				calcul4.signe1.Text = ":"
			End If
			
			' The second pair is filled only when the neighbour 30 px to the right matched.
			If trd1 = 1 Then 
				If operation = 1 Then 
					calcul4.chiffre3.Text = chiffre3g
					calcul4.chiffre4.Text = chiffre1d
					calcul4.signe2.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre3g > chiffre1d Then
						calcul4.chiffre3.Text = chiffre3g
						calcul4.chiffre4.Text = chiffre1d
					Else
						calcul4.chiffre3.Text = chiffre1d
						calcul4.chiffre4.Text = chiffre3g
					End If
					calcul4.signe2.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						calcul4.chiffre3.Text = chiffre3g
						calcul4.chiffre4.Text = chiffre1d
					Else
						calcul4.chiffre3.Text = chiffre1d
						calcul4.chiffre4.Text = chiffre3g
					End If
					calcul4.signe2.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre3g > chiffre1d Then
						calcul4.chiffre3.Text = chiffre3g
						calcul4.chiffre4.Text = chiffre1d
					Else
						calcul4.chiffre3.Text = chiffre1d
						calcul4.chiffre4.Text = chiffre3g
					End If
					calcul4.signe2.Text = ":"
				End If
			End If
			
			' The third pair is filled only when the piece above matched.
			If trh1 = 1 Then 
				If operation = 1 Then 
					calcul4.chiffre5.Text = chiffre4b
					calcul4.chiffre6.Text = chiffre1h
					calcul4.signe3.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre4b > chiffre1h Then
						calcul4.chiffre5.Text = chiffre4b
						calcul4.chiffre6.Text = chiffre1h
					Else
						calcul4.chiffre5.Text = chiffre1h
						calcul4.chiffre6.Text = chiffre4b
					End If
					calcul4.signe3.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						calcul4.chiffre5.Text = chiffre4b
						calcul4.chiffre6.Text = chiffre1h
					Else
						calcul4.chiffre5.Text = chiffre1h
						calcul4.chiffre6.Text = chiffre4b
					End If
					calcul4.signe3.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre4b > chiffre1h Then
						calcul4.chiffre5.Text = chiffre4b
						calcul4.chiffre6.Text = chiffre1h
					Else
						calcul4.chiffre5.Text = chiffre1h
						calcul4.chiffre6.Text = chiffre4b
					End If
					calcul4.signe3.Text = ":"
				End If
			End If
			
			' Pairs that are missing show "/" and their answer box is disabled. The total box is
			' disabled only when both extra pairs are missing, so a drop with just pair 1 has no
			' total.
			If trd1 = 0 Then 
				calcul4.chiffre3.Text = "/"
				calcul4.chiffre4.Text = "/"
				calcul4.resultat2.Text = "/"
				calcul4.resultat2.Enabled = False
			End If
			
			If trh1 = 0 Then 
				calcul4.chiffre5.Text = "/"
				calcul4.chiffre6.Text = "/"
				calcul4.resultat3.Text = "/"
				calcul4.resultat3.Enabled = False
			End If
			
			If trd1 = 0 And trh1 = 0 Then 
				calcul4.total.Text = "/"
				calcul4.total.Enabled = False
			End If
			
			' When chiffremultiple is 1, the m labels show nombrechiffre followed by " x". Labels
			' m3 to m6 are set only for pairs that exist.
			If chiffremultiple = 1 Then
				calcul4.m1.Text = nombrechiffre & " x"
				calcul4.m2.Text = nombrechiffre & " x"
				If trd1 = 1 Then
					calcul4.m3.Text = nombrechiffre & " x"
					calcul4.m4.Text = nombrechiffre & " x"
				End If
				If trh1 = 1 Then
					calcul4.m5.Text = nombrechiffre & " x"
					calcul4.m6.Text = nombrechiffre & " x"
				End If
			End If
			
		End If
		
		
		' Attempt 2 runs only if attempt 1 did not snap. It mirrors attempt 1 with the slot 30 px
		' left of the placed piece, reading that piece's "g" edge and accepting colours 1 to 4.
		If trg1 = 0 Then 
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
					For	Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And triangle54_4.Top < socle1.Top - triangle1_1.Height Then 
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()
								
								If triangle54_4.Top - ctrl.Top <= 10 And triangle54_4.Top - ctrl.Top >= - 10 And triangle54_4.Left - (ctrl.Left - 30) <= 10 And triangle54_4.Left - (ctrl.Left - 30) >= - 10 Then
									If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										chiffre2g = chiffreg
										triangle54_4.Top = ctrl.Top
										triangle54_4.Left = ctrl.Left - 30
										triangle54_4.Enabled = False
										trg2 = 1
										' Only this attempt sets gauche, and this handler never
										' clears it.
										gauche = 1
									Else
										triangle54_4.Top = triangle54_1.Top
										triangle54_4.Left = triangle54_1.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			'à droite
			If trg2 = 1 Then
				' This check compares against a placed piece at Left - 30 and the same Top,
				' through its "d" edge, accepting colours 3 or 4 into chiffre3d.
				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
						For	Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then 
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									
									If triangle54_4.Left - 30 = ctrl2.Left And triangle54_4.Top = ctrl2.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle54_4.Top = triangle54_1.Top
											triangle54_4.Left = triangle54_1.Left
											triangle54_4.Enabled = True
											Exit Sub
										End If
										
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			
			'au dessus
			If trg2 = 1 Then
				For f = 1 To 61
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & f & "_" & g
						For	Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then 
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
									couleur_triangle()
									
									' The check above is the same as in attempt 1, and it also
									' writes the shared chiffre4b.
									If triangle54_4.Top - 53 = ctrl3.Top And triangle54_4.Left = ctrl3.Left Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
											chiffrage()
											chiffre4b = chiffreb
											trh2 = 1
										Else
											triangle54_4.Top = triangle54_1.Top
											triangle54_4.Left = triangle54_1.Left
											triangle54_4.Enabled = True
											Exit Sub
										End If
										
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			
			
			' This is the same occupancy check as in attempt 1; a match resets the piece and ends
			' the handler.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
					For	Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then 
								If triangle54_4.Top = ctrl4.Top And triangle54_4.Left = ctrl4.Left And ctrl4.Name <> "triangle54_4" Then
									triangle54_4.Enabled = True
									triangle54_4.Top = triangle54_1.Top
									triangle54_4.Left = triangle54_1.Left
									triangle54_4.Enabled = True
									Exit Sub
									
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			' The pairs here are chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4b
			' with chiffre1h. Signs and ordering follow the same rules as the first form.
			If trg2 = 1 Then
				Dim calcul2 As New calculseul
				calcul2.Show()
				Timer2.Enabled = True
				valide.Text = "1"
				If operation = 1 Then 'si opération combinée alors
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
					mul = Int(2 * Rnd() + 1)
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
						mul = Int(2 * Rnd() + 1)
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
						mul = Int(2 * Rnd() + 1)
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
		
		
		' Attempt 3 runs only if neither earlier attempt snapped, and targets the slot 53 px below
		' a placed piece with ±10 px tolerance. With ctrl.Top at 200 the target is 253, so a drop
		' at Top 260 gives 260 - 200 - 53 = 7 and passes.
		If trg1 = 0 And trg2 = 0 Then 
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
					For	Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And triangle54_4.Top < socle1.Top - triangle1_1.Height Then 
								couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
								couleur_triangle()
								
								If triangle54_4.Top - ctrl.Top - 53 <= 10 And triangle54_4.Top - ctrl.Top - 53 >= - 10 And triangle54_4.Left - ctrl.Left <= 10 And triangle54_4.Left - ctrl.Left >= - 10 Then
									' Only colours 1 or 4 on the placed piece's "b" edge accept
									' the piece below it.
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "b"
										chiffrage()
										chiffre2b = chiffreb
										triangle54_4.Top = ctrl.Top + 53
										triangle54_4.Left = ctrl.Left
										triangle54_4.Enabled = False
										trg3 = 1
									Else
										triangle54_4.Top = triangle54_1.Top
										triangle54_4.Left = triangle54_1.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
			'à droite
			If trg3 = 1 Then
				' This check compares against a placed piece at Left - 30 and the same Top through
				' its "d" edge, accepting colours 3 or 4 into chiffre3d.
				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
						For	Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then 
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									
									If triangle54_4.Left - 30 = ctrl2.Left And triangle54_4.Top = ctrl2.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle54_4.Top = triangle54_1.Top
											triangle54_4.Left = triangle54_1.Left
											triangle54_4.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			'au dessus
			If trg3 = 1 Then
				' This check compares against a placed piece at Left + 30 and the same Top through
				' its "g" edge, accepting colours 1 to 4 into chiffre4g.
				For f = 1 To 61
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & f & "_" & g
						For	Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then 
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()
									
									If triangle54_4.Left + 30 = ctrl3.Left And triangle54_4.Top = ctrl3.Top Then
										If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											chiffrage()
											chiffre4g = chiffreg
											trh3 = 1
										Else
											triangle54_4.Top = triangle54_1.Top
											triangle54_4.Left = triangle54_1.Left
											triangle54_4.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			' This is the same occupancy check again; a match resets the piece and ends the
			' handler.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
					For	Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then 
								If triangle54_4.Top = ctrl4.Top And triangle54_4.Left = ctrl4.Left And ctrl4.Name <> "triangle54_4" Then
									triangle54_4.Enabled = True
									triangle54_4.Top = triangle54_1.Top
									triangle54_4.Left = triangle54_1.Left
									triangle54_4.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			' The pairs here are chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g
			' with chiffre1d.
			If trg3 = 1 Then
				Dim calcul3 As New calculseul
				calcul3.Show()
				Timer2.Enabled = True
				valide.Text = "1"
				If operation = 1 Then 'si opération combinée alors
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
					mul = Int(2 * Rnd() + 1)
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
						mul = Int(2 * Rnd() + 1)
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
						mul = Int(2 * Rnd() + 1)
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
		
		' This is reached when no attempt snapped, either because every placed piece was outside
		' tolerance or because the drop was too close to the base. The piece stays enabled, so it
		' can be dragged again.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle54_4.Top = triangle54_1.Top
			triangle54_4.Left = triangle54_1.Left
		End If
		
		' The counter counts only accepted drops; every early exit above skips it.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
	End Sub
	
End Class
