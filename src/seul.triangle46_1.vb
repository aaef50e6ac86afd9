' Handles the release of a mouse button over the control triangle46_1. A right click swaps it for
' its twin triangle46_2. A left-button release tries to attach it to a placed control in Panel1,
' trying three positions in fixed order: right of an anchor, then left of it, then above it, each
' within a 10-pixel tolerance. Once one position snaps, the later ones are skipped. After
' snapping, the code checks exact neighbours for an allowed colour code and reads their numbers
' through chiffrage. On success it opens a calculseul form filled from those numbers and raises
' the shared counter compteurtriangle; a wrong colour or an exact overlap sends triangle46_1 back
' to triangle46_2's position and ends the handler.
Option Strict Off
Option Explicit On
Partial Public Class seul
	Inherits System.Windows.Forms.Form
	Private Sub triangle46_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_1.MouseUpEvent
		
		' The swap ends the handler, so the placement checks below do not run on triangle46_1.
		If e.button = 2 Then ' bouton di droit de la souris
			triangle46_1.Visible = False
			triangle46_2.Visible = True
			triangle46_2.BringToFront()
			Exit Sub
		End If
		
		' Only a left-button release clears _mouseDown. Any other non-right button still runs all
		' the placement checks below.
		If e.button = 1 Then
			_mouseDown = False
		End If
		
		
		
		trg1 = 0 ' réinitialisation des compteur de triangle
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		' These three values are triangle46_1's own numbers. chiffre1g, chiffre1d and chiffre1b
		' are the second operand paired with a neighbour found to the right of an anchor, beside
		' it, or below it.
		chiffre1g = 2
		chiffre1d = 6
		chiffre1b = 3
		' Builds the names triangle1_2 to triangle61_6, using only the even suffixes 2, 4 and 6,
		' and compares each one against every control in Panel1. So about 183 names are each
		' matched by a linear search of the panel.
		For a = 1 To 61
			For b = 2 To 6 Step 2
				
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						
						' A control can be an anchor only if it is disabled, which is how this
						' handler marks a placed piece, and if its Top is above socle1.Top by more
						' than triangle1_1.Height. For example, with socle1.Top = 500 and a height
						' of 50, only controls with Top < 450 qualify.
						If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
							' Mid from position 9 drops the eight letters of "triangle" and keeps
							' the rest. So "triangle12_4" gives "coul12_4d", and the final letter
							' names the side being tested.
							couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d"
							' couleur is read straight after this call, so couleur1 must be set
							' before couleur_triangle runs, and each later test sees the value
							' from the latest call.
							couleur_triangle()
							
							' Accepts a drop where triangle46_1 lies within 10 pixels, in both
							' directions, of the spot 30 pixels right of the anchor. Example:
							' anchor at Left 100, Top 200; a drop at Left 137, Top 195 gives
							' differences 7 and -5, so it snaps to Left 130, Top 200.
							If (triangle46_1.Top - ctrl.Top <= 10) And (triangle46_1.Top - ctrl.Top >= -10) And (triangle46_1.Left - (ctrl.Left + 30) <= 10) And (triangle46_1.Left - (ctrl.Left + 30) >= -10) Then
								' For the right-of-anchor case, colour codes 1 to 4 are accepted.
								' Any other code rejects the drop.
								If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
									chiffre = "coul" & (Mid(triangle, 9, 12)) & "d"
									' chiffrage is called with chiffre naming the anchor's "d"
									' side. The number it leaves in chiffred is kept as the first
									' operand of the first row.
									chiffrage()
									chiffre2d = chiffred
									triangle46_1.Top = ctrl.Top
									triangle46_1.Left = ctrl.Left + 30
									' Disabling triangle46_1 marks it as placed, the same state
									' the scans look for in other controls. The reject paths after
									' this point set Enabled back to True.
									triangle46_1.Enabled = False
									trg1 = 1
								Else
									' A rejected colour puts triangle46_1 back on triangle46_2's
									' position. Nothing was snapped yet on this path, so Enabled
									' is left untouched.
									triangle46_1.Top = triangle46_2.Top
									triangle46_1.Left = triangle46_2.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next 
			Next 
		Next 
		' Looks for a second neighbour exactly 30 pixels further right at the same Top. Exact
		' equality works because the snap above set Left and Top to whole anchor offsets.
		If trg1 = 1 Then
			For c = 1 To 61
				For d = 2 To 6 Step 2
					
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g"
								couleur_triangle()
								If (triangle46_1.Left + 30 = ctrl2.Left) And (triangle46_1.Top = ctrl2.Top) Then
									' That neighbour's "g" side must carry colour code 2 or 4. Any
									' other code undoes the placement, including the disabling
									' done at the snap.
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										triangle46_1.Top = triangle46_2.Top
										triangle46_1.Left = triangle46_2.Left
										triangle46_1.Enabled = True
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
								couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
								couleur_triangle()
								' Tests for a control exactly 53 pixels lower at the same Left,
								' reading its "h" side. Codes 1 and 4 are accepted there; its
								' number goes to chiffre4h.
								If (triangle46_1.Top + 53 = ctrl3.Top) And (triangle46_1.Left = ctrl3.Left) Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"
										chiffrage()
										chiffre4h = chiffreh
										trh1 = 1
									Else
										triangle46_1.Top = triangle46_2.Top
										triangle46_1.Left = triangle46_2.Left
										triangle46_1.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
		End If
		
		
		
		
		
		' This overlap scan runs even when nothing snapped. It checks the odd suffixes 1, 3 and 5
		' and skips triangle46_1 itself. Landing exactly on another placed control undoes the move
		' before any form or counter change.
		For h = 1 To 61
			For i = 1 To 5 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							If triangle46_1.Top = ctrl4.Top And triangle46_1.Left = ctrl4.Left And ctrl4.Name <> "triangle46_1" Then
								triangle46_1.Enabled = True
								triangle46_1.Top = triangle46_2.Top
								triangle46_1.Left = triangle46_2.Left
								triangle46_1.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next 
			Next 
		Next 
		
		' The calculation form is opened only after all checks passed. valide.Text is set to "1"
		' and Timer2 is started alongside it.
		If trg1 = 1 Then
			Dim calculs As New calculseul
			calculs.Show()
			Timer2.Enabled = True
			valide.Text = "1"
			' operation picks the sign. Each branch writes the neighbour's number and
			' triangle46_1's own number into chiffre1 and chiffre2. A value outside 1 to 4 leaves
			' these rows and signs unset.
			If operation = 1 Then
				calculs.chiffre1.Text = chiffre2d
				calculs.chiffre2.Text = chiffre1g
				calculs.signe1.Text = "+"
			ElseIf operation = 2 Then
				' For subtraction and division the larger value goes first. With chiffre2d = 5 and
				' chiffre1g = 2 the row reads "5 - 2"; with chiffre2d = 1 it reads "2 - 1". Equal
				' values take the Else branch, which gives the same text either way.
				If chiffre2d > chiffre1g Then
					calculs.chiffre1.Text = chiffre2d
					calculs.chiffre2.Text = chiffre1g
				Else
					calculs.chiffre1.Text = chiffre1g
					calculs.chiffre2.Text = chiffre2d
				End If
				calculs.signe1.Text = "-"
			ElseIf operation = 3 Then
				Randomize()
				' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is always 1 or 2. For
				' multiplication this sets the operand order at random.
				mul = CInt(Int((2 * Rnd()) + 1))
				If mul = 1 Then
					calculs.chiffre1.Text = chiffre2d
					calculs.chiffre2.Text = chiffre1g
				Else
					calculs.chiffre1.Text = chiffre1g
					calculs.chiffre2.Text = chiffre2d
				End If
				calculs.signe1.Text = "x"
			ElseIf operation = 4 Then
				If chiffre2d > chiffre1g Then
					calculs.chiffre1.Text = chiffre2d
					calculs.chiffre2.Text = chiffre1g
				Else
					calculs.chiffre1.Text = chiffre1g
					calculs.chiffre2.Text = chiffre2d
				End If
				calculs.signe1.Text = ":"
			End If
			' The second row pairs the right-hand neighbour's number chiffre3g with this control's
			' chiffre1d. It is filled only when that neighbour was accepted.
			If trd1 = 1 Then
				If operation = 1 Then
					calculs.chiffre3.Text = chiffre3g
					calculs.chiffre4.Text = chiffre1d
					calculs.signe2.Text = "+"
				ElseIf operation = 2 Then
					If chiffre3g > chiffre1d Then
						calculs.chiffre3.Text = chiffre3g
						calculs.chiffre4.Text = chiffre1d
					Else
						calculs.chiffre3.Text = chiffre1d
						calculs.chiffre4.Text = chiffre3g
					End If
					calculs.signe2.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = CInt(Int((2 * Rnd()) + 1))
					If mul = 1 Then
						calculs.chiffre3.Text = chiffre3g
						calculs.chiffre4.Text = chiffre1d
					Else
						calculs.chiffre3.Text = chiffre1d
						calculs.chiffre4.Text = chiffre3g
					End If
					calculs.signe2.Text = "x"
				ElseIf operation = 4 Then
					If chiffre3g > chiffre1d Then
						calculs.chiffre3.Text = chiffre3g
						calculs.chiffre4.Text = chiffre1d
					Else
						calculs.chiffre3.Text = chiffre1d
						calculs.chiffre4.Text = chiffre3g
					End If
					calculs.signe2.Text = ":"
				End If
			End If
			' The third row pairs the lower neighbour's chiffre4h with chiffre1b, built in the
			' same way as the rows above.
			If trh1 = 1 Then
				If operation = 1 Then
					calculs.chiffre5.Text = chiffre4h
					calculs.chiffre6.Text = chiffre1b
					calculs.signe3.Text = "+"
				ElseIf operation = 2 Then
					If chiffre4h > chiffre1b Then
						calculs.chiffre5.Text = chiffre4h
						calculs.chiffre6.Text = chiffre1b
					Else
						calculs.chiffre5.Text = chiffre1b
						calculs.chiffre6.Text = chiffre4h
					End If
					calculs.signe3.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = CInt(Int((2 * Rnd()) + 1))
					If mul = 1 Then
						calculs.chiffre5.Text = chiffre4h
						calculs.chiffre6.Text = chiffre1b
					Else
						calculs.chiffre5.Text = chiffre1b
						calculs.chiffre6.Text = chiffre4h
					End If
					calculs.signe3.Text = "x"
				ElseIf operation = 4 Then
					If chiffre4h > chiffre1b Then
						calculs.chiffre5.Text = chiffre4h
						calculs.chiffre6.Text = chiffre1b
					Else
						calculs.chiffre5.Text = chiffre1b
						calculs.chiffre6.Text = chiffre4h
					End If
					calculs.signe3.Text = ":"
				End If
			End If
			' A row with no matching neighbour shows "/" in its operands and result, and its
			' result box is disabled. So the form always shows a full layout.
			If trd1 = 0 Then
				calculs.chiffre3.Text = "/"
				calculs.chiffre4.Text = "/"
				calculs.resultat2.Text = "/"
				calculs.resultat2.Enabled = False
			End If
			If trh1 = 0 Then
				calculs.chiffre5.Text = "/"
				calculs.chiffre6.Text = "/"
				calculs.resultat3.Text = "/"
				calculs.resultat3.Enabled = False
			End If
			' The total is disabled only when both optional rows are missing, leaving only the
			' first row to answer.
			If trd1 = 0 And trh1 = 0 Then
				calculs.total.Text = "/"
				calculs.total.Enabled = False
			End If
			' When chiffremultiple is 1, each filled operand gets the prefix nombrechiffre
			' followed by " x". The optional rows get it only when their neighbour exists.
			If chiffremultiple = 1 Then
				calculs.m1.Text = nombrechiffre & " x"
				calculs.m2.Text = nombrechiffre & " x"
				If trd1 = 1 Then
					calculs.m3.Text = nombrechiffre & " x"
					calculs.m4.Text = nombrechiffre & " x"
				End If
				If trh1 = 1 Then
					calculs.m5.Text = nombrechiffre & " x"
					calculs.m6.Text = nombrechiffre & " x"
				End If
			End If
		End If
		
		
		
		
		' The left-of-anchor case is tried only when the right-of-anchor case did not snap. Here
		' triangle46_1 must lie within 10 pixels of the spot 30 pixels left of the anchor, and the
		' anchor's "g" side is read.
		If trg1 = 0 Then
			For a = 1 To 61
				For b = 2 To 6 Step 2
					
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							
							If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
								couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g"
								couleur_triangle()
								
								If (triangle46_1.Top - ctrl.Top <= 10) And (triangle46_1.Top - ctrl.Top >= -10) And (triangle46_1.Left - (ctrl.Left - 30) <= 10) And (triangle46_1.Left - (ctrl.Left - 30) >= -10) Then
									' Only colour codes 2 or 4 on the anchor's "g" side are
									' accepted. This is the same rule the first case applies to a
									' right-hand neighbour.
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & (Mid(triangle, 9, 12)) & "g"
										chiffrage()
										chiffre2g = chiffreg
										triangle46_1.Top = ctrl.Top
										triangle46_1.Left = ctrl.Left - 30
										triangle46_1.Enabled = False
										trg2 = 1
										' gauche is set to 1 only by this branch. It is never
										' cleared in this handler.
										gauche = 1
									Else
										triangle46_1.Top = triangle46_2.Top
										triangle46_1.Left = triangle46_2.Left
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
									couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
									couleur_triangle()
									' The extra side neighbour is now exactly 30 pixels to the
									' left. Its "d" side is read and stored in chiffre3d.
									If (triangle46_1.Left - 30 = ctrl2.Left) And (triangle46_1.Top = ctrl2.Top) Then
										If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle46_1.Top = triangle46_2.Top
											triangle46_1.Left = triangle46_2.Left
											triangle46_1.Enabled = True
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
									couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
									couleur_triangle()
									If (triangle46_1.Top + 53 = ctrl3.Top) And (triangle46_1.Left = ctrl3.Left) Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"
											chiffrage()
											chiffre4h = chiffreh
											trh2 = 1
										Else
											triangle46_1.Top = triangle46_2.Top
											triangle46_1.Left = triangle46_2.Left
											triangle46_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			
			
			
			
			
			' This is the same exact-overlap rejection as in the first case. It runs after the
			' neighbour checks and before any form is opened.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle46_1.Top = ctrl4.Top And triangle46_1.Left = ctrl4.Left And ctrl4.Name <> "triangle46_1" Then
									triangle46_1.Enabled = True
									triangle46_1.Top = triangle46_2.Top
									triangle46_1.Left = triangle46_2.Left
									triangle46_1.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			' In this case the first row pairs chiffre2g with chiffre1d, and the second row pairs
			' chiffre3d with chiffre1g. These are the mirror images of the first case.
			If trg2 = 1 Then
				Dim calculs As New calculseul
				calculs.Show()
				Timer2.Enabled = True
				valide.Text = "1"
				If operation = 1 Then
					calculs.chiffre1.Text = chiffre2g
					calculs.chiffre2.Text = chiffre1d
					calculs.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2g > chiffre1d Then
						calculs.chiffre1.Text = chiffre2g
						calculs.chiffre2.Text = chiffre1d
					Else
						calculs.chiffre1.Text = chiffre1d
						calculs.chiffre2.Text = chiffre2g
					End If
					calculs.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = CInt(Int((2 * Rnd()) + 1))
					If mul = 1 Then
						calculs.chiffre1.Text = chiffre2g
						calculs.chiffre2.Text = chiffre1d
					Else
						calculs.chiffre1.Text = chiffre1d
						calculs.chiffre2.Text = chiffre2g
					End If
					calculs.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2g > chiffre1d Then
						calculs.chiffre1.Text = chiffre2g
						calculs.chiffre2.Text = chiffre1d
					Else
						calculs.chiffre1.Text = chiffre1d
						calculs.chiffre2.Text = chiffre2g
					End If
					calculs.signe1.Text = ":"
				End If
				If trd2 = 1 Then
					If operation = 1 Then
						calculs.chiffre3.Text = chiffre3d
						calculs.chiffre4.Text = chiffre1g
						calculs.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							calculs.chiffre3.Text = chiffre3d
							calculs.chiffre4.Text = chiffre1g
						Else
							calculs.chiffre3.Text = chiffre1g
							calculs.chiffre4.Text = chiffre3d
						End If
						calculs.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = CInt(Int((2 * Rnd()) + 1))
						If mul = 1 Then
							calculs.chiffre3.Text = chiffre3d
							calculs.chiffre4.Text = chiffre1g
						Else
							calculs.chiffre3.Text = chiffre1g
							calculs.chiffre4.Text = chiffre3d
						End If
						calculs.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							calculs.chiffre3.Text = chiffre3d
							calculs.chiffre4.Text = chiffre1g
						Else
							calculs.chiffre3.Text = chiffre1g
							calculs.chiffre4.Text = chiffre3d
						End If
						calculs.signe2.Text = ":"
					End If
				End If
				If trh2 = 1 Then
					If operation = 1 Then
						calculs.chiffre5.Text = chiffre4h
						calculs.chiffre6.Text = chiffre1b
						calculs.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4h > chiffre1b Then
							calculs.chiffre5.Text = chiffre4h
							calculs.chiffre6.Text = chiffre1b
						Else
							calculs.chiffre5.Text = chiffre1b
							calculs.chiffre6.Text = chiffre4h
						End If
						calculs.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = CInt(Int((2 * Rnd()) + 1))
						If mul = 1 Then
							calculs.chiffre5.Text = chiffre4h
							calculs.chiffre6.Text = chiffre1b
						Else
							calculs.chiffre5.Text = chiffre1b
							calculs.chiffre6.Text = chiffre4h
						End If
						calculs.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4h > chiffre1b Then
							calculs.chiffre5.Text = chiffre4h
							calculs.chiffre6.Text = chiffre1b
						Else
							calculs.chiffre5.Text = chiffre1b
							calculs.chiffre6.Text = chiffre4h
						End If
						calculs.signe3.Text = ":"
					End If
				End If
				If trd2 = 0 Then
					calculs.chiffre3.Text = "/"
					calculs.chiffre4.Text = "/"
					calculs.resultat2.Text = "/"
					calculs.resultat2.Enabled = False
				End If
				If trh2 = 0 Then
					calculs.chiffre5.Text = "/"
					calculs.chiffre6.Text = "/"
					calculs.resultat3.Text = "/"
					calculs.resultat3.Enabled = False
				End If
				If trd2 = 0 And trh2 = 0 Then
					calculs.total.Text = "/"
					calculs.total.Enabled = False
				End If
				If chiffremultiple = 1 Then
					calculs.m1.Text = nombrechiffre & " x"
					calculs.m2.Text = nombrechiffre & " x"
					If trd2 = 1 Then
						calculs.m3.Text = nombrechiffre & " x"
						calculs.m4.Text = nombrechiffre & " x"
					End If
					If trh2 = 1 Then
						calculs.m5.Text = nombrechiffre & " x"
						calculs.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		
		
		
		
		
		' The above-anchor case runs only if neither side case snapped. The anchor's "h" side is
		' read, and triangle46_1 must sit within 10 pixels of 53 pixels above it.
		If trg1 = 0 And trg2 = 0 Then
			For a = 1 To 61
				For b = 2 To 6 Step 2
					
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
								couleur1 = "coul" & (Mid(triangle, 9, 12)) & "h"
								couleur_triangle()
								' The test computes triangle46_1.Top - ctrl.Top + 53, which is
								' zero when triangle46_1 is exactly 53 higher. Example: anchor Top
								' 300 and drop at Top 250 gives 3, so the control snaps to Top
								' 247.
								If (triangle46_1.Top - ctrl.Top + 53 <= 10) And (triangle46_1.Top - ctrl.Top + 53 >= -10) And (triangle46_1.Left - ctrl.Left <= 10) And (triangle46_1.Left - ctrl.Left >= -10) Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & (Mid(triangle, 9, 12)) & "h"
										chiffrage()
										chiffre2h = chiffreh
										triangle46_1.Top = ctrl.Top - 53
										triangle46_1.Left = ctrl.Left
										triangle46_1.Enabled = False
										trg3 = 1
									Else
										triangle46_1.Top = triangle46_2.Top
										triangle46_1.Left = triangle46_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			
			
			' After an above-anchor snap, side neighbours are searched left at -30 on their "d"
			' side and right at +30 on their "g" side. Either one sets trd3.
			If trg3 = 1 Then
				For c = 1 To 61
					For d = 2 To 6 Step 2
						
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
									couleur_triangle()
									If (triangle46_1.Left - 30 = ctrl2.Left) And (triangle46_1.Top = ctrl2.Top) Then
										If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle46_1.Top = triangle46_2.Top
											triangle46_1.Left = triangle46_2.Left
											triangle46_1.Enabled = True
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
									couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g"
									couleur_triangle()
									If (triangle46_1.Left + 30 = ctrl3.Left) And (triangle46_1.Top = ctrl3.Top) Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
											chiffrage()
											chiffre3g = chiffreg
											trd3 = 1
										Else
											triangle46_1.Top = triangle46_2.Top
											triangle46_1.Left = triangle46_2.Left
											triangle46_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			
			
			' The overlap rejection runs again for this case. A drop that matched no anchor still
			' gets here, so an exact overlap triggers the same undo.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle46_1.Top = ctrl4.Top And triangle46_1.Left = ctrl4.Left And ctrl4.Name <> "triangle46_1" Then
									triangle46_1.Enabled = True
									triangle46_1.Top = triangle46_2.Top
									triangle46_1.Left = triangle46_2.Left
									triangle46_1.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			' The first row here pairs chiffre2h with chiffre1b. The second row uses chiffre3d
			' with chiffre1g when trd3 is set.
			If trg3 = 1 Then
				Dim calculs As New calculseul
				
				calculs.Show()
				Timer2.Enabled = True
				valide.Text = "1"
				If operation = 1 Then
					calculs.chiffre1.Text = chiffre2h
					calculs.chiffre2.Text = chiffre1b
					calculs.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2h > chiffre1b Then
						calculs.chiffre1.Text = chiffre2h
						calculs.chiffre2.Text = chiffre1b
					Else
						calculs.chiffre1.Text = chiffre1b
						calculs.chiffre2.Text = chiffre2h
					End If
					calculs.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = CInt(Int((2 * Rnd()) + 1))
					If mul = 1 Then
						calculs.chiffre1.Text = chiffre2h
						calculs.chiffre2.Text = chiffre1b
					Else
						calculs.chiffre1.Text = chiffre1b
						calculs.chiffre2.Text = chiffre2h
					End If
					calculs.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2h > chiffre1b Then
						calculs.chiffre1.Text = chiffre2h
						calculs.chiffre2.Text = chiffre1b
					Else
						calculs.chiffre1.Text = chiffre1b
						calculs.chiffre2.Text = chiffre2h
					End If
					calculs.signe1.Text = ":"
				End If
				If trd3 = 1 Then
					If operation = 1 Then
						calculs.chiffre3.Text = chiffre3d
						calculs.chiffre4.Text = chiffre1g
						calculs.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							calculs.chiffre3.Text = chiffre3d
							calculs.chiffre4.Text = chiffre1g
						Else
							calculs.chiffre3.Text = chiffre1g
							calculs.chiffre4.Text = chiffre3d
						End If
						calculs.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = CInt(Int((2 * Rnd()) + 1))
						If mul = 1 Then
							calculs.chiffre3.Text = chiffre3d
							calculs.chiffre4.Text = chiffre1g
						Else
							calculs.chiffre3.Text = chiffre1g
							calculs.chiffre4.Text = chiffre3d
						End If
						calculs.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							calculs.chiffre3.Text = chiffre3d
							calculs.chiffre4.Text = chiffre1g
						Else
							calculs.chiffre3.Text = chiffre1g
							calculs.chiffre4.Text = chiffre3d
						End If
						calculs.signe2.Text = ":"
					End If
				End If
				If trh3 = 1 Then
					If operation = 1 Then
						calculs.chiffre5.Text = chiffre4h
						calculs.chiffre6.Text = chiffre1b
						calculs.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4h > chiffre1b Then
							calculs.chiffre5.Text = chiffre4h
							calculs.chiffre6.Text = chiffre1b
						Else
							calculs.chiffre5.Text = chiffre1b
							calculs.chiffre6.Text = chiffre4h
						End If
						calculs.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = CInt(Int((2 * Rnd()) + 1))
						If mul = 1 Then
							calculs.chiffre5.Text = chiffre4h
							calculs.chiffre6.Text = chiffre1b
						Else
							calculs.chiffre5.Text = chiffre1b
							calculs.chiffre6.Text = chiffre4h
						End If
						calculs.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4h > chiffre1b Then
							calculs.chiffre5.Text = chiffre4h
							calculs.chiffre6.Text = chiffre1b
						Else
							calculs.chiffre5.Text = chiffre1b
							calculs.chiffre6.Text = chiffre4h
						End If
						calculs.signe3.Text = ":"
					End If
				End If
				If trd3 = 0 Then
					calculs.chiffre3.Text = "/"
					calculs.chiffre4.Text = "/"
					calculs.resultat2.Text = "/"
					calculs.resultat2.Enabled = False
				End If
				If trh3 = 0 Then
					calculs.chiffre5.Text = "/"
					calculs.chiffre6.Text = "/"
					calculs.resultat3.Text = "/"
					calculs.resultat3.Enabled = False
				End If
				If trd3 = 0 And trh3 = 0 Then
					calculs.total.Text = "/"
					calculs.total.Enabled = False
				End If
				If chiffremultiple = 1 Then
					calculs.m1.Text = nombrechiffre & " x"
					calculs.m2.Text = nombrechiffre & " x"
					If trd3 = 1 Then
						calculs.m3.Text = nombrechiffre & " x"
						calculs.m4.Text = nombrechiffre & " x"
					End If
					If trh3 = 1 Then
						calculs.m5.Text = nombrechiffre & " x"
						calculs.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		
		' The counter goes up once per successful placement, whichever case snapped. The reject
		' paths exit earlier, so they never reach this.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
		
		' A drop that matched no anchor in any of the three cases is sent back to triangle46_2's
		' position.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle46_1.Top = triangle46_2.Top
			triangle46_1.Left = triangle46_2.Left
		End If
	End Sub
End Class
