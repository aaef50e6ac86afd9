' Handles the release of the draggable tile triangle55_4 on Panel1. It tries to snap the tile
' against a tile already placed, checks the coloured edges the tile then touches, and opens a
' calculseul form with one arithmetic row per matching edge. Placed tiles are the disabled
' controls named triangle<n>_<suffix>. Edge data moves through shared fields: couleur1 or chiffre
' is set, couleur_triangle() or chiffrage() is called, and couleur or chiffred, chiffreg or
' chiffreb is read afterwards. Three anchor positions are tried in order (right of a tile, left of
' a tile, below a tile), each only if the earlier ones found nothing. A rejected edge or an
' overlap sends the tile back to triangle55_1's position and ends the handler; a placement
' increments compteurtriangle.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.IO.StreamReader

Partial Public Class jeua3
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Every button except the right one runs the whole placement logic. The left button also
	''' clears _mouseDown.
	''' </summary>
	Private Sub triangle55_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_4.MouseUpEvent
		
		' One result form per anchor attempt. At most one is created per call, because each later
		' attempt runs only while the earlier anchor flags are still 0.
		Dim Form18 As calculseul
		Dim Form19 As calculseul
		Dim Form20 As calculseul
		
		' Right button swaps this tile for triangle55_5. The rest of the handler does not run after
		' the swap.
		If e.button = 2 Then
			triangle55_4.Visible = False
			triangle55_5.Visible = True
			triangle55_5.BringToFront()
			Exit Sub
		End If
		
		
		' Only the left button clears _mouseDown. The placement code below does not depend on
		' which non-right button was released.
		If e.button = 1 Then  'bouton gauche
			_mouseDown = False
		End If
		
		' The trg flags mark that an attempt snapped the tile to an anchor; trd and trh mark that
		' a second or third edge matched. These are not locals, so they must be cleared here or
		' they would keep values from the previous drop.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		
		
		trg2 = 0
		trd2 = 0
		trh2 = 0
		
		trg3 = 0
		trd3 = 0
		trh3 = 0
		
		' Fixed edge values of this tile: 8 for g, 1 for d, 5 for h. Each exercise row pairs one
		' of these with the value read from the touching edge of a placed tile.
		chiffre1g = 8
		chiffre1d = 1
		chiffre1h = 5
		
		' Attempt 1 looks for a placed tile whose right-hand slot is within 10 pixels of this
		' tile. Names are built only for suffixes 1, 3 and 5, and each name triggers a full scan
		' of Panel1.Controls, so this is 183 scans.
		For a = 1 To 61
			For b = 1 To 5 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' Only disabled, already placed tiles count. The drop must also lie above
						' socle1.Top minus triangle1_1's height; a lower drop finds no anchor
						' here.
						If ctrl.Enabled = False And triangle55_4.Top < (socle1.Top - triangle1_1.Height) Then
							' Mid from character 9 skips the 8-letter prefix, so triangle12_3
							' gives coul12_3d. The trailing letter selects which edge
							' couleur_triangle() reports on.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()
							' Example: for an anchor at Left 100, Top 200 and a drop at Left 135,
							' Top 195, the differences are 135 - 130 = 5 and 195 - 200 = -5. Both
							' are within ±10, so the tile snaps to Top 200, Left 130.
							If triangle55_4.Top - ctrl.Top <= 10 And triangle55_4.Top - ctrl.Top >= -10 And triangle55_4.Left - (ctrl.Left + 30) <= 10 And triangle55_4.Left - (ctrl.Left + 30) >= -10 Then
								
								
								' The anchor's d edge accepts only couleur 3 or 4. Any other value
								' rejects the drop even though the tile is within snapping range.
								If couleur = 3 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									chiffrage()
									chiffre2d = chiffred
									
									' Snapping to the exact slot lets the neighbour checks below
									' use exact equality. Disabling the tile marks it as placed
									' for later drops. The scan keeps going, so later controls are
									' tested against the snapped position.
									triangle55_4.Top = ctrl.Top
									triangle55_4.Left = ctrl.Left + 30
									triangle55_4.Enabled = False
									trg1 = 1
									
								Else
									
									' Rejected edge: the tile goes back to triangle55_1's position
									' and the handler ends with no form and no count.
									triangle55_4.Top = triangle55_1.Top
									triangle55_4.Left = triangle55_1.Left
									Exit Sub
								End If
								
							End If
						End If
					End If
				Next
			Next
		Next
		
		' Second edge: a placed tile exactly 30 pixels to the right on the same Top. Its g value
		' goes into chiffre3g and pairs with this tile's d value. In the example it must be at
		' Left 160, Top 200.
		If trg1 = 1 Then
			For c = 1 To 61
				For d = 1 To 5 Step 2
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								If (triangle55_4.Left + 30) = ctrl2.Left And triangle55_4.Top = ctrl2.Top Then
									
									' A g edge accepts any couleur from 1 to 4. Other values undo
									' the snap, and Enabled is restored because the snap disabled
									' the tile.
									If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
										
									Else
										triangle55_4.Top = triangle55_1.Top
										triangle55_4.Left = triangle55_1.Left
										triangle55_4.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
						
					Next
				Next
			Next
		End If
		
		' Third edge: a placed tile exactly 53 pixels higher in the same column, read through its
		' b edge into chiffre4b. In the example that is Top 147, Left 130.
		If trg1 = 1 Then
			For f = 1 To 61
				For g = 1 To 5 Step 2
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
								couleur_triangle()
								If (triangle55_4.Top - 53) = ctrl3.Top And triangle55_4.Left = ctrl3.Left Then
									
									' A b edge accepts only couleur 2 or 4. Any other value undoes
									' the snap the same way as a rejected side edge.
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
										chiffrage()
										chiffre4b = chiffreb
										trh1 = 1
									Else
										triangle55_4.Top = triangle55_1.Top
										triangle55_4.Left = triangle55_1.Left
										triangle55_4.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
						
					Next
				Next
			Next
		End If
		
		' Overlap guard: a placed tile with an even suffix (2, 4 or 6) at exactly the same Top and
		' Left sends this tile back. The name test skips this tile itself, which is even-suffixed
		' and disabled after a snap. The guard runs even when trg1 is 0, and exiting here skips
		' the counter.
		For h = 1 To 61
			For i = 2 To 6 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							
							If triangle55_4.Top = ctrl4.Top And triangle55_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle55_4" Then
								triangle55_4.Enabled = True
								triangle55_4.Top = triangle55_1.Top
								triangle55_4.Left = triangle55_1.Left
								triangle55_4.Enabled = True
								
								Exit Sub
								
							End If
						End If
					End If
					
				Next
			Next
		Next
		
		
		' Builds one exercise row per matched edge, keyed by operation (1 to 4). Operations 2 and
		' 4 put the larger operand first; operation 3 picks a random order.
		If trg1 = 1 Then
			Form18 = New calculseul
			Form18.Show()
			If operation = 1 Then
				Form18.chiffre1.Text = chiffre2d
				Form18.chiffre2.Text = chiffre1g
				Form18.signe1.Text = "+"
			ElseIf operation = 2 Then
				' Example: for chiffre2d = 3 and chiffre1g = 8, 3 > 8 is false, so chiffre1 shows
				' 8 and chiffre2 shows 3. Subtraction therefore starts from the larger value.
				If chiffre2d > chiffre1g Then
					Form18.chiffre1.Text = chiffre2d
					Form18.chiffre2.Text = chiffre1g
				Else
					Form18.chiffre1.Text = chiffre1g
					Form18.chiffre2.Text = chiffre2d
				End If
				Form18.signe1.Text = "-"
			ElseIf operation = 3 Then
				Randomize()
				' Rnd() is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int gives 1 or 2, each
				' about half the time. For multiplication this only decides which operand is shown
				' first.
				mul = Int((2 * Rnd()) + 1)
				If mul = 1 Then
					Form18.chiffre1.Text = chiffre2d
					Form18.chiffre2.Text = chiffre1g
				Else
					Form18.chiffre1.Text = chiffre1g
					Form18.chiffre2.Text = chiffre2d
				End If
				
				Form18.signe1.Text = "x"
			ElseIf operation = 4 Then
				If chiffre2d > chiffre1g Then
					Form18.chiffre1.Text = chiffre2d
					Form18.chiffre2.Text = chiffre1g
				Else
					Form18.chiffre1.Text = chiffre1g
					Form18.chiffre2.Text = chiffre2d
				End If
				Form18.signe1.Text = ":"
			End If
			
			' Row 2 is filled only when the right-hand neighbour matched, and row 3 only when the
			' tile above matched. Both rows use the same operation rules as row 1.
			If trd1 = 1 Then
				If operation = 1 Then
					Form18.chiffre3.Text = chiffre3g
					Form18.chiffre4.Text = chiffre1d
					Form18.signe2.Text = "+"
				ElseIf operation = 2 Then
					If chiffre3g > chiffre1d Then
						Form18.chiffre3.Text = chiffre3g
						Form18.chiffre4.Text = chiffre1d
					Else
						Form18.chiffre3.Text = chiffre1d
						Form18.chiffre4.Text = chiffre3g
					End If
					Form18.signe2.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						Form18.chiffre3.Text = chiffre3g
						Form18.chiffre4.Text = chiffre1d
					Else
						Form18.chiffre3.Text = chiffre1d
						Form18.chiffre4.Text = chiffre3g
					End If
					Form18.signe2.Text = "x"
				ElseIf operation = 4 Then
					If chiffre3g > chiffre1d Then
						Form18.chiffre3.Text = chiffre3g
						Form18.chiffre4.Text = chiffre1d
					Else
						Form18.chiffre3.Text = chiffre1d
						Form18.chiffre4.Text = chiffre3g
					End If
					Form18.signe2.Text = ":"
				End If
			End If
			If trh1 = 1 Then
				If operation = 1 Then
					Form18.chiffre5.Text = chiffre4b
					Form18.chiffre6.Text = chiffre1h
					Form18.signe3.Text = "+"
				ElseIf operation = 2 Then
					If chiffre4b > chiffre1h Then
						Form18.chiffre5.Text = chiffre4b
						Form18.chiffre6.Text = chiffre1h
					Else
						Form18.chiffre5.Text = chiffre1h
						Form18.chiffre6.Text = chiffre4b
					End If
					Form18.signe3.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						Form18.chiffre5.Text = chiffre4b
						Form18.chiffre6.Text = chiffre1h
					Else
						Form18.chiffre5.Text = chiffre1h
						Form18.chiffre6.Text = chiffre4b
					End If
					Form18.signe3.Text = "x"
				ElseIf operation = 4 Then
					If chiffre4b > chiffre1h Then
						Form18.chiffre5.Text = chiffre4b
						Form18.chiffre6.Text = chiffre1h
					Else
						Form18.chiffre5.Text = chiffre1h
						Form18.chiffre6.Text = chiffre4b
					End If
					Form18.signe3.Text = ":"
				End If
				
			End If
			' Rows without a matched edge show "/" and have their answer box disabled, so only
			' real exercises can be answered.
			If trd1 = 0 Then
				Form18.chiffre3.Text = "/"
				Form18.chiffre4.Text = "/"
				Form18.resultat2.Text = "/"
				Form18.resultat2.Enabled = False
			End If
			If trh1 = 0 Then
				Form18.chiffre5.Text = "/"
				Form18.chiffre6.Text = "/"
				Form18.resultat3.Text = "/"
				Form18.resultat3.Enabled = False
			End If
			' The total box is disabled only when the form has a single exercise row.
			If trd1 = 0 And trh1 = 0 Then
				Form18.total.Text = "/"
				Form18.total.Enabled = False
			End If
			' When chiffremultiple is 1, each operand label in use gets nombrechiffre followed by
			' " x". Labels on unused rows are left untouched.
			If chiffremultiple = 1 Then
				Form18.m1.Text = nombrechiffre & " x"
				Form18.m2.Text = nombrechiffre & " x"
				If trd1 = 1 Then
					Form18.m3.Text = nombrechiffre & " x"
					Form18.m4.Text = nombrechiffre & " x"
				End If
				If trh1 = 1 Then
					Form18.m5.Text = nombrechiffre & " x"
					Form18.m6.Text = nombrechiffre & " x"
				End If
			End If
			
		End If
		' Attempt 2 runs only when attempt 1 found no anchor. The slot is now 30 pixels left of a
		' placed tile, its g edge is read (couleur 1 to 4), and that value pairs with this tile's
		' d value.
		If trg1 = 0 Then
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
					
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And triangle55_4.Top < (socle1.Top - triangle1_1.Height) Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()
								' Example: for an anchor at Left 100 the target Left is 70. A drop
								' at Left 62 gives 62 - 70 = -8, which is in range, so the tile
								' snaps to Left 70.
								If triangle55_4.Top - ctrl.Top <= 10 And triangle55_4.Top - ctrl.Top >= -10 And triangle55_4.Left - (ctrl.Left - 30) <= 10 And triangle55_4.Left - (ctrl.Left - 30) >= -10 Then
									
									If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										chiffre2g = chiffreg
										
										triangle55_4.Top = ctrl.Top
										triangle55_4.Left = ctrl.Left - 30
										triangle55_4.Enabled = False
										trg2 = 1
										' gauche is set only by this attempt and is not cleared at
										' the start of the handler.
										gauche = 1
										
										
									Else
										
										triangle55_4.Top = triangle55_1.Top
										triangle55_4.Left = triangle55_1.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next
			' Second edge here is a placed tile 30 pixels further left. It is read through its d
			' edge (couleur 3 or 4) into chiffre3d and pairs with this tile's g value.
			If trg2 = 1 Then
				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If (triangle55_4.Left - 30) = ctrl2.Left And triangle55_4.Top = ctrl2.Top Then
										
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
											
										Else
											triangle55_4.Top = triangle55_1.Top
											triangle55_4.Left = triangle55_1.Left
											triangle55_4.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
							
						Next
					Next
				Next
			End If
			' Third edge is the tile exactly 53 pixels above, checked the same way as in attempt
			' 1.
			If trg2 = 1 Then
				For f = 1 To 61
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
									couleur_triangle()
									If (triangle55_4.Top - 53) = ctrl3.Top And triangle55_4.Left = ctrl3.Left Then
										
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
											chiffrage()
											chiffre4b = chiffreb
											trh2 = 1
										Else
											triangle55_4.Top = triangle55_1.Top
											triangle55_4.Left = triangle55_1.Left
											triangle55_4.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
							
						Next
					Next
				Next
			End If
			
			' Same overlap guard as after attempt 1, applied to the position reached by attempt 2.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								
								If triangle55_4.Top = ctrl4.Top And triangle55_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle55_4" Then
									triangle55_4.Enabled = True
									triangle55_4.Top = triangle55_1.Top
									triangle55_4.Left = triangle55_1.Left
									triangle55_4.Enabled = True
									
									Exit Sub
									
								End If
							End If
						End If
						
					Next
				Next
			Next
			
			
			' The rows pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4b with
			' chiffre1h. Operand ordering follows the same rules as the first form.
			If trg2 = 1 Then
				Form19 = New calculseul
				Form19.Show()
				If operation = 1 Then
					Form19.chiffre1.Text = chiffre2g
					Form19.chiffre2.Text = chiffre1d
					Form19.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2g > chiffre1d Then
						Form19.chiffre1.Text = chiffre2g
						Form19.chiffre2.Text = chiffre1d
					Else
						Form19.chiffre1.Text = chiffre1d
						Form19.chiffre2.Text = chiffre2g
					End If
					Form19.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						Form19.chiffre1.Text = chiffre2g
						Form19.chiffre2.Text = chiffre1d
					Else
						Form19.chiffre1.Text = chiffre1d
						Form19.chiffre2.Text = chiffre2g
					End If
					
					Form19.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2g > chiffre1d Then
						Form19.chiffre1.Text = chiffre2g
						Form19.chiffre2.Text = chiffre1d
					Else
						Form19.chiffre1.Text = chiffre1d
						Form19.chiffre2.Text = chiffre2g
					End If
					Form19.signe1.Text = ":"
				End If
				
				If trd2 = 1 Then
					If operation = 1 Then
						Form19.chiffre3.Text = chiffre3d
						Form19.chiffre4.Text = chiffre1g
						Form19.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							Form19.chiffre3.Text = chiffre3d
							Form19.chiffre4.Text = chiffre1g
						Else
							Form19.chiffre3.Text = chiffre1g
							Form19.chiffre4.Text = chiffre3d
						End If
						Form19.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							Form19.chiffre3.Text = chiffre3d
							Form19.chiffre4.Text = chiffre1g
						Else
							Form19.chiffre3.Text = chiffre1g
							Form19.chiffre4.Text = chiffre3d
						End If
						Form19.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							Form19.chiffre3.Text = chiffre3d
							Form19.chiffre4.Text = chiffre1g
						Else
							Form19.chiffre3.Text = chiffre1g
							Form19.chiffre4.Text = chiffre3d
						End If
						Form19.signe2.Text = ":"
					End If
				End If
				If trh2 = 1 Then
					If operation = 1 Then
						Form19.chiffre5.Text = chiffre4b
						Form19.chiffre6.Text = chiffre1h
						Form19.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4b > chiffre1h Then
							Form19.chiffre5.Text = chiffre4b
							Form19.chiffre6.Text = chiffre1h
						Else
							Form19.chiffre5.Text = chiffre1h
							Form19.chiffre6.Text = chiffre4b
						End If
						Form19.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							Form19.chiffre5.Text = chiffre4b
							Form19.chiffre6.Text = chiffre1h
						Else
							Form19.chiffre5.Text = chiffre1h
							Form19.chiffre6.Text = chiffre4b
						End If
						Form19.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4b > chiffre1h Then
							Form19.chiffre5.Text = chiffre4b
							Form19.chiffre6.Text = chiffre1h
						Else
							Form19.chiffre5.Text = chiffre1h
							Form19.chiffre6.Text = chiffre4b
						End If
						Form19.signe3.Text = ":"
					End If
					
				End If
				If trd2 = 0 Then
					Form19.chiffre3.Text = "/"
					Form19.chiffre4.Text = "/"
					Form19.resultat2.Text = "/"
					Form19.resultat2.Enabled = False
				End If
				If trh2 = 0 Then
					Form19.chiffre5.Text = "/"
					Form19.chiffre6.Text = "/"
					Form19.resultat3.Text = "/"
					Form19.resultat3.Enabled = False
				End If
				If trd2 = 0 And trh2 = 0 Then
					Form19.total.Text = "/"
					Form19.total.Enabled = False
				End If
				If chiffremultiple = 1 Then
					Form19.m1.Text = nombrechiffre & " x"
					Form19.m2.Text = nombrechiffre & " x"
					If trd2 = 1 Then
						Form19.m3.Text = nombrechiffre & " x"
						Form19.m4.Text = nombrechiffre & " x"
					End If
					If trh2 = 1 Then
						Form19.m5.Text = nombrechiffre & " x"
						Form19.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		' Attempt 3 runs only when neither side anchor was found. This tile must sit about 53
		' pixels below a placed tile, read through that tile's b edge with couleur 2 or 4; the
		' value pairs with this tile's h value.
		If trg1 = 0 And trg2 = 0 Then
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
					
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And triangle55_4.Top < (socle1.Top - triangle1_1.Height) Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
								couleur_triangle()
								' Example: for an anchor at Top 200, Left 100 and a drop at Top
								' 258, Left 95, (258 - 200) - 53 = 5 and 95 - 100 = -5. The tile
								' snaps to Top 253, Left 100.
								If (triangle55_4.Top - ctrl.Top) - 53 <= 10 And (triangle55_4.Top - ctrl.Top) - 53 >= -10 And (triangle55_4.Left - ctrl.Left) <= 10 And (triangle55_4.Left - ctrl.Left) >= -10 Then
									
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "b"
										chiffrage()
										chiffre2b = chiffreb
										
										' The snap lands exactly 53 pixels below the anchor. Side
										' neighbours are then looked for at Left - 30 and Left +
										' 30 on that Top, for example Left 70 and Left 130.
										triangle55_4.Top = ctrl.Top + 53
										triangle55_4.Left = ctrl.Left
										triangle55_4.Enabled = False
										trg3 = 1
										
										
									Else
										
										triangle55_4.Top = triangle55_1.Top
										triangle55_4.Left = triangle55_1.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next
			
			
			' Here the left neighbour fills row 2 (trd3) and the right neighbour fills row 3
			' (trh3). In the first two attempts, row 3 instead comes from the tile above.
			If trg3 = 1 Then
				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If (triangle55_4.Left - 30) = ctrl2.Left And triangle55_4.Top = ctrl2.Top Then
										
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
											
										Else
											triangle55_4.Top = triangle55_1.Top
											triangle55_4.Left = triangle55_1.Left
											triangle55_4.Enabled = True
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
									' The right neighbour is read through its g edge, accepting
									' couleur 1 to 4, into chiffre4g. It pairs with this tile's d
									' value.
									If (triangle55_4.Left + 30) = ctrl3.Left And triangle55_4.Top = ctrl3.Top Then
										
										If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											chiffrage()
											chiffre4g = chiffreg
											trh3 = 1
										Else
											triangle55_4.Top = triangle55_1.Top
											triangle55_4.Left = triangle55_1.Left
											triangle55_4.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
							
						Next
					Next
				Next
			End If
			
			For h = 1 To 61
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								
								If triangle55_4.Top = ctrl4.Top And triangle55_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle55_4" Then
									triangle55_4.Enabled = True
									triangle55_4.Top = triangle55_1.Top
									triangle55_4.Left = triangle55_1.Left
									triangle55_4.Enabled = True
									
									Exit Sub
									
								End If
							End If
						End If
						
					Next
				Next
			Next
			
			
			' The rows pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g with
			' chiffre1d.
			If trg3 = 1 Then
				Form20 = New calculseul
				Form20.Show()
				If operation = 1 Then
					Form20.chiffre1.Text = chiffre2b
					Form20.chiffre2.Text = chiffre1h
					Form20.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2b > chiffre1h Then
						Form20.chiffre1.Text = chiffre2b
						Form20.chiffre2.Text = chiffre1h
					Else
						Form20.chiffre1.Text = chiffre1h
						Form20.chiffre2.Text = chiffre2b
					End If
					Form20.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						Form20.chiffre1.Text = chiffre2b
						Form20.chiffre2.Text = chiffre1h
					Else
						Form20.chiffre1.Text = chiffre1h
						Form20.chiffre2.Text = chiffre2b
					End If
					
					Form20.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2b > chiffre1h Then
						Form20.chiffre1.Text = chiffre2b
						Form20.chiffre2.Text = chiffre1h
					Else
						Form20.chiffre1.Text = chiffre1h
						Form20.chiffre2.Text = chiffre2b
					End If
					Form20.signe1.Text = ":"
				End If
				
				If trd3 = 1 Then
					If operation = 1 Then
						Form20.chiffre3.Text = chiffre3d
						Form20.chiffre4.Text = chiffre1g
						Form20.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							Form20.chiffre3.Text = chiffre3d
							Form20.chiffre4.Text = chiffre1g
						Else
							Form20.chiffre3.Text = chiffre1g
							Form20.chiffre4.Text = chiffre3d
						End If
						Form20.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							Form20.chiffre3.Text = chiffre3d
							Form20.chiffre4.Text = chiffre1g
						Else
							Form20.chiffre3.Text = chiffre1g
							Form20.chiffre4.Text = chiffre3d
						End If
						Form20.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							Form20.chiffre3.Text = chiffre3d
							Form20.chiffre4.Text = chiffre1g
						Else
							Form20.chiffre3.Text = chiffre1g
							Form20.chiffre4.Text = chiffre3d
						End If
						Form20.signe2.Text = ":"
					End If
				End If
				If trh3 = 1 Then
					If operation = 1 Then
						Form20.chiffre5.Text = chiffre4g
						Form20.chiffre6.Text = chiffre1d
						Form20.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4g > chiffre1d Then
							Form20.chiffre5.Text = chiffre4g
							Form20.chiffre6.Text = chiffre1d
						Else
							Form20.chiffre5.Text = chiffre1d
							Form20.chiffre6.Text = chiffre4g
						End If
						Form20.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							Form20.chiffre5.Text = chiffre4g
							Form20.chiffre6.Text = chiffre1d
						Else
							Form20.chiffre5.Text = chiffre1d
							Form20.chiffre6.Text = chiffre4g
						End If
						Form20.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4g > chiffre1d Then
							Form20.chiffre5.Text = chiffre4g
							Form20.chiffre6.Text = chiffre1d
						Else
							Form20.chiffre5.Text = chiffre1d
							Form20.chiffre6.Text = chiffre4g
						End If
						Form20.signe3.Text = ":"
					End If
					
				End If
				If trd3 = 0 Then
					Form20.chiffre3.Text = "/"
					Form20.chiffre4.Text = "/"
					Form20.resultat2.Text = "/"
					Form20.resultat2.Enabled = False
				End If
				If trh3 = 0 Then
					Form20.chiffre5.Text = "/"
					Form20.chiffre6.Text = "/"
					Form20.resultat3.Text = "/"
					Form20.resultat3.Enabled = False
				End If
				If trd3 = 0 And trh3 = 0 Then
					Form20.total.Text = "/"
					Form20.total.Enabled = False
				End If
				If chiffremultiple = 1 Then
					Form20.m1.Text = nombrechiffre & " x"
					Form20.m2.Text = nombrechiffre & " x"
					If trd3 = 1 Then
						Form20.m3.Text = nombrechiffre & " x"
						Form20.m4.Text = nombrechiffre & " x"
					End If
					If trh3 = 1 Then
						Form20.m5.Text = nombrechiffre & " x"
						Form20.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		
		' No attempt anchored the tile, so it returns to triangle55_1's position. It stays enabled
		' because no snap disabled it.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle55_4.Top = triangle55_1.Top
			triangle55_4.Left = triangle55_1.Left
		End If
		
		' Counts one placed tile per successful drop and shows the count in compteur. Drops that
		' exited early never get here.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle += 1
			compteur.Text = compteurtriangle
		End If
	End Sub
End Class
