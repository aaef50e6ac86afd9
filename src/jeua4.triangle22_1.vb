' Handles the mouse release on the triangle22_1 piece in Panel1. It tries to snap the piece
' against an already placed piece whose facing edge colour matches, then checks its other two
' edges, and opens a calculseul form with one sum per matched edge. Three placements are tried in
' order: anchor on its left (trg1), anchor on its right (trg2), anchor below it (trg3), each later
' one only when the earlier ones snapped nothing. Pieces are found by building names triangleN_M
' and scanning Panel1.Controls, and a disabled control counts as placed. Edge colours and numbers
' pass through shared fields: couleur1 or chiffre is set before couleur_triangle or chiffrage is
' called, and couleur or chiffred/chiffreg/chiffreh is read after.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Public Class jeua4
	Inherits System.Windows.Forms.Form
		
	
	''' <summary>
	''' Runs on every button release; only buttons 1 and 2 get special handling, and any other
	''' button still goes through all the snapping logic below.
	''' </summary>
	Private Sub triangle22_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_1.MouseUpEvent
		
		' Right button swaps to triangle22_2. The rest of the handler does not run on the now hidden
		' triangle22_1.
		If e.button = 2 Then
			triangle22_1.Visible = False
			triangle22_2.Visible = True
			' BringToFront keeps triangle22_2 drawn above any overlapping controls in Panel1.
			triangle22_2.BringToFront()
			Exit Sub
		End If
		
		' _mouseDown is cleared only for the left button; releasing another button leaves its
		' value unchanged.
		If e.button = 1 Then
			_mouseDown = False
		End If
		
		' All nine match flags are reset on each release. The trg flags record which placement
		' snapped and the trd/trh flags whether the second and third edges matched, so leftover
		' values would fill the form from an earlier drop.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		
		' Numbers on this piece's own left, right and base edges; each neighbour number found
		' below is paired with one of these in the form.
		chiffre1g = 5
		chiffre1d = 2
		chiffre1b = 6
		
		' First placement: look for a placed piece 30 pixels to the left of where this piece
		' should sit. Only even-suffixed names (_2, _4, _6) are tried as neighbours, so each scan
		' covers 183 names, triangle1_2 to triangle61_6.
		For a = 1 To 61
			For b = 2 To 6 Step 2
				
				triangle = "triangle" & CStr(a) & "_" & CStr(b)
				
				
				' Each built name is compared against every control in Panel1, so a scan costs 183
				' names times the number of controls.
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' Besides being placed, the anchor's Top must be above socle1.Top minus
						' one triangle height; pieces lower than that are never anchors.
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'triangle à ne pas tester le chiffre est plutot grand!
							
							' Mid(triangle, 9, 12) takes what follows the eight letters of
							' "triangle", so triangle5_2 gives "5_2" and couleur1 becomes
							' "coul5_2d".
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							' couleur is refreshed for every candidate, but it is read only when
							' the piece is close enough to that candidate.
							Call couleur_triangle()
							' A ±10 pixel window on both axes around the target point (ctrl.Top,
							' ctrl.Left + 30). An anchor at Left 100, Top 200 accepts drops with
							' Left 120–140 and Top 190–210.
							If triangle22_1.Top - ctrl.Top <= 10 And triangle22_1.Top - ctrl.Top >= -10 And triangle22_1.Left - (ctrl.Left + 30) <= 10 And triangle22_1.Left - (ctrl.Left + 30) >= -10 Then 'on a trouvé le triangle
								
								' The 'd' edge accepts colours 2 and 4. Elsewhere 'g' accepts 3 or
								' 4 and 'h' accepts 1 or 4, so 4 fits any edge.
								If couleur = 2 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									Call chiffrage()
									chiffre2d = chiffred
									' Snapping to the exact target is needed because the
									' neighbour, base and overlap tests below compare positions
									' with equality, not with the ±10 window.
									triangle22_1.Top = ctrl.Top
									triangle22_1.Left = ctrl.Left + 30
									' Disabling marks the piece as placed, which is what every
									' scan treats as occupied; the mismatch paths below re-enable
									' it before leaving.
									triangle22_1.Enabled = False
									trg1 = 1
								Else
									' A close anchor with the wrong colour refuses the drop. The
									' piece returns to triangle22_2's spot and the handler stops
									' before the form and the counter.
									triangle22_1.Top = triangle22_2.Top
									triangle22_1.Left = triangle22_2.Left
									Exit Sub
								End If
							End If
						End If
					End If
					
				Next 
			Next 
		Next 
		
		'couleur gauche
		
		If trg1 = 1 Then
			' Second edge: a placed piece exactly 30 pixels to the right on the same Top must show
			' colour 3 or 4 on its 'g' edge. Finding no such piece is allowed and only leaves trd1
			' at 0.
			For c = 1 To 61
				For d = 2 To 6 Step 2
					
					triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
					
					
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								Call couleur_triangle()
								If triangle22_1.Left + 30 = ctrl2.Left And triangle22_1.Top = ctrl2.Top Then
									
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										Call chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										' A wrong colour here undoes the snap. The piece moves
										' back and is re-enabled so the scans no longer count it
										' as placed.
										triangle22_1.Top = triangle22_2.Top
										triangle22_1.Left = triangle22_2.Left
										triangle22_1.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
		End If
		
		'couleur base
		
		If trg1 = 1 Then
			
			' Base edge: a placed piece exactly 53 pixels below at the same Left must show colour
			' 1 or 4 on its 'h' edge, and its number goes to chiffre4h.
			For f = 1 To 61
				For g = 2 To 6 Step 2
					triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
					
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								Call couleur_triangle()
								If triangle22_1.Top + 53 = ctrl3.Top And triangle22_1.Left = ctrl3.Left Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
										Call chiffrage()
										chiffre4h = chiffreh
										trh1 = 1
									Else
										triangle22_1.Top = triangle22_2.Top
										triangle22_1.Left = triangle22_2.Left
										triangle22_1.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			
		End If
		
		' Overlap test over odd-suffixed names: any other placed piece at exactly the same Top and
		' Left refuses the drop. The name check excludes triangle22_1 itself, which is in this
		' range and is disabled once snapped.
		For h = 1 To 61
			For i = 1 To 5 Step 2
				triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							If triangle22_1.Top = ctrl4.Top And triangle22_1.Left = ctrl4.Left And ctrl4.Name <> "triangle22_1" Then
								triangle22_1.Enabled = True
								triangle22_1.Top = triangle22_2.Top
								triangle22_1.Left = triangle22_2.Left
								triangle22_1.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next 
			Next 
		Next 
		
		' One calculseul form opens per successful drop. Row 1 always pairs the anchor's number
		' with this piece's left number, and rows 2 and 3 are filled only when trd1 or trh1 is
		' set.
		If trg1 = 1 Then
			Dim calcul_seul As New calculseul
			calcul_seul.Show()
			
			' operation picks the sign. 1 adds; 2 and 4 show the larger number first (chiffre2d 3
			' with chiffre1g 5 shows "5 - 3"); 3 orders the factors at random.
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
				Randomize()
				' Rnd() is in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2, which decides which factor
				' is shown first.
				mul = CInt(Int((2 * Rnd()) + 1))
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
			
			' Row 2 pairs the right neighbour's 'g' number with this piece's right-edge number
			' chiffre1d, using the same operation rules as row 1.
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
					mul = CInt(Int((2 * Rnd()) + 1))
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
			
			' Row 3 pairs the base neighbour's number with this piece's base number chiffre1b.
			If trh1 = 1 Then
				If operation = 1 Then
					calcul_seul.chiffre5.Text = CStr(chiffre4h)
					calcul_seul.chiffre6.Text = CStr(chiffre1b)
					calcul_seul.signe3.Text = "+"
				ElseIf operation = 2 Then
					If chiffre4h > chiffre1b Then
						calcul_seul.chiffre5.Text = CStr(chiffre4h)
						calcul_seul.chiffre6.Text = CStr(chiffre1b)
					Else
						calcul_seul.chiffre5.Text = CStr(chiffre1b)
						calcul_seul.chiffre6.Text = CStr(chiffre4h)
					End If
					calcul_seul.signe3.Text = "-"
					
				ElseIf operation = 3 Then
					
					Randomize()
					mul = CInt(Int((2 * Rnd()) + 1))
					If mul = 1 Then
						calcul_seul.chiffre5.Text = CStr(chiffre4h)
						calcul_seul.chiffre6.Text = CStr(chiffre1b)
					Else
						calcul_seul.chiffre5.Text = CStr(chiffre1b)
						calcul_seul.chiffre6.Text = CStr(chiffre4h)
					End If
					calcul_seul.signe3.Text = "x"
				ElseIf operation = 4 Then
					If chiffre4h > chiffre1b Then
						calcul_seul.chiffre5.Text = CStr(chiffre4h)
						calcul_seul.chiffre6.Text = CStr(chiffre1b)
					Else
						calcul_seul.chiffre5.Text = CStr(chiffre1b)
						calcul_seul.chiffre6.Text = CStr(chiffre4h)
					End If
					calcul_seul.signe3.Text = ":"
					
				End If
				
			End If
			
			' A row without a matched edge shows "/" and its answer box is disabled. When both
			' extra rows are empty, the total box is disabled as well.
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
			
			' When chiffremultiple is 1, nombrechiffre followed by " x" is written beside each
			' shown operand; labels for unmatched rows keep their previous text.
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
		
		'couleur base gauche
		
		If trg1 = 0 Then
			
			' Second placement, tried only when the first snapped nothing. The anchor's 'g' edge
			' must face this piece, which snaps 30 pixels to the anchor's left.
			For a = 1 To 61
				For b = 2 To 6 Step 2
					
					triangle = "triangle" & CStr(a) & "_" & CStr(b)
					
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'triangle à ne pas tester le chiffre est plutot grand!
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								Call couleur_triangle()
								
								' Same ±10 window, centred on ctrl.Left - 30. An anchor at Left
								' 100 accepts drops with Left 60–80.
								If triangle22_1.Top - ctrl.Top <= 10 And triangle22_1.Top - ctrl.Top >= -10 And triangle22_1.Left - (ctrl.Left - 30) <= 10 And triangle22_1.Left - (ctrl.Left - 30) >= -10 Then
									
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										Call chiffrage()
										chiffre2g = chiffreg
										triangle22_1.Top = ctrl.Top
										triangle22_1.Left = ctrl.Left - 30
										triangle22_1.Enabled = False
										trg2 = 1
										gauche = 1 'pour droite
									Else
										triangle22_1.Top = triangle22_2.Top
										triangle22_1.Left = triangle22_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
						
					Next 
				Next 
			Next 
			
			'couleur base droite
			
			If trg2 = 1 Then
				' Other side: a placed piece exactly 30 pixels to the left on the same Top must
				' show colour 2 or 4 on its 'd' edge, and its number goes to chiffre3d.
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
						
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									Call couleur_triangle()
									
									If triangle22_1.Left - 30 = ctrl2.Left And triangle22_1.Top = ctrl2.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											Call chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle22_1.Top = triangle22_2.Top
											triangle22_1.Left = triangle22_2.Left
											triangle22_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			
			'base
			
			If trg2 = 1 Then
				' Base check as in the first placement, recorded in trh2; a wrong colour undoes
				' the snap and re-enables the piece.
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
									Call couleur_triangle()
									
									If triangle22_1.Top + 53 = ctrl3.Top And triangle22_1.Left = ctrl3.Left Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
											Call chiffrage()
											chiffre4h = chiffreh
											trh2 = 1
										Else
											triangle22_1.Top = triangle22_2.Top
											triangle22_1.Left = triangle22_2.Left
											triangle22_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
							
						Next 
					Next 
				Next 
			End If
			
			' Same overlap refusal as before, now against the position from the second placement.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
					
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle22_1.Top = ctrl4.Top And triangle22_1.Left = ctrl4.Left And ctrl4.Name <> "triangle22_1" Then
									triangle22_1.Enabled = True
									triangle22_1.Top = triangle22_2.Top
									triangle22_1.Left = triangle22_2.Left
									triangle22_1.Enabled = True
									Exit Sub
								End If
								
							End If
						End If
					Next 
				Next 
			Next 
			
			' Row 1 pairs the anchor's 'g' number with this piece's right number chiffre1d. Row 2
			' pairs the other side's 'd' number with chiffre1g, and row 3 pairs the base number
			' with chiffre1b.
			If trg2 = 1 Then
				Dim calcul_seul As New calculseul
				calcul_seul.Show()
				
				If operation = 1 Then
					calcul_seul.chiffre1.Text = CStr(chiffre2g)
					calcul_seul.chiffre2.Text = CStr(chiffre1d)
					calcul_seul.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2g > chiffre1d Then
						calcul_seul.chiffre1.Text = CStr(chiffre2g)
						calcul_seul.chiffre2.Text = CStr(chiffre1d)
					Else
						calcul_seul.chiffre1.Text = CStr(chiffre1d)
						calcul_seul.chiffre2.Text = CStr(chiffre2g)
					End If
					calcul_seul.signe1.Text = "-"
					
				ElseIf operation = 3 Then
					Randomize()
					mul = CInt(Int((2 * Rnd()) + 1))
					If mul = 1 Then
						calcul_seul.chiffre1.Text = CStr(chiffre2g)
						calcul_seul.chiffre2.Text = CStr(chiffre1d)
					Else
						calcul_seul.chiffre1.Text = CStr(chiffre1d)
						calcul_seul.chiffre2.Text = CStr(chiffre2g)
					End If
					calcul_seul.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2g > chiffre1d Then
						calcul_seul.chiffre1.Text = CStr(chiffre2g)
						calcul_seul.chiffre2.Text = CStr(chiffre1d)
					Else
						calcul_seul.chiffre1.Text = CStr(chiffre1d)
						calcul_seul.chiffre2.Text = CStr(chiffre2g)
					End If
					calcul_seul.signe1.Text = ":"
					
				End If
				
				If trd2 = 1 Then
					If operation = 1 Then
						calcul_seul.chiffre3.Text = CStr(chiffre3d)
						calcul_seul.chiffre4.Text = CStr(chiffre1g)
						calcul_seul.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							calcul_seul.chiffre3.Text = CStr(chiffre3d)
							calcul_seul.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul_seul.chiffre3.Text = CStr(chiffre1g)
							calcul_seul.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul_seul.signe2.Text = "-"
						
					ElseIf operation = 3 Then
						Randomize()
						mul = CInt(Int((2 * Rnd()) + 1))
						If mul = 1 Then
							calcul_seul.chiffre3.Text = CStr(chiffre3d)
							calcul_seul.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul_seul.chiffre3.Text = CStr(chiffre1g)
							calcul_seul.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul_seul.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							calcul_seul.chiffre3.Text = CStr(chiffre3d)
							calcul_seul.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul_seul.chiffre3.Text = CStr(chiffre1g)
							calcul_seul.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul_seul.signe2.Text = ":"
						
					End If
				End If
				
				If trh2 = 1 Then
					If operation = 1 Then
						calcul_seul.chiffre5.Text = CStr(chiffre4h)
						calcul_seul.chiffre6.Text = CStr(chiffre1b)
						calcul_seul.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4h > chiffre1b Then
							calcul_seul.chiffre5.Text = CStr(chiffre4h)
							calcul_seul.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul_seul.chiffre5.Text = CStr(chiffre1b)
							calcul_seul.chiffre6.Text = CStr(chiffre4h)
						End If
						calcul_seul.signe3.Text = "-"
						
					ElseIf operation = 3 Then
						Randomize()
						mul = CInt(Int((2 * Rnd()) + 1))
						If mul = 1 Then
							calcul_seul.chiffre5.Text = CStr(chiffre4h)
							calcul_seul.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul_seul.chiffre5.Text = CStr(chiffre1b)
							calcul_seul.chiffre6.Text = CStr(chiffre4h)
						End If
						calcul_seul.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4h > chiffre1b Then
							calcul_seul.chiffre5.Text = CStr(chiffre4h)
							calcul_seul.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul_seul.chiffre5.Text = CStr(chiffre1b)
							calcul_seul.chiffre6.Text = CStr(chiffre4h)
						End If
						calcul_seul.signe3.Text = ":"
						
					End If
				End If
				
				' Empty rows are marked "/" and disabled exactly as for the first placement, based
				' on trd2 and trh2.
				If trd2 = 0 Then
					calcul_seul.chiffre3.Text = "/"
					calcul_seul.chiffre4.Text = "/"
					calcul_seul.resultat2.Text = "/"
					calcul_seul.resultat2.Enabled = False
				End If
				
				If trh2 = 0 Then
					calcul_seul.chiffre5.Text = "/"
					calcul_seul.chiffre6.Text = "/"
					calcul_seul.resultat3.Text = "/"
					calcul_seul.resultat3.Enabled = False
				End If
				
				If trd2 = 0 And trh2 = 0 Then
					calcul_seul.total.Text = "/"
					calcul_seul.total.Enabled = False
				End If
				
				If chiffremultiple = 1 Then
					calcul_seul.m1.Text = CStr(nombrechiffre) & " x"
					calcul_seul.m2.Text = CStr(nombrechiffre) & " x"
					If trd2 = 1 Then
						calcul_seul.m3.Text = CStr(nombrechiffre) & " x"
						calcul_seul.m4.Text = CStr(nombrechiffre) & " x"
					End If
					If trh2 = 1 Then
						calcul_seul.m5.Text = CStr(nombrechiffre) & " x"
						calcul_seul.m6.Text = CStr(nombrechiffre) & " x"
					End If
				End If
				
			End If
		End If
		
		' coule haut
		
		If trg1 = 0 And trg2 = 0 Then
			
			' Third placement, tried only when neither side placement snapped. The anchor lies
			' below, and this piece snaps 53 pixels above it at the same Left.
			For a = 1 To 61
				For b = 2 To 6 Step 2
					
					triangle = "triangle" & CStr(a) & "_" & CStr(b)
					
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'triangle à ne pas tester le chiffre est plutot grand!
								couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
								Call couleur_triangle()
								' The test holds when Top is within 10 of ctrl.Top - 53 and Left
								' within 10 of ctrl.Left. An anchor at Top 300, Left 100 accepts
								' Top 237–257 and Left 90–110.
								If triangle22_1.Top - ctrl.Top + 53 <= 10 And triangle22_1.Top - ctrl.Top + 53 >= -10 And triangle22_1.Left - ctrl.Left <= 10 And triangle22_1.Left - ctrl.Left >= -10 Then
									
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "h"
										Call chiffrage()
										' The anchor's 'h' number pairs with this piece's base
										' number chiffre1b in row 1 of the form.
										chiffre2h = chiffreh
										triangle22_1.Top = ctrl.Top - 53
										triangle22_1.Left = ctrl.Left
										triangle22_1.Enabled = False
										
										trg3 = 1
									Else
										triangle22_1.Top = triangle22_2.Top
										triangle22_1.Left = triangle22_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			'coul haut
			
			If trg3 = 1 Then
				' Side edges of the third placement: a piece 30 pixels to the left with 'd' colour
				' 2 or 4 sets chiffre3d. The next loop checks a piece 30 pixels to the right with
				' 'g' colour 3 or 4, and both set trd3.
				For c = 1 To 61
					For d = 2 To 6 Step 2
						
						triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
						
						For Each ctrl2 In Panel1.Controls
							
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then 'vert gauche
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									Call couleur_triangle()
									If triangle22_1.Left - 30 = ctrl2.Left And triangle22_1.Top = ctrl2.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											Call chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle22_1.Top = triangle22_2.Top
											triangle22_1.Left = triangle22_2.Left
											triangle22_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			
			'couleur haut gauche
			
			If trg3 = 1 Then
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
						
						For Each ctrl3 In Panel1.Controls
							
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									Call couleur_triangle()
									If triangle22_1.Left + 30 = ctrl3.Left And triangle22_1.Top = ctrl3.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											Call chiffrage()
											chiffre3g = chiffreg
											trd3 = 1
										Else
											triangle22_1.Top = triangle22_2.Top
											triangle22_1.Left = triangle22_2.Left
											triangle22_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			
			' Overlap refusal again, for the position snapped above the anchor.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
					
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle22_1.Top = ctrl4.Top And triangle22_1.Left = ctrl4.Left And ctrl4.Name <> "triangle22_1" Then
									triangle22_1.Enabled = True
									triangle22_1.Top = triangle22_2.Top
									triangle22_1.Left = triangle22_2.Left
									triangle22_1.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			' The form for the third placement opens only when the upper snap succeeded.
			If trg3 = 1 Then
				
				
				Dim calcul_seul As New calculseul
				calcul_seul.Show()
				
				If operation = 1 Then
					calcul_seul.chiffre1.Text = CStr(chiffre2h)
					calcul_seul.chiffre2.Text = CStr(chiffre1b)
					calcul_seul.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2h > chiffre1b Then
						calcul_seul.chiffre1.Text = CStr(chiffre2h)
						calcul_seul.chiffre2.Text = CStr(chiffre1b)
					Else
						calcul_seul.chiffre1.Text = CStr(chiffre1b)
						calcul_seul.chiffre2.Text = CStr(chiffre2h)
					End If
					calcul_seul.signe1.Text = "-"
					
				ElseIf operation = 3 Then
					Randomize()
					mul = CInt(Int((2 * Rnd()) + 1))
					If mul = 1 Then
						calcul_seul.chiffre1.Text = CStr(chiffre2h)
						calcul_seul.chiffre2.Text = CStr(chiffre1b)
					Else
						calcul_seul.chiffre1.Text = CStr(chiffre1b)
						calcul_seul.chiffre2.Text = CStr(chiffre2h)
					End If
					calcul_seul.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2h > chiffre1b Then
						calcul_seul.chiffre1.Text = CStr(chiffre2h)
						calcul_seul.chiffre2.Text = CStr(chiffre1b)
					Else
						calcul_seul.chiffre1.Text = CStr(chiffre1b)
						calcul_seul.chiffre2.Text = CStr(chiffre2h)
					End If
					calcul_seul.signe1.Text = ":"
					
				End If
				
				If trd3 = 1 Then
					If operation = 1 Then
						calcul_seul.chiffre3.Text = CStr(chiffre3d)
						calcul_seul.chiffre4.Text = CStr(chiffre1g)
						calcul_seul.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							calcul_seul.chiffre3.Text = CStr(chiffre3d)
							calcul_seul.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul_seul.chiffre3.Text = CStr(chiffre1g)
							calcul_seul.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul_seul.signe2.Text = "-"
						
					ElseIf operation = 3 Then
						Randomize()
						mul = CInt(Int((2 * Rnd()) + 1))
						If mul = 1 Then
							calcul_seul.chiffre3.Text = CStr(chiffre3d)
							calcul_seul.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul_seul.chiffre3.Text = CStr(chiffre1g)
							calcul_seul.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul_seul.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							calcul_seul.chiffre3.Text = CStr(chiffre3d)
							calcul_seul.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul_seul.chiffre3.Text = CStr(chiffre1g)
							calcul_seul.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul_seul.signe2.Text = ":"
						
					End If
				End If
				
				If trh3 = 1 Then
					If operation = 1 Then
						calcul_seul.chiffre5.Text = CStr(chiffre4h)
						calcul_seul.chiffre6.Text = CStr(chiffre1b)
						calcul_seul.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4h > chiffre1b Then
							calcul_seul.chiffre5.Text = CStr(chiffre4h)
							calcul_seul.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul_seul.chiffre5.Text = CStr(chiffre1b)
							calcul_seul.chiffre6.Text = CStr(chiffre4h)
						End If
						calcul_seul.signe3.Text = "-"
						
					ElseIf operation = 3 Then
						Randomize()
						mul = CInt(Int((2 * Rnd()) + 1))
						If mul = 1 Then
							calcul_seul.chiffre5.Text = CStr(chiffre4h)
							calcul_seul.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul_seul.chiffre5.Text = CStr(chiffre1b)
							calcul_seul.chiffre6.Text = CStr(chiffre4h)
						End If
						calcul_seul.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4h > chiffre1b Then
							calcul_seul.chiffre5.Text = CStr(chiffre4h)
							calcul_seul.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul_seul.chiffre5.Text = CStr(chiffre1b)
							calcul_seul.chiffre6.Text = CStr(chiffre4h)
						End If
						calcul_seul.signe3.Text = ":"
						
					End If
				End If
				
				' Rows whose flag stayed 0 are shown as "/" with their answer boxes disabled.
				If trd3 = 0 Then
					calcul_seul.chiffre3.Text = "/"
					calcul_seul.chiffre4.Text = "/"
					calcul_seul.resultat2.Text = "/"
					calcul_seul.resultat2.Enabled = False
				End If
				
				If trh3 = 0 Then
					calcul_seul.chiffre5.Text = "/"
					calcul_seul.chiffre6.Text = "/"
					calcul_seul.resultat3.Text = "/"
					calcul_seul.resultat3.Enabled = False
				End If
				
				If trd3 = 0 And trh3 = 0 Then
					calcul_seul.total.Text = "/"
					calcul_seul.total.Enabled = False
				End If
				
				If chiffremultiple = 1 Then
					calcul_seul.m1.Text = CStr(nombrechiffre) & " x"
					calcul_seul.m2.Text = CStr(nombrechiffre) & " x"
					If trd3 = 1 Then
						calcul_seul.m3.Text = CStr(nombrechiffre) & " x"
						calcul_seul.m4.Text = CStr(nombrechiffre) & " x"
					End If
					If trh3 = 1 Then
						calcul_seul.m5.Text = CStr(nombrechiffre) & " x"
						calcul_seul.m6.Text = CStr(nombrechiffre) & " x"
					End If
				End If
				
			End If
		End If
		
		' The placed-piece counter grows only when one of the three placements snapped. Every
		' earlier Exit Sub skips this, so refused drops are not counted.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = CStr(compteurtriangle)
		End If
		
		' No anchor was in range, so the piece goes back to triangle22_2's position. Enabled was
		' never cleared on this path, so it needs no reset.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle22_1.Top = triangle22_2.Top
			triangle22_1.Left = triangle22_2.Left
		End If
		
	End Sub
End Class
