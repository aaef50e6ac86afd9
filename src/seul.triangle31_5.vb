' Handles releasing the mouse over the piece triangle31_5 on Panel1. The piece tries to snap next
' to a piece already placed. It checks that the touching sides carry accepted colour codes, then
' opens a calculseul window with one arithmetic line per touching side. Three placements are tried
' in a fixed order: to the right of an anchor, to the left of one, then on top of one, and each
' later case runs only when no earlier trg flag was set. Each case finds its anchor within 10
' pixels and snaps onto it, looks for neighbours at exact offsets, and then rejects overlap with
' an odd-numbered placed piece. Values of other pieces come through the fields couleur1 and
' chiffre, which are set before couleur_triangle and chiffrage are called; couleur, chiffred,
' chiffreg and chiffreh are read afterwards.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class seul
	Inherits System.Windows.Forms.Form
	
	Private Sub triangle31_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_5.MouseUpEvent
		' calcul, calcul2 and calcul3 belong to the three placement cases. The cases exclude one
		' another, so at most one calculseul window is created per release.
		Dim calcul, calcul2, calcul3 As calculseul
		
		'Si le triangle est placé
		
		If e.button = 2 Then
			
			' Right button swaps this piece for triangle31_6 and brings it to the front. The rest of
			' the handler does not run for triangle31_5.
			triangle31_5.Visible = False
			triangle31_6.Visible = True
			triangle31_6.BringToFront()
			Exit Sub
			
		End If
		
		If e.button = 1 Then
			
			' Only a left release clears _mouseDown. A button code other than 1 or 2 still goes on
			' to the placement checks with _mouseDown unchanged.
			_mouseDown = False
			
		End If
		
		' For each case, these nine flags record whether an anchor (trg), a side neighbour (trd)
		' and a lower neighbour (trh) were matched. They are not local variables, so they are
		' reset here; otherwise values from the previous release would steer the decisions below.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		
		trg2 = 0
		trd2 = 0
		trh2 = 0
		
		trg3 = 0
		trd3 = 0
		trh3 = 0
		
		' These are the piece's own values for its left, right and lower edges. Each calculation
		' line pairs one of them with the value read from the touching side of another piece.
		chiffre1g = 2
		chiffre1d = 8
		chiffre1b = 2
		
		'Si le triangle prend bien place sur le triangle du dessus
		
		
		For a = 1 To 6 * 10 + 1
			' Builds every name from triangle1_2 to triangle61_6 whose second number is even,
			' which gives 61 × 3 = 183 names. For each name, all of Panel1's controls are scanned
			' for a matching Name.
			For b = 2 To 6 Step 2
				
				triangle = "triangle" & CStr(a) & "_" & CStr(b)
				
				For Each ctrl In Panel1.Controls
					
					If ctrl.Name = triangle Then
						
						' Only placed pieces (Enabled = False) whose Top lies above socle1.Top
						' minus one piece height can serve as anchors. The neighbour scans further
						' down do not apply this height limit.
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
							
							
							' Mid from position 9 skips the eight letters of "triangle", so
							' triangle12_4 gives "coul12_4d". A length of 12 is longer than any
							' such suffix, so Mid returns the rest of the name. couleur1 has to be
							' set before couleur_triangle is called, because couleur is tested
							' right after.
							couleur1 = "coul" & VB.Mid(triangle, 9, 12) & "d"
							
							couleur_triangle()
							
							' Snap window: the piece's Top must be within 10 pixels of the
							' anchor's Top, and its Left within 10 pixels of anchor.Left + 30.
							' Example: an anchor at Left 100, Top 40 accepts Left 120..140 and Top
							' 30..50.
							If triangle31_5.Top - ctrl.Top <= 10 And triangle31_5.Top - ctrl.Top >= -10 And triangle31_5.Left - (ctrl.Left + 30) <= 10 And triangle31_5.Left - (ctrl.Left + 30) >= -10 Then
								
								' Only codes 3 or 4 on the anchor's right side ("d" key) are
								' accepted; any other code rejects the drop.
								If couleur = 3 Or couleur = 4 Then
									
									' chiffre gets the same key as couleur1 before chiffrage runs,
									' and chiffred is read only after that call. chiffre2d keeps
									' the anchor's value for the first calculation line.
									chiffre = "coul" & VB.Mid(triangle, 9, 12) & "d"
									
									chiffrage()
									
									chiffre2d = chiffred
									
									' Moving to the exact offset lets the neighbour scans use
									' strict equality instead of a tolerance. Disabling the piece
									' marks it as placed, the same test the anchor search uses.
									triangle31_5.Top = ctrl.Top
									triangle31_5.Left = ctrl.Left + 30
									triangle31_5.Enabled = False
									trg1 = 1
									
								Else
									
									' A colour mismatch sends the piece to triangle31_2's position
									' and leaves. No window opens and the counter does not change.
									triangle31_5.Top = triangle31_2.Top
									triangle31_5.Left = triangle31_2.Left
									Exit Sub
									
								End If
								
							End If
							
						End If
						
					End If
					
					
				Next
				
			Next
		Next
		
		If trg1 = 1 Then
			
			' With the anchor on the left, this looks for a placed even piece exactly 30 pixels
			' further right at the same Top. Its left side ("g" key) must carry code 1 or 4.
			For c = 1 To 6 * 10 + 1
				For d = 2 To 6 Step 2
					
					triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
					
					For Each ctrl2 In Panel1.Controls
						
						If ctrl2.Name = triangle2 Then
							
							
							If ctrl2.Enabled = False Then
								
								couleur1 = "coul" & VB.Mid(triangle2, 9, 12) & "g"
								
								couleur_triangle()
								
								If triangle31_5.Left + 30 = ctrl2.Left And triangle31_5.Top = ctrl2.Top Then
									
									If couleur = 1 Or couleur = 4 Then
										
										chiffre = "coul" & VB.Mid(triangle2, 9, 12) & "g"
										chiffrage()
										
										' chiffre3g keeps the right neighbour's value for the
										' second calculation line, where it is paired with
										' chiffre1d.
										chiffre3g = chiffreg
										trd1 = 1
										
									Else
										
										' By this point the anchor match has disabled the piece,
										' so a rejection here re-enables it as well as moving it
										' back.
										triangle31_5.Top = triangle31_2.Top
										triangle31_5.Left = triangle31_2.Left
										triangle31_5.Enabled = True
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
			
			For f = 1 To 6 * 10 + 1
				For g = 2 To 6 Step 2
					
					triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
					
					For Each ctrl3 In Panel1.Controls
						
						If ctrl3.Name = triangle3 Then
							
							If ctrl3.Enabled = False Then
								
								couleur1 = "coul" & VB.Mid(triangle3, 9, 12) & "h"
								
								couleur_triangle()
								
								' A placed even piece exactly 53 pixels lower at the same Left
								' touches this piece's lower edge. Its "h" side must carry code 2
								' or 4, and its value goes to chiffre4h.
								If triangle31_5.Top + 53 = ctrl3.Top And triangle31_5.Left = ctrl3.Left Then
									
									
									If couleur = 2 Or couleur = 4 Then
										
										chiffre = "coul" & VB.Mid(triangle3, 9, 12) & "h"
										chiffrage()
										
										chiffre4h = chiffreh
										trh1 = 1
										
									Else
										
										triangle31_5.Top = triangle31_2.Top
										triangle31_5.Left = triangle31_2.Left
										triangle31_5.Enabled = True
										Exit Sub
										
									End If
									
								End If
								
							End If
							
						End If
						
					Next
					
				Next
			Next
			
		End If
		
		'si triangle sur la hauteur
		
		For h = 1 To 6 * 10 + 1
			' Overlap test: the odd second numbers 1, 3 and 5 name pieces of this piece's own
			' kind. A placed one at exactly the same Top and Left rejects the drop. The name check
			' is needed because triangle31_5 is itself disabled after a snap and would otherwise
			' match itself. This test runs whether or not an anchor was found.
			For i = 1 To 6 - 1 Step 2
				
				triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
				
				For Each ctrl4 In Panel1.Controls
					
					If ctrl4.Name = triangle4 Then
						
						
						If ctrl4.Enabled = False Then
							
							
							If triangle31_5.Top = ctrl4.Top And triangle31_5.Left = ctrl4.Left And ctrl4.Name <> "triangle31_5" Then
								
								triangle31_5.Enabled = True
								triangle31_5.Top = triangle31_2.Top
								triangle31_5.Left = triangle31_2.Left
								triangle31_5.Enabled = True
								Exit Sub
								
							End If
							
						End If
						
					End If
					
				Next
			Next
		Next
		
		If trg1 = 1 Then
			
			' The window is created only after every rejection test has passed, so a rejected drop
			' never shows one. Each opening also starts Timer2 and sets valide.Text to "1".
			calcul = New calculseul
			
			calcul.Show()
			Timer2.Enabled = True
			valide.Text = "1"
			
			' operation chooses the sign: 1 adds, 2 subtracts with the larger value first, 3
			' multiplies in random order, and 4 divides with the larger value first. Example: with
			' operation 2, chiffre2d = 5 and chiffre1g = 2 give 5 - 2. With equal values, the Else
			' branch puts chiffre1g first, which shows the same numbers.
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
				' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
				' or 2. That choice decides which factor is shown first. Randomize reseeds from
				' the system timer before each draw.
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
			
			' The second line pairs the right neighbour's value chiffre3g with this piece's right
			' value chiffre1d, using the same four-way sign rule.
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
			
			' The third line pairs the lower neighbour's value chiffre4h with this piece's lower
			' value chiffre1b.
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
			
			' When no side neighbour matched, its line is filled with "/" and the result box is
			' disabled, so nothing can be typed there.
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
			
			' total stays enabled whenever at least one extra line exists; it is disabled only
			' when both are missing.
			If trd1 = 0 And trh1 = 0 Then
				
				calcul.total.Text = "/"
				calcul.total.Enabled = False
				
			End If
			
			' When chiffremultiple is 1, each operand label of a line that exists gets
			' nombrechiffre followed by " x". Labels of missing lines keep their text.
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
		
		' Second case, tried only when no right-side snap happened: the piece snaps to the left of
		' an anchor. The anchor's left side ("g" key) must carry code 1 or 4.
		If trg1 = 0 Then
			
			'Pour le triangle à gauche
			
			For a = 1 To 6 * 10 + 1
				For b = 2 To 6 Step 2
					
					triangle = "triangle" & CStr(a) & "_" & CStr(b)
					
					For Each ctrl In Panel1.Controls
						
						If ctrl.Name = triangle Then
							
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								
								
								couleur1 = "coul" & VB.Mid(triangle, 9, 12) & "g"
								
								couleur_triangle()
								
								' Example: an anchor at Left 100, Top 40 accepts Left 60..80 and
								' Top 30..50, and the piece is then set to Left 70, Top 40.
								If triangle31_5.Top - ctrl.Top <= 10 And triangle31_5.Top - ctrl.Top >= -10 And triangle31_5.Left - (ctrl.Left - 30) <= 10 And triangle31_5.Left - (ctrl.Left - 30) >= -10 Then
									
									If couleur = 1 Or couleur = 4 Then
										
										chiffre = "coul" & VB.Mid(triangle, 9, 12) & "g"
										
										chiffrage()
										
										' chiffre2g keeps the anchor's left-side value, which the
										' first line later pairs with this piece's right value
										' chiffre1d.
										chiffre2g = chiffreg
										
										triangle31_5.Top = ctrl.Top
										triangle31_5.Left = ctrl.Left - 30
										triangle31_5.Enabled = False
										trg2 = 1
										gauche = 1
										
									Else
										
										triangle31_5.Top = triangle31_2.Top
										triangle31_5.Left = triangle31_2.Left
										Exit Sub
										
									End If
									
								End If
								
								
							End If
							
						End If
						
						
					Next
					
				Next
			Next
			
			If trg2 = 1 Then
				
				For c = 1 To 6 * 10 + 1
					For d = 2 To 6 Step 2
						
						triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
						
						For Each ctrl2 In Panel1.Controls
							
							If ctrl2.Name = triangle2 Then
								
								
								If ctrl2.Enabled = False Then
									
									couleur1 = "coul" & VB.Mid(triangle2, 9, 12) & "d"
									
									couleur_triangle()
									
									' The anchor is now on the right, so the side neighbour sought
									' is exactly 30 pixels to the left. Its right side must carry
									' code 3 or 4, and its value goes to chiffre3d.
									If triangle31_5.Left - 30 = ctrl2.Left And triangle31_5.Top = ctrl2.Top Then
										
										If couleur = 3 Or couleur = 4 Then
											
											chiffre = "coul" & VB.Mid(triangle2, 9, 12) & "d"
											chiffrage()
											
											chiffre3d = chiffred
											trd2 = 1
											
										Else
											
											triangle31_5.Top = triangle31_2.Top
											triangle31_5.Left = triangle31_2.Left
											triangle31_5.Enabled = True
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
				
				For f = 1 To 6 * 10 + 1
					For g = 2 To 6 Step 2
						
						triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
						
						For Each ctrl3 In Panel1.Controls
							
							If ctrl3.Name = triangle3 Then
								
								If ctrl3.Enabled = False Then
									
									couleur1 = "coul" & VB.Mid(triangle3, 9, 12) & "h"
									
									couleur_triangle()
									
									' The lower neighbour is checked exactly as in the first case,
									' and it writes the same chiffre4h field.
									If triangle31_5.Top + 53 = ctrl3.Top And triangle31_5.Left = ctrl3.Left Then
										
										
										If couleur = 2 Or couleur = 4 Then
											
											chiffre = "coul" & VB.Mid(triangle3, 9, 12) & "h"
											chiffrage()
											
											chiffre4h = chiffreh
											trh2 = 1
											
										Else
											
											triangle31_5.Top = triangle31_2.Top
											triangle31_5.Left = triangle31_2.Left
											triangle31_5.Enabled = True
											Exit Sub
											
										End If
										
									End If
									
								End If
								
							End If
							
						Next
						
					Next
				Next
				
			End If
			
			'si triangle sur la hauteur
			
			For h = 1 To 6 * 10 + 1
				' This is the same overlap rejection as in the first case, again excluding the
				' piece itself by name.
				For i = 1 To 6 - 1 Step 2
					
					triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
					
					For Each ctrl4 In Panel1.Controls
						
						If ctrl4.Name = triangle4 Then
							
							
							If ctrl4.Enabled = False Then
								
								
								If triangle31_5.Top = ctrl4.Top And triangle31_5.Left = ctrl4.Left And ctrl4.Name <> "triangle31_5" Then
									
									triangle31_5.Enabled = True
									
									triangle31_5.Top = triangle31_2.Top
									triangle31_5.Left = triangle31_2.Left
									triangle31_5.Enabled = True
									Exit Sub
									
								End If
								
							End If
							
						End If
						
					Next
				Next
			Next
			
			If trg2 = 1 Then
				
				' calcul2 follows the first window with the sides swapped: chiffre2g against
				' chiffre1d on the first line, and chiffre3d against chiffre1g on the second.
				calcul2 = New calculseul
				
				calcul2.Show()
				Timer2.Enabled = True
				valide.Text = "1"
				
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
					mul = Int((2 * Rnd()) + 1)
					
					If mul = 1 Then
						
						calcul2.chiffre1.Text = chiffre2g
						calcul2.chiffre2.Text = chiffre1d
						
					Else
						
						calcul2.chiffre1.Text = chiffre1d
						calcul2.chiffre2.Text = chiffre2g
						
					End If
					
					calcul2.signe1.Text = "x"
					
				ElseIf operation = 4 Then
					
					' Example: with operation 4, chiffre2g = 3 against chiffre1d = 8 shows 8 : 3,
					' the larger value first.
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
						mul = Int((2 * Rnd()) + 1)
						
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
						
						calcul2.chiffre5.Text = chiffre4h
						calcul2.chiffre6.Text = chiffre1b
						
						calcul2.signe3.Text = "+"
						
					ElseIf operation = 2 Then
						
						If chiffre4h > chiffre1b Then
							
							calcul2.chiffre5.Text = chiffre4h
							calcul2.chiffre6.Text = chiffre1b
							
						Else
							
							calcul2.chiffre5.Text = chiffre1b
							calcul2.chiffre6.Text = chiffre4h
							
						End If
						
						calcul2.signe3.Text = "-"
						
					ElseIf operation = 3 Then
						
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						
						If mul = 1 Then
							
							calcul2.chiffre5.Text = chiffre4h
							calcul2.chiffre6.Text = chiffre1b
							
						Else
							
							calcul2.chiffre5.Text = chiffre1b
							calcul2.chiffre6.Text = chiffre4h
							
						End If
						
						calcul2.signe3.Text = "x"
						
					ElseIf operation = 4 Then
						
						If chiffre4h > chiffre1b Then
							
							calcul2.chiffre5.Text = chiffre4h
							calcul2.chiffre6.Text = chiffre1b
							
						Else
							
							calcul2.chiffre5.Text = chiffre1b
							calcul2.chiffre6.Text = chiffre4h
							
						End If
						
						
						calcul2.signe3.Text = ":"
						
					End If
					
					
				End If
				
				' Missing second or third lines get "/" and a disabled result box, as in the first
				' window.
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
		
		' Third case, only when neither side snap happened: the piece snaps on top of an anchor.
		' The test uses Top - anchor.Top + 53, so the piece must be within 10 pixels of a spot 53
		' above the anchor. Example: an anchor at Top 200 accepts Top 137..157, and the piece
		' snaps to 147.
		If trg1 = 0 And trg2 = 0 Then
			
			For a = 1 To 6 * 10 + 1
				For b = 2 To 6 Step 2
					
					triangle = "triangle" & CStr(a) & "_" & CStr(b)
					
					For Each ctrl In Panel1.Controls
						
						If ctrl.Name = triangle Then
							
							
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								
								
								couleur1 = "coul" & VB.Mid(triangle, 9, 12) & "h"
								
								couleur_triangle()
								
								If triangle31_5.Top - ctrl.Top + 53 <= 10 And triangle31_5.Top - ctrl.Top + 53 >= -10 And triangle31_5.Left - ctrl.Left <= 10 And triangle31_5.Left - ctrl.Left >= -10 Then
									
									' The anchor's upper side ("h" key) must carry code 2 or 4.
									' Its value goes to chiffre2h, which is paired with this
									' piece's lower value chiffre1b.
									If couleur = 2 Or couleur = 4 Then
										
										chiffre = "coul" & VB.Mid(triangle, 9, 12) & "h"
										chiffrage()
										
										chiffre2h = chiffreh
										
										triangle31_5.Top = ctrl.Top - 53
										triangle31_5.Left = ctrl.Left
										triangle31_5.Enabled = False
										trg3 = 1
										
									Else
										
										triangle31_5.Top = triangle31_2.Top
										triangle31_5.Left = triangle31_2.Left
										Exit Sub
										
									End If
									
								End If
								
							End If
							
						End If
						
					Next
					
				Next
			Next
			
			If trg3 = 1 Then
				
				' The raised piece looks for side neighbours in both directions. This first scan
				' takes one exactly 30 pixels to the left through its "d" side, with codes 3 or 4,
				' and puts its value in chiffre3d.
				For c = 1 To 6 * 10 + 1
					For d = 2 To 6 Step 2
						
						triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
						
						For Each ctrl2 In Panel1.Controls
							
							If ctrl2.Name = triangle2 Then
								
								
								If ctrl2.Enabled = False Then
									
									couleur1 = "coul" & VB.Mid(triangle2, 9, 12) & "d"
									
									couleur_triangle()
									
									If triangle31_5.Left - 30 = ctrl2.Left And triangle31_5.Top = ctrl2.Top Then
										
										If couleur = 3 Or couleur = 4 Then
											
											chiffre = "coul" & VB.Mid(triangle2, 9, 12) & "d"
											chiffrage()
											
											chiffre3d = chiffred
											trd3 = 1
											
										Else
											
											triangle31_5.Top = triangle31_2.Top
											triangle31_5.Left = triangle31_2.Left
											triangle31_5.Enabled = True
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
				
				' This second scan takes one exactly 30 pixels to the right through its "g" side,
				' with codes 1 or 4, and puts its value in chiffre3g. Either match sets trd3.
				For f = 1 To 6 * 10 + 1
					For g = 2 To 6 Step 2
						
						triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
						
						For Each ctrl3 In Panel1.Controls
							
							If ctrl3.Name = triangle3 Then
								
								
								If ctrl3.Enabled = False Then
									
									couleur1 = "coul" & VB.Mid(triangle3, 9, 12) & "g"
									
									couleur_triangle()
									
									If triangle31_5.Left + 30 = ctrl3.Left And triangle31_5.Top = ctrl3.Top Then
										
										If couleur = 1 Or couleur = 4 Then
											
											chiffre = "coul" & VB.Mid(triangle3, 9, 12) & "g"
											chiffrage()
											
											chiffre3g = chiffreg
											trd3 = 1
											
										Else
											
											triangle31_5.Top = triangle31_2.Top
											triangle31_5.Left = triangle31_2.Left
											triangle31_5.Enabled = True
											Exit Sub
											
										End If
										
									End If
									
								End If
								
							End If
							
						Next
						
					Next
				Next
				
			End If
			
			' The overlap rejection runs here too, after the anchor and side scans and before any
			' window is created.
			For h = 1 To 6 * 10 + 1
				For i = 1 To 6 - 1 Step 2
					
					triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
					
					For Each ctrl4 In Panel1.Controls
						
						If ctrl4.Name = triangle4 Then
							
							
							If ctrl4.Enabled = False Then
								
								
								If triangle31_5.Top = ctrl4.Top And triangle31_5.Left = ctrl4.Left And ctrl4.Name <> "triangle31_5" Then
									
									triangle31_5.Enabled = True
									
									triangle31_5.Top = triangle31_2.Top
									triangle31_5.Left = triangle31_2.Left
									triangle31_5.Enabled = True
									Exit Sub
									
								End If
								
							End If
							
						End If
						
					Next
				Next
			Next
			
			If trg3 = 1 Then
				
				' In calcul3, the first line pairs chiffre2h with chiffre1b, and the second line
				' pairs chiffre3d with chiffre1g.
				calcul3 = New calculseul
				
				calcul3.Show()
				Timer2.Enabled = True
				valide.Text = "1"
				
				If operation = 1 Then
					
					calcul3.chiffre1.Text = chiffre2h
					calcul3.chiffre2.Text = chiffre1b
					
					calcul3.signe1.Text = "+"
					
				ElseIf operation = 2 Then
					
					If chiffre2h > chiffre1b Then
						
						calcul3.chiffre1.Text = chiffre2h
						calcul3.chiffre2.Text = chiffre1b
						
					Else
						
						calcul3.chiffre1.Text = chiffre1b
						calcul3.chiffre2.Text = chiffre2h
						
					End If
					
					calcul3.signe1.Text = "-"
					
				ElseIf operation = 3 Then
					
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					
					If mul = 1 Then
						
						calcul3.chiffre1.Text = chiffre2h
						calcul3.chiffre2.Text = chiffre1b
						
					Else
						
						calcul3.chiffre1.Text = chiffre1b
						calcul3.chiffre2.Text = chiffre2h
						
					End If
					
					calcul3.signe1.Text = "x"
					
				ElseIf operation = 4 Then
					
					If chiffre2h > chiffre1b Then
						
						calcul3.chiffre1.Text = chiffre2h
						calcul3.chiffre2.Text = chiffre1b
						
					Else
						
						calcul3.chiffre1.Text = chiffre1b
						calcul3.chiffre2.Text = chiffre2h
						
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
						mul = Int((2 * Rnd()) + 1)
						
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
						
						calcul3.chiffre5.Text = chiffre4h
						calcul3.chiffre6.Text = chiffre1b
						
						calcul3.signe3.Text = "+"
						
					ElseIf operation = 2 Then
						
						If chiffre4h > chiffre1b Then
							
							calcul3.chiffre5.Text = chiffre4h
							calcul3.chiffre6.Text = chiffre1b
							
						Else
							
							calcul3.chiffre5.Text = chiffre1b
							calcul3.chiffre6.Text = chiffre4h
							
						End If
						
						calcul3.signe3.Text = "-"
						
					ElseIf operation = 3 Then
						
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						
						If mul = 1 Then
							
							calcul3.chiffre5.Text = chiffre4h
							calcul3.chiffre6.Text = chiffre1b
							
						Else
							
							calcul3.chiffre5.Text = chiffre1b
							calcul3.chiffre6.Text = chiffre4h
							
						End If
						
						calcul3.signe3.Text = "x"
						
					ElseIf operation = 4 Then
						
						If chiffre4h > chiffre1b Then
							
							calcul3.chiffre5.Text = chiffre4h
							calcul3.chiffre6.Text = chiffre1b
							
						Else
							
							calcul3.chiffre5.Text = chiffre1b
							calcul3.chiffre6.Text = chiffre4h
							
						End If
						
						
						calcul3.signe3.Text = ":"
						
					End If
					
					
				End If
				
				' The same "/" filling and disabling is applied to lines that have no matching
				' neighbour.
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
		
		' Any successful snap counts as one more placed piece: compteurtriangle goes up by one and
		' is shown in compteur.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			
			compteurtriangle = compteurtriangle + 1
			
			compteur.Text = compteurtriangle
			
		End If
		
		' A release that found no anchor in any case sends the piece back to triangle31_2's
		' position. Rejected drops already did this before they left the handler.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			
			triangle31_5.Top = triangle31_2.Top
			triangle31_5.Left = triangle31_2.Left
			
		End If
		
	End Sub
End Class
