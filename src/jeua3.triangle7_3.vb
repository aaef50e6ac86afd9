' Handles the mouse release over the triangle7_3 tile in Panel1. A right click swaps the tile for
' triangle7_4. Otherwise the handler tries to snap the tile against a tile already placed and,
' when the colours match, opens a calculseul form with the operations to solve. It makes three
' attempts in order (right of a placed tile, left of one, then above one), and each attempt runs
' only when the earlier ones found nothing, as recorded in the shared flags trg1, trg2 and trg3.
' Every attempt follows the same path: find an anchor, look for exact neighbours on the other
' sides, reject an overlap with an odd-suffixed placed tile, then fill the form. Colours and
' numbers come from the shared couleur_triangle and chiffrage routines, driven by the couleur1 and
' chiffre strings and answering through couleur, chiffred, chiffreg and chiffreh.
Option Strict Off
Option Explicit On

Partial Public Class jeua3
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Runs after every drop of the tile. The enabled state works as a placed marker: a snapped
	''' tile is set Enabled = False, and only disabled controls are treated as anchors or neighbours
	''' anywhere below.
	''' </summary>
	Private Sub triangle7_3_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_3.MouseUpEvent
		Dim button As Integer = eventArgs.button
		' The right button swaps this tile for triangle7_4. The placement logic below does not run
		' for triangle7_3 afterwards.
		If button = 2 Then
			' Hiding this tile before showing the other keeps only one of the pair visible, and
			' BringToFront draws triangle7_4 above any overlapping control in the panel.
			triangle7_3.Visible = False
			triangle7_4.Visible = True
			triangle7_4.BringToFront()
			Return
		End If
		If button = 1 Then
			' Clears the shared _mouseDown flag. A button other than 1 or 2 leaves that flag as it
			' is but still runs the placement code below.
			_mouseDown = False
			
		End If
		' All nine match flags are reset on each drop. trgN marks that attempt N found an anchor,
		' trdN a side neighbour and trhN a neighbour below, and the form-filling blocks read them
		' to decide which rows to fill.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		' These are the fixed numbers of this tile on its g, d and b sides. Each is paired with
		' the number read from whichever placed tile touches that side.
		chiffre1g = 2
		chiffre1d = 3
		chiffre1b = 5
		' First attempt: the tile was dropped to the right of a placed tile. Only the even
		' suffixes 2, 4 and 6 are scanned as anchors, giving names from triangle1_2 to
		' triangle61_6, and the whole Controls collection is walked once for each name.
		For a = 1 To 61 Step 1
			For b = 2 To 6 Step 2
				'declarer le nom de chaque var et de chaque triangle
				triangle = "triangle" & CStr(a) & "_" & CStr(b)
				For Each ctrl In Me.Panel1.Controls
				    
					If ctrl.Name = triangle Then
						
						' An anchor must already be placed (disabled) and must sit higher than the
						' socle by at least one tile height. Tiles resting lower are never used as
						' anchors.
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - Me.triangle1_1.Height Then
							' Mid from position 9 drops the eight letters of "triangle", so for
							' triangle12_4 the key becomes coul12_4d. couleur_triangle reads
							' couleur1 and leaves its answer in couleur.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()
							' a coté de l autre?
							If triangle7_3.Top - ctrl.Top <= 10 And triangle7_3.Top - ctrl.Top >= -10 And triangle7_3.Left - (ctrl.Left + 30) <= 10 And triangle7_3.Left - (ctrl.Left + 30) >= -10 Then
								'rouge ou rose ?
								If couleur = 1 Or couleur = 4 Then
									' Colour 1 or 4 on the anchor's d side is accepted. Example:
									' an anchor at Left 200, Top 100 and a drop at Left 236, Top
									' 95 give offsets 6 and -5, which are inside the 10-pixel
									' tolerance, so the tile snaps to Left 230, Top 100 and is
									' locked.
									chiffre = "coul" & Mid(triangle, 9, 12) & "d" 'je donne la couleur du triangle
									chiffrage()   'je cherche le chiffre derriere le triangle
									' The answer of chiffrage arrives in chiffred and is copied at
									' once into chiffre2d, the field that the form-filling block
									' reads for this side.
									chiffre2d = chiffred
									triangle7_3.Top = ctrl.Top
									triangle7_3.Left = ctrl.Left + 30
									triangle7_3.Enabled = False
									' The scan does not stop after a match. Later controls are
									' compared against the snapped position, so a second anchor in
									' reach with a wrong colour still sends the tile back.
									trg1 = 1
								Else
									' position initiale
									triangle7_3.Top = triangle7_2.Top
									' A wrong colour returns the tile to triangle7_2's position
									' and ends the handler before the form or the counter is
									' touched.
									triangle7_3.Left = triangle7_2.Left
									Return
								End If
							End If
						End If
					End If
				Next 'ctrl
			Next  'b
		Next 'a
		
		
		If trg1 = 1 Then
			' This is the right-side neighbour check. Unlike the anchor search, it demands exact
			' coordinates, with no tolerance and no socle condition, so it relies on the tile
			' having just been snapped.
			For c = 1 To 61 Step 1
				For d = 2 To 6 Step 2
					'declarer le nom de chaque var et de chaque triangle
					triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
					For Each ctrl2 In Me.Panel1.Controls
						If ctrl2.Name = triangle2 Then
							
							If ctrl2.Enabled = False Then
								' Here the neighbour's g side faces this tile's d side, so the key
								' ends in g and colours 2 or 4 are accepted.
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								' a coté de l autre?
								If triangle7_3.Left + 30 = ctrl2.Left And triangle7_3.Top = ctrl2.Top Then
									'rouge ou rose ?
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g" 'je donne la couleur du triangle
										chiffrage()   'je cherche le chiffre derriere le triangle
										' chiffre3g is later paired with chiffre1d in the form's
										' second row.
										chiffre3g = chiffreg
										trd1 = 1
									Else
										' position initiale
										triangle7_3.Top = triangle7_2.Top
										' The tile was locked when it snapped, so this rejection
										' re-enables it and it can be dragged again.
										triangle7_3.Left = triangle7_2.Left
										' je libere le triangle pour pour pouvoir recommencer
										triangle7_3.Enabled = True
										Return
									End If
								End If
							End If
						End If
					Next 'ctrl2
				Next  'd
			Next 'c
		End If
		If trg1 = 1 Then
			' Neighbour below: a tile exactly 53 pixels lower at the same left, read on its h
			' side, with colour 3 or 4 accepted. The same 53-pixel vertical step is used by the
			' above-placement attempt.
			For f = 1 To 61 Step 1
				For g = 2 To 6 Step 2
					'declarer le nom de chaque var et de chaque triangle
				    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
					For Each ctrl3 In Me.Panel1.Controls
						If ctrl3.Name = triangle3 Then
							
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								couleur_triangle()
								' a coté de l autre?
								If triangle7_3.Top + 53 = ctrl3.Top And triangle7_3.Left = ctrl3.Left Then
									'rouge ou rose ?
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h" 'je donne la couleur du triangle
										chiffrage()   'je cherche le chiffre derriere le triangle
										' chiffre4h feeds the third row together with chiffre1b.
										chiffre4h = chiffreh
										trh1 = 1
									Else
										' position initiale
										triangle7_3.Top = triangle7_2.Top
										triangle7_3.Left = triangle7_2.Left
										triangle7_3.Enabled = True
										Return
									End If
								End If
							End If
						End If
					Next 'ctrl3
				Next  'g
			Next 'f
		End If
		' Overlap guard, run whatever the first attempt found. It scans the odd suffixes 1, 3 and
		' 5, and any placed one with exactly the same top and left as this tile sends the tile
		' home. The name test skips triangle7_3 itself, which is disabled once snapped and would
		' otherwise always match its own position.
		For h = 1 To 61 Step 1
			For i = 1 To 5 Step 2
				'declarer le nom de chaque var et de chaque triangle
				triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
				For Each ctrl4 In Me.Panel1.Controls
					If ctrl4.Name = triangle4 Then
						
						If ctrl4.Enabled = False Then
							If triangle7_3.Top = ctrl4.Top And triangle7_3.Left = ctrl4.Left And ctrl4.Name <> "triangle7_3" Then
								triangle7_3.Enabled = True
								triangle7_3.Top = triangle7_2.Top
								triangle7_3.Left = triangle7_2.Left
								triangle7_3.Enabled = True
								' Returning here skips both the form and the counter, so an
								' overlapping drop is not counted.
								Return
							End If
						End If
					End If
				Next 'ctrl4
			Next  'i
		Next 'h
		
		
		If trg1 = 1 Then
			' A new calculseul form is created and shown for each successful drop. The local
			' variable has the same name as its type, so the members below refer to this instance.
			Dim calculseul As New calculseul
			calculseul.Show()
			
			' Row 1 pairs the anchor's number with this tile's g number. operation chooses the
			' sign: 1 keeps the order, 2 and 4 put the larger value first, and 3 picks an order at
			' random. Any other value leaves the row's texts as the form had them.
			If operation = 1 Then
				calculseul.chiffre1.Text = chiffre2d
				calculseul.chiffre2.Text = chiffre1g
				calculseul.signe1.Text = "+"
			ElseIf operation = 2 Then
				' Example for subtraction: chiffre2d = 7 against chiffre1g = 2 shows 7 - 2, while
				' chiffre2d = 1 falls to Else and shows 2 - 1.
				If chiffre2d > chiffre1g Then
					calculseul.chiffre1.Text = chiffre2d
					calculseul.chiffre2.Text = chiffre1g
				Else
					calculseul.chiffre1.Text = chiffre1g
					calculseul.chiffre2.Text = chiffre2d
				End If
				calculseul.signe1.Text = "-"
			ElseIf operation = 3 Then
				Randomize()
				' Randomize reseeds from the system timer. Rnd returns a value from 0 up to but
				' not including 1, so Int(2 * Rnd() + 1) yields 1 or 2, and mul = 1 keeps the
				' anchor's number first.
				mul = Int((2 * Rnd()) + 1)
				If mul = 1 Then
					calculseul.chiffre1.Text = chiffre2d
					calculseul.chiffre2.Text = chiffre1g
				Else
					calculseul.chiffre1.Text = chiffre1g
					calculseul.chiffre2.Text = chiffre2d
				End If
				calculseul.signe1.Text = "x"
			ElseIf operation = 4 Then
				' Division uses the same larger-first order as subtraction, with a ":" sign.
				If chiffre2d > chiffre1g Then
					calculseul.chiffre1.Text = chiffre2d
					calculseul.chiffre2.Text = chiffre1g
				Else
					calculseul.chiffre1.Text = chiffre1g
					calculseul.chiffre2.Text = chiffre2d
				End If
				calculseul.signe1.Text = ":"
			End If
			
			
			' Row 2 is filled only when the right-hand neighbour was found, pairing its g number
			' with this tile's d number under the same operation rules.
			If trd1 = 1 Then
				If operation = 1 Then
					calculseul.chiffre3.Text = chiffre3g
					calculseul.chiffre4.Text = chiffre1d
					calculseul.signe2.Text = "+"
				ElseIf operation = 2 Then
					If chiffre3g > chiffre1d Then
						calculseul.chiffre3.Text = chiffre3g
						calculseul.chiffre4.Text = chiffre1d
					Else
						calculseul.chiffre3.Text = chiffre1d
						calculseul.chiffre4.Text = chiffre3g
					End If
					calculseul.signe2.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calculseul.chiffre3.Text = chiffre3g
						calculseul.chiffre4.Text = chiffre1d
					Else
						calculseul.chiffre3.Text = chiffre1d
						calculseul.chiffre4.Text = chiffre3g
					End If
					calculseul.signe2.Text = "x"
				ElseIf operation = 4 Then
					If chiffre3g > chiffre1d Then
						calculseul.chiffre3.Text = chiffre3g
						calculseul.chiffre4.Text = chiffre1d
					Else
						calculseul.chiffre3.Text = chiffre1d
						calculseul.chiffre4.Text = chiffre3g
					End If
					calculseul.signe2.Text = ":"
				End If
			End If
			
			' Row 3 pairs the lower neighbour's number with this tile's chiffre1b.
			If trh1 = 1 Then
				If operation = 1 Then
					calculseul.chiffre5.Text = chiffre4h
					calculseul.chiffre6.Text = chiffre1b
					calculseul.signe3.Text = "+"
				ElseIf operation = 2 Then
					If chiffre4h > chiffre1b Then
						calculseul.chiffre5.Text = chiffre4h
						calculseul.chiffre6.Text = chiffre1b
					Else
						calculseul.chiffre5.Text = chiffre1b
						calculseul.chiffre6.Text = chiffre4h
					End If
					calculseul.signe3.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calculseul.chiffre5.Text = chiffre4h
						calculseul.chiffre6.Text = chiffre1b
					Else
						calculseul.chiffre5.Text = chiffre1b
						calculseul.chiffre6.Text = chiffre4h
					End If
					calculseul.signe3.Text = "x"
				ElseIf operation = 4 Then
					If chiffre4h > chiffre1b Then
						calculseul.chiffre5.Text = chiffre4h
						calculseul.chiffre6.Text = chiffre1b
					Else
						calculseul.chiffre5.Text = chiffre1b
						calculseul.chiffre6.Text = chiffre4h
					End If
					calculseul.signe3.Text = ":"
				End If
			End If
			' Rows without a neighbour are blanked with "/" and their result box is disabled. Row
			' 1 is never blanked here, because this block runs only after an anchor was found.
			If trd1 = 0 Then
				calculseul.chiffre3.Text = "/"
				calculseul.chiffre4.Text = "/"
				calculseul.resultat2.Text = "/"
				calculseul.resultat2.Enabled = False
			End If
			If trh1 = 0 Then
				calculseul.chiffre5.Text = "/"
				calculseul.chiffre6.Text = "/"
				calculseul.resultat3.Text = "/"
				calculseul.resultat3.Enabled = False
			End If
			' When only row 1 is present, the total box is blanked and disabled as well.
			If trd1 = 0 And trh1 = 0 Then
				calculseul.total.Text = "/"
				
				calculseul.total.Enabled = False
			End If
			' When chiffremultiple is 1, m1 and m2 always receive nombrechiffre followed by " x".
			' The pairs m3/m4 and m5/m6 follow the same flags that decide whether rows 2 and 3
			' were filled.
			If chiffremultiple = 1 Then
				calculseul.m1.Text = nombrechiffre & " x"
				calculseul.m2.Text = nombrechiffre & " x"
				If trd1 = 1 Then
					calculseul.m3.Text = nombrechiffre & " x"
					calculseul.m4.Text = nombrechiffre & " x"
				End If
				If trh1 = 1 Then
					calculseul.m5.Text = nombrechiffre & " x"
					calculseul.m6.Text = nombrechiffre & " x"
				End If
			End If
		End If
		
		' Second attempt, reached only when no right-side anchor was found: the tile was dropped
		' to the left of a placed tile. Its Left must be within 10 pixels of the anchor's Left
		' minus 30, and the anchor is read on its g side.
		If trg1 = 0 Then
			For a = 1 To 61 Step 1
				For b = 2 To 6 Step 2
					'declarer le nom de chaque var et de chaque triangle
					triangle = "triangle" & CStr(a) & "_" & CStr(b)
					For Each ctrl In Me.Panel1.Controls
						If ctrl.Name = triangle Then
							
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - Me.triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()
								' a coté de l autre?
								If triangle7_3.Top - ctrl.Top <= 10 And triangle7_3.Top - ctrl.Top >= -10 And triangle7_3.Left - (ctrl.Left - 30) <= 10 And triangle7_3.Left - (ctrl.Left - 30) >= -10 Then
									'rouge ou rose ?
									If couleur = 2 Or couleur = 4 Then
										' Colour 2 or 4 is accepted. The number goes to chiffre2g,
										' the tile snaps 30 pixels left of the anchor and is
										' locked, and gauche is set to 1 only on this path.
										chiffre = "coul" & Mid(triangle, 9, 12) & "g" 'je donne la couleur du triangle
										chiffrage()   'je cherche le chiffre derriere le triangle
										chiffre2g = chiffreg
										triangle7_3.Top = ctrl.Top
										triangle7_3.Left = ctrl.Left - 30
										triangle7_3.Enabled = False
										trg2 = 1
										gauche = 1
									Else
										' position initiale
										triangle7_3.Top = triangle7_2.Top
										triangle7_3.Left = triangle7_2.Left
										' This rejection ends the handler before any form is
										' created or any count is added.
										Return
									End If
								End If
							End If
						End If
					Next 'ctrl
				Next  'b
			Next 'a
			If trg2 = 1 Then
				' Far-side neighbour: a tile exactly 30 pixels further left at the same top, read
				' on its d side and later paired with chiffre1g.
				For c = 1 To 61 Step 1
					For d = 2 To 6 Step 2
						'declarer le nom de chaque var et de chaque triangle
						triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
						For Each ctrl2 In Me.Panel1.Controls
							If ctrl2.Name = triangle2 Then
								
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									' a coté de l autre?
									If triangle7_3.Left - 30 = ctrl2.Left And triangle7_3.Top = ctrl2.Top Then
										'rouge ou rose ?
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'je donne la couleur du triangle
											chiffrage()   'je cherche le chiffre derriere le triangle
											chiffre3d = chiffred
											trd2 = 1
										Else
											' position initiale
											triangle7_3.Top = triangle7_2.Top
											triangle7_3.Left = triangle7_2.Left
											' je libere le triangle pour pour pouvoir recommencer
											triangle7_3.Enabled = True
											Return
										End If
									End If
								End If
							End If
						Next 'ctrl2
					Next  'd
				Next 'c
			End If
			If trg2 = 1 Then
				' This lower-neighbour check works the same way as in the first attempt and shares
				' chiffre4h with it.
				For f = 1 To 61 Step 1
					For g = 2 To 6 Step 2
						'declarer le nom de chaque var et de chaque triangle
						triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
						For Each ctrl3 In Me.Panel1.Controls
							If ctrl3.Name = triangle3 Then
								
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
									couleur_triangle()
									' a coté de l autre?
									If triangle7_3.Top + 53 = ctrl3.Top And triangle7_3.Left = ctrl3.Left Then
										'rouge ou rose ?
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "h" 'je donne la couleur du triangle
											chiffrage()   'je cherche le chiffre derriere le triangle
											chiffre4h = chiffreh
											trh2 = 1
										Else
											' position initiale
											triangle7_3.Top = triangle7_2.Top
											triangle7_3.Left = triangle7_2.Left
											triangle7_3.Enabled = True
											Return
										End If
									End If
								End If
							End If
						Next 'ctrl3
					Next  'g
				Next 'f
			End If
			
			' Same overlap guard as after the first attempt, now checked against the left-snapped
			' position.
			For h = 1 To 61 Step 1
				For i = 1 To 5 Step 2
					'declarer le nom de chaque var et de chaque triangle
					triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
					For Each ctrl4 In Me.Panel1.Controls
						If ctrl4.Name = triangle4 Then
							
							If ctrl4.Enabled = False Then
								If triangle7_3.Top = ctrl4.Top And triangle7_3.Left = ctrl4.Left And ctrl4.Name <> "triangle7_3" Then
									triangle7_3.Enabled = True
									triangle7_3.Top = triangle7_2.Top
									triangle7_3.Left = triangle7_2.Left
									triangle7_3.Enabled = True
									Return
								End If
							End If
						End If
					Next 'ctrl4
				Next  'i
			Next 'h
			If trg2 = 1 Then
				' Row 1 here pairs chiffre2g with this tile's chiffre1d, the mirror image of the
				' first attempt. The other rows follow the same operation rules.
				Dim calculseul As New calculseul
				calculseul.Show()
				
				If operation = 1 Then
					calculseul.chiffre1.Text = chiffre2g
					calculseul.chiffre2.Text = chiffre1d
					calculseul.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2g > chiffre1d Then
						calculseul.chiffre1.Text = chiffre2g
						calculseul.chiffre2.Text = chiffre1d
					Else
						calculseul.chiffre1.Text = chiffre1d
						calculseul.chiffre2.Text = chiffre2g
					End If
					calculseul.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calculseul.chiffre1.Text = chiffre2g
						calculseul.chiffre2.Text = chiffre1d
					Else
						calculseul.chiffre1.Text = chiffre1d
						calculseul.chiffre2.Text = chiffre2g
					End If
					calculseul.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2g > chiffre1d Then
						calculseul.chiffre1.Text = chiffre2g
						calculseul.chiffre2.Text = chiffre1d
					Else
						calculseul.chiffre1.Text = chiffre1d
						calculseul.chiffre2.Text = chiffre2g
					End If
					calculseul.signe1.Text = ":"
				End If
				
				
				' Row 2 uses the left neighbour's d number against chiffre1g.
				If trd2 = 1 Then
					If operation = 1 Then
						calculseul.chiffre3.Text = chiffre3d
						calculseul.chiffre4.Text = chiffre1g
						calculseul.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							calculseul.chiffre3.Text = chiffre3d
							calculseul.chiffre4.Text = chiffre1g
						Else
							calculseul.chiffre3.Text = chiffre1g
							calculseul.chiffre4.Text = chiffre3d
						End If
						calculseul.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calculseul.chiffre3.Text = chiffre3d
							calculseul.chiffre4.Text = chiffre1g
						Else
							calculseul.chiffre3.Text = chiffre1g
							calculseul.chiffre4.Text = chiffre3d
						End If
						calculseul.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							calculseul.chiffre3.Text = chiffre3d
							calculseul.chiffre4.Text = chiffre1g
						Else
							calculseul.chiffre3.Text = chiffre1g
							calculseul.chiffre4.Text = chiffre3d
						End If
						calculseul.signe2.Text = ":"
					End If
				End If
				
				If trh2 = 1 Then
					If operation = 1 Then
						calculseul.chiffre5.Text = chiffre4h
						calculseul.chiffre6.Text = chiffre1b
						calculseul.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4h > chiffre1b Then
							calculseul.chiffre5.Text = chiffre4h
							calculseul.chiffre6.Text = chiffre1b
						Else
							calculseul.chiffre5.Text = chiffre1b
							calculseul.chiffre6.Text = chiffre4h
						End If
						calculseul.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calculseul.chiffre5.Text = chiffre4h
							calculseul.chiffre6.Text = chiffre1b
						Else
							calculseul.chiffre5.Text = chiffre1b
							calculseul.chiffre6.Text = chiffre4h
						End If
						calculseul.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4h > chiffre1b Then
							calculseul.chiffre5.Text = chiffre4h
							calculseul.chiffre6.Text = chiffre1b
						Else
							calculseul.chiffre5.Text = chiffre1b
							calculseul.chiffre6.Text = chiffre4h
						End If
						calculseul.signe3.Text = ":"
					End If
				End If
				' Blanking follows trd2 and trh2 exactly as in the first attempt.
				If trd2 = 0 Then
					calculseul.chiffre3.Text = "/"
					calculseul.chiffre4.Text = "/"
					calculseul.resultat2.Text = "/"
					calculseul.resultat2.Enabled = False
				End If
				If trh2 = 0 Then
					calculseul.chiffre5.Text = "/"
					calculseul.chiffre6.Text = "/"
					calculseul.resultat3.Text = "/"
					calculseul.resultat3.Enabled = False
				End If
				If trd2 = 0 And trh2 = 0 Then
					calculseul.total.Text = "/"
					calculseul.total.Enabled = False
				End If
				' The label prefixes are gated on this attempt's flags.
				If chiffremultiple = 1 Then
					calculseul.m1.Text = nombrechiffre & " x"
					calculseul.m2.Text = nombrechiffre & " x"
					If trd2 = 1 Then
						calculseul.m3.Text = nombrechiffre & " x"
						calculseul.m4.Text = nombrechiffre & " x"
					End If
					If trh2 = 1 Then
						calculseul.m5.Text = nombrechiffre & " x"
						calculseul.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		' Third attempt, only when neither side placement worked: the tile was dropped above a
		' placed tile. The test on Top - ctrl.Top + 53 keeps Top near ctrl.Top - 53. For example,
		' an anchor at Top 206 accepts drops from 143 to 163 and snaps the tile to 153.
		If trg1 = 0 And trg2 = 0 Then
			For a = 1 To 61 Step 1
				For b = 2 To 6 Step 2
					'declarer le nom de chaque var et de chaque triangle
					triangle = "triangle" & CStr(a) & "_" & CStr(b)
					For Each ctrl In Me.Panel1.Controls
						If ctrl.Name = triangle Then
							
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - Me.triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
								couleur_triangle()
								' a coté de l autre?
								If triangle7_3.Top - ctrl.Top + 53 <= 10 And triangle7_3.Top - ctrl.Top + 53 >= -10 And triangle7_3.Left - ctrl.Left <= 10 And triangle7_3.Left - ctrl.Left >= -10 Then
									'rouge ou rose ?
									If couleur = 3 Or couleur = 4 Then
										' The anchor is read on its h side, with colour 3 or 4
										' accepted. Its number becomes chiffre2h, which is matched
										' with this tile's chiffre1b in row 1.
										chiffre = "coul" & Mid(triangle, 9, 12) & "h" 'je donne la couleur du triangle
										chiffrage()   'je cherche le chiffre derriere le triangle
										chiffre2h = chiffreh
										triangle7_3.Top = ctrl.Top - 53
										triangle7_3.Left = ctrl.Left
										triangle7_3.Enabled = False
										trg3 = 1
									Else
										' position initiale
										triangle7_3.Top = triangle7_2.Top
										triangle7_3.Left = triangle7_2.Left
										Return
									End If
								End If
							End If
						End If
					Next 'ctrl
				Next  'b
			Next 'a
			If trg3 = 1 Then
				' Side neighbours of the raised tile: the left one is read on its d side and the
				' right one on its g side, and both set the same flag trd3.
				For c = 1 To 61 Step 1
					For d = 2 To 6 Step 2
						'declarer le nom de chaque var et de chaque triangle
						triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
						For Each ctrl2 In Me.Panel1.Controls
							If ctrl2.Name = triangle2 Then
								
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									' a coté de l autre?
									If triangle7_3.Left - 30 = ctrl2.Left And triangle7_3.Top = ctrl2.Top Then
										'rouge ou rose ?
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'je donne la couleur du triangle
											chiffrage()   'je cherche le chiffre derriere le triangle
											chiffre3d = chiffred
											trd3 = 1
										Else
											' position initiale
											triangle7_3.Top = triangle7_2.Top
											triangle7_3.Left = triangle7_2.Left
											' je libere le triangle pour pour pouvoir recommencer
											triangle7_3.Enabled = True
											Return
										End If
									End If
								End If
							End If
						Next 'ctrl2
					Next  'd
				Next 'c
			End If
			If trg3 = 1 Then
				' Right neighbour check: a tile exactly 30 pixels to the right at the same top,
				' with colour 2 or 4 accepted.
				For f = 1 To 61 Step 1
					For g = 2 To 6 Step 2
						'declarer le nom de chaque var et de chaque triangle
						triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
						For Each ctrl3 In Me.Panel1.Controls
							If ctrl3.Name = triangle3 Then
								
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()
									' a coté de l autre?
									If triangle7_3.Left + 30 = ctrl3.Left And triangle7_3.Top = ctrl3.Top Then
										'rouge ou rose ?
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g" 'je donne la couleur du triangle
											chiffrage()   'je cherche le chiffre derriere le triangle
											chiffre3g = chiffreg
											trd3 = 1
										Else
											' position initiale
											triangle7_3.Top = triangle7_2.Top
											triangle7_3.Left = triangle7_2.Left
											triangle7_3.Enabled = True
											Return
										End If
									End If
								End If
							End If
						Next 'ctrl3
					Next  'g
				Next 'f
			End If
			
			' Overlap guard against the raised position.
			For h = 1 To 61 Step 1
				For i = 1 To 5 Step 2
					'declarer le nom de chaque var et de chaque triangle
					triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
					For Each ctrl4 In Me.Panel1.Controls
						If ctrl4.Name = triangle4 Then
							
							If ctrl4.Enabled = False Then
								If triangle7_3.Top = ctrl4.Top And triangle7_3.Left = ctrl4.Left And ctrl4.Name <> "triangle7_3" Then
									triangle7_3.Enabled = True
									triangle7_3.Top = triangle7_2.Top
									triangle7_3.Left = triangle7_2.Left
									triangle7_3.Enabled = True
									Return
								End If
							End If
						End If
					Next 'ctrl4
				Next  'i
			Next 'h
			If trg3 = 1 Then
				' Form filling for the third attempt: row 1 pairs chiffre2h with chiffre1b, and
				' row 2 pairs chiffre3d with chiffre1g.
				Dim calculseul As New calculseul
				calculseul.Show()
				
				If operation = 1 Then
					calculseul.chiffre1.Text = chiffre2h
					calculseul.chiffre2.Text = chiffre1b
					calculseul.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2h > chiffre1b Then
						calculseul.chiffre1.Text = chiffre2h
						calculseul.chiffre2.Text = chiffre1b
					Else
						calculseul.chiffre1.Text = chiffre1b
						calculseul.chiffre2.Text = chiffre2h
					End If
					calculseul.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calculseul.chiffre1.Text = chiffre2h
						calculseul.chiffre2.Text = chiffre1b
					Else
						calculseul.chiffre1.Text = chiffre1b
						calculseul.chiffre2.Text = chiffre2h
					End If
					calculseul.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2h > chiffre1b Then
						calculseul.chiffre1.Text = chiffre2h
						calculseul.chiffre2.Text = chiffre1b
					Else
						calculseul.chiffre1.Text = chiffre1b
						calculseul.chiffre2.Text = chiffre2h
					End If
					calculseul.signe1.Text = ":"
				End If
				
				
				If trd3 = 1 Then
					If operation = 1 Then
						calculseul.chiffre3.Text = chiffre3d
						calculseul.chiffre4.Text = chiffre1g
						calculseul.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							calculseul.chiffre3.Text = chiffre3d
							calculseul.chiffre4.Text = chiffre1g
						Else
							calculseul.chiffre3.Text = chiffre1g
							calculseul.chiffre4.Text = chiffre3d
						End If
						calculseul.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calculseul.chiffre3.Text = chiffre3d
							calculseul.chiffre4.Text = chiffre1g
						Else
							calculseul.chiffre3.Text = chiffre1g
							calculseul.chiffre4.Text = chiffre3d
						End If
						calculseul.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							calculseul.chiffre3.Text = chiffre3d
							calculseul.chiffre4.Text = chiffre1g
						Else
							calculseul.chiffre3.Text = chiffre1g
							calculseul.chiffre4.Text = chiffre3d
						End If
						calculseul.signe2.Text = ":"
					End If
				End If
				If trh3 = 1 Then
					If operation = 1 Then
						calculseul.chiffre5.Text = chiffre4h
						calculseul.chiffre6.Text = chiffre1b
						calculseul.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4h > chiffre1b Then
							calculseul.chiffre5.Text = chiffre4h
							calculseul.chiffre6.Text = chiffre1b
						Else
							calculseul.chiffre5.Text = chiffre1b
							calculseul.chiffre6.Text = chiffre4h
						End If
						calculseul.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calculseul.chiffre5.Text = chiffre4h
							calculseul.chiffre6.Text = chiffre1b
						Else
							calculseul.chiffre5.Text = chiffre1b
							calculseul.chiffre6.Text = chiffre4h
						End If
						calculseul.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4h > chiffre1b Then
							calculseul.chiffre5.Text = chiffre4h
							calculseul.chiffre6.Text = chiffre1b
						Else
							calculseul.chiffre5.Text = chiffre1b
							calculseul.chiffre6.Text = chiffre4h
						End If
						calculseul.signe3.Text = ":"
					End If
				End If
				' Rows without a matched neighbour are blanked as in the other attempts.
				If trd3 = 0 Then
					calculseul.chiffre3.Text = "/"
					calculseul.chiffre4.Text = "/"
					calculseul.resultat2.Text = "/"
					calculseul.resultat2.Enabled = False
				End If
				If trh3 = 0 Then
					calculseul.chiffre5.Text = "/"
					calculseul.chiffre6.Text = "/"
					calculseul.resultat3.Text = "/"
					calculseul.resultat3.Enabled = False
				End If
				If trd3 = 0 And trh3 = 0 Then
					calculseul.total.Text = "/"
					calculseul.total.Enabled = False
				End If
				If chiffremultiple = 1 Then
					calculseul.m1.Text = nombrechiffre & " x"
					calculseul.m2.Text = nombrechiffre & " x"
					If trd3 = 1 Then
						calculseul.m3.Text = nombrechiffre & " x"
						calculseul.m4.Text = nombrechiffre & " x"
					End If
					If trh3 = 1 Then
						calculseul.m5.Text = nombrechiffre & " x"
						calculseul.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
			
		End If
		' At most one of the three attempt flags can be 1, because each later attempt runs only
		' while the earlier flags are 0. A successful drop therefore adds exactly one to
		' compteurtriangle, which is shown in compteur.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = CStr(compteurtriangle)
		End If
		' If no attempt found an anchor, the tile goes back to triangle7_2's position. It is not
		' locked during such a drop.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			' position initiale
			triangle7_3.Top = triangle7_2.Top
			triangle7_3.Left = triangle7_2.Left
		End If
		
	End Sub
End Class
