' Handles the release of a draggable triangle tile on the play panel. It tries to snap the tile
' next to an already placed tile, checks the colour codes of the edges that touch, and opens a
' calculseul exercise form built from the numbers on those edges. Three placements are tried in
' order: to the right of a placed tile, then to its left, then above it, and each later one runs
' only if no earlier one snapped. Each colour or number lookup goes through shared fields: a name
' is put in couleur1 or chiffre, couleur_triangle or chiffrage is called, and couleur or
' chiffred/chiffreg/chiffreh is read straight after, so that set-call-read order must be kept. A
' rejected placement puts the tile back at triangle45_2's position and leaves before any form or
' counter update.
Option Strict Off
Option Explicit On
Partial Public Class jeua4
	Inherits System.Windows.Forms.Form
	
	
	Private Sub triangle45_3_MouseUpEvent(eventSender As Object, eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_3.MouseUpEvent
		' The right button swaps this tile for triangle45_4, and the left button ends the drag.
		' The placement check below does not run after a right release.
		If eventArgs.button = 2 Then
			' Only visibility is swapped; triangle45_4 keeps whatever position it already has, and
			' BringToFront raises it above overlapping controls in the panel's z-order.
			triangle45_3.Visible = False
			triangle45_4.Visible = True
			triangle45_4.BringToFront()
			Exit Sub
		End If
		' Any button other than 1 or 2 also falls through to the placement checks, with _mouseDown
		' left as it was.
		If eventArgs.button = 1 Then
			_mouseDown = False
		End If
		' All nine flags start at 0 on every release: trg1, trg2 and trg3 record which placement
		' snapped, and the trd and trh flags record whether a side or lower neighbour was also
		' found, which decides the rows of the exercise form.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		' Fixed numbers of this tile; chiffre1g, chiffre1d and chiffre1b are each paired with one
		' looked-up neighbour number in the exercise rows below.
		chiffre1g = 2
		chiffre1d = 2
		chiffre1b = 8
		
		' Placement to the right of an anchor: each name triangleA_B with A from 1 to 61 and even
		' B is looked up in Panel1, and names with no control are simply never matched, so each of
		' the 183 candidate names costs a full scan of the panel.
		For a = 1 To 61
			For b = 2 To 6 Step 2
				triangle = "triangle" & a & "_" & b
				For	Each ctrl In Me.Panel1.Controls
					If ctrl.Name = triangle Then
						' Only placed (disabled) tiles qualify, and only those whose Top is above
						' socle1 by more than one tile height; e.g. with socle1.Top 500 and
						' triangle1_1.Height 53 the anchor needs a Top below 447.
						If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
							' Mid from position 9 skips the eight letters of "triangle", so
							' triangle7_2 gives coul7_2d; couleur_triangle takes its input from
							' couleur1 and the result is read from couleur.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()
							' The snap window is ±10 pixels around the spot 30 to the right of the
							' anchor: a tile at Top 105, Left 148 against an anchor at Top 100,
							' Left 120 gives differences 5 and -2, so it snaps to Top 100, Left
							' 150.
							If triangle45_3.Top - ctrl.Top <= 10 And triangle45_3.Top - ctrl.Top >= - 10 And triangle45_3.Left - (ctrl.Left + 30) <= 10 And triangle45_3.Left - (ctrl.Left + 30) >= - 10 Then
								' Only colour codes 1 and 4 are accepted on this edge; any other
								' code inside the window sends the tile back at once, even if a
								' later anchor in the scan would have fitted.
								If couleur = 1 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									' chiffrage takes the name from chiffre and the code reads
									' chiffred right after, so chiffre must be set first.
									Call chiffrage()
									chiffre2d = chiffred
									' Snapping to the exact offset is what lets the neighbour
									' searches below, which use exact equality, find their tiles.
									triangle45_3.Top = ctrl.Top
									triangle45_3.Left = ctrl.Left + 30
									' Disabling marks the tile as placed, which is what these
									' loops test to recognise a placed tile; every later check
									' that undoes the snap sets it back to True.
									triangle45_3.Enabled = False
									trg1 = 1
								Else
									triangle45_3.Top = triangle45_2.Top
									triangle45_3.Left = triangle45_2.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next ctrl
			Next b
		Next a
		
		' With the tile snapped, look for a placed tile exactly 30 to its right on the same Top;
		' its "g" edge must have code 1 to 4, otherwise the snap is undone.
		If trg1 = 1 Then
			For c = 1 To 61
				For d = 2 To 6 Step 2
					triangle2 = "triangle" & c & "_" & d
					For	Each ctrl2 In Me.Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								If triangle45_3.Left + 30 = ctrl2.Left And triangle45_3.Top = ctrl2.Top Then
									If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										Call chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										triangle45_3.Top = triangle45_2.Top
										triangle45_3.Left = triangle45_2.Left
										triangle45_3.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl2
				Next d
			Next c
		End If
		
		' Same search one row down: a placed tile exactly 53 below with the same Left, whose "h"
		' edge must have code 2 or 4.
		If trg1 = 1 Then
			For f = 1 To 61
				For g = 2 To 6 Step 2
					triangle3 = "triangle" & f & "_" & g
					For	Each ctrl3 In Me.Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								couleur_triangle()
								If triangle45_3.Top + 53 = ctrl3.Top And triangle45_3.Left = ctrl3.Left Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
										Call chiffrage()
										chiffre4h = chiffreh
										trh1 = 1
									Else
										triangle45_3.Top = triangle45_2.Top
										triangle45_3.Left = triangle45_2.Left
										triangle45_3.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl3
				Next g
			Next f
		End If
		
		' Overlap check against placed tiles with odd suffixes 1, 3 and 5, run even when nothing
		' snapped; the name test is needed because triangle45_3 has suffix 3 and, once snapped and
		' disabled, would match its own position.
		For h = 1 To 61
			For i = 1 To 5 Step 2
				triangle4 = "triangle" & h & "_" & i
				For	Each ctrl4 In Me.Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							
							If triangle45_3.Top = ctrl4.Top And triangle45_3.Left = ctrl4.Left And ctrl4.Name <> "triangle45_3" Then
								triangle45_3.Enabled = True
								triangle45_3.Top = triangle45_2.Top
								triangle45_3.Left = triangle45_2.Left
								triangle45_3.Enabled = True
								' Leaving here skips the exercise form and the counter even though
								' trg1 may already be 1.
								Exit Sub
							End If
						End If
					End If
				Next ctrl4
			Next i
		Next h
		
		' Show is modeless, so execution continues and fills the labels after the form appears;
		' each successful release creates a separate form.
		If trg1 = 1 Then
			Dim calculseul1 As New calculseul
			calculseul1.Show()
			' Row one pairs the anchor's number with chiffre1g: operation 1 keeps that order, 2
			' and 4 put the value that compares greater first (chiffre1g first on a tie), 3 picks
			' the order at random, and any other value leaves row one as the form created it.
			If operation = 1 Then
				calculseul1.chiffre1.Text = chiffre2d
				calculseul1.chiffre2.Text = chiffre1g
				calculseul1.signe1.Text = "+"
			ElseIf operation = 2 Then
				If chiffre2d > chiffre1g Then
					calculseul1.chiffre1.Text = chiffre2d
					calculseul1.chiffre2.Text = chiffre1g
				Else
					calculseul1.chiffre1.Text = chiffre1g
					calculseul1.chiffre2.Text = chiffre2d
				End If
				calculseul1.signe1.Text = "-"
			ElseIf operation = 3 Then 
				' Randomize without an argument reseeds from the system timer before each draw.
				Randomize()
				' Rnd returns a value in [0,1), so 2 * Rnd() + 1 lies in [1,3) and Int gives 1 or
				' 2; e.g. Rnd 0.7 gives 2.4, then 2, which puts chiffre1g first.
				mul = Int(2 * Rnd() + 1)
				If mul = 1 Then
					calculseul1.chiffre1.Text = chiffre2d
					calculseul1.chiffre2.Text = chiffre1g
				Else
					calculseul1.chiffre1.Text = chiffre1g
					calculseul1.chiffre2.Text = chiffre2d
				End If
				calculseul1.signe1.Text = "x"
			ElseIf operation = 4 Then 
				If chiffre2d > chiffre1g Then
					calculseul1.chiffre1.Text = chiffre2d
					calculseul1.chiffre2.Text = chiffre1g
				Else
					calculseul1.chiffre1.Text = chiffre1g
					calculseul1.chiffre2.Text = chiffre2d
				End If
				calculseul1.signe1.Text = ":"
			End If
			
			' Row two pairs the right-hand neighbour's chiffre3g with this tile's chiffre1d, under
			' the same operation rules as row one.
			If trd1 = 1 Then
				If operation = 1 Then
					calculseul1.chiffre3.Text = chiffre3g
					calculseul1.chiffre4.Text = chiffre1d
					calculseul1.signe2.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre3g > chiffre1d Then
						calculseul1.chiffre3.Text = chiffre3g
						calculseul1.chiffre4.Text = chiffre1d
					Else
						calculseul1.chiffre3.Text = chiffre1d
						calculseul1.chiffre4.Text = chiffre3g
					End If
					calculseul1.signe2.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						calculseul1.chiffre3.Text = chiffre3g
						calculseul1.chiffre4.Text = chiffre1d
					Else
						calculseul1.chiffre3.Text = chiffre1d
						calculseul1.chiffre4.Text = chiffre3g
					End If
					calculseul1.signe2.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre3g > chiffre1d Then
						calculseul1.chiffre3.Text = chiffre3g
						calculseul1.chiffre4.Text = chiffre1d
					Else
						calculseul1.chiffre3.Text = chiffre1d
						calculseul1.chiffre4.Text = chiffre3g
					End If
					calculseul1.signe2.Text = ":"
				End If
			End If
			' Row three pairs the lower neighbour's chiffre4h with chiffre1b.
			If trh1 = 1 Then
				If operation = 1 Then
					calculseul1.chiffre5.Text = chiffre4h
					calculseul1.chiffre6.Text = chiffre1b
					calculseul1.signe3.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre4h > chiffre1b Then
						calculseul1.chiffre5.Text = chiffre4h
						calculseul1.chiffre6.Text = chiffre1b
					Else
						calculseul1.chiffre5.Text = chiffre1b
						calculseul1.chiffre6.Text = chiffre4h
					End If
					calculseul1.signe3.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						calculseul1.chiffre5.Text = chiffre4h
						calculseul1.chiffre6.Text = chiffre1b
					Else
						calculseul1.chiffre5.Text = chiffre1b
						calculseul1.chiffre6.Text = chiffre4h
					End If
					calculseul1.signe3.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre4h > chiffre1b Then
						calculseul1.chiffre5.Text = chiffre4h
						calculseul1.chiffre6.Text = chiffre1b
					Else
						calculseul1.chiffre5.Text = chiffre1b
						calculseul1.chiffre6.Text = chiffre4h
					End If
					calculseul1.signe3.Text = ":"
				End If
			End If
			' A row with no neighbour shows "/" and its answer box is disabled; the total box is
			' disabled only when both extra rows are missing.
			If trd1 = 0 Then
				calculseul1.chiffre3.Text = "/"
				calculseul1.chiffre4.Text = "/"
				calculseul1.resultat2.Text = "/"
				calculseul1.resultat2.Enabled = False
			End If
			If trh1 = 0 Then
				calculseul1.chiffre5.Text = "/"
				calculseul1.chiffre6.Text = "/"
				calculseul1.resultat3.Text = "/"
				calculseul1.resultat3.Enabled = False
			End If
			If trd1 = 0 And trh1 = 0 Then
				calculseul1.total.Text = "/"
				calculseul1.total.Enabled = False
			End If
			' When chiffremultiple is 1, each filled operand gets a nombrechiffre & " x" prefix
			' label, m1 to m6 in operand order, and rows shown as "/" get none.
			If chiffremultiple = 1 Then
				calculseul1.m1.Text = nombrechiffre & " x"
				calculseul1.m2.Text = nombrechiffre & " x"
				If trd1 = 1 Then
					calculseul1.m3.Text = nombrechiffre & " x"
					calculseul1.m4.Text = nombrechiffre & " x"
				End If
				If trh1 = 1 Then
					calculseul1.m5.Text = nombrechiffre & " x"
					calculseul1.m6.Text = nombrechiffre & " x"
				End If
			End If
		End If
		
		
		
		
		' Placement to the left of an anchor, tried only when the right placement did not snap:
		' the window is ±10 pixels around the spot 30 left of the anchor, and the anchor's "g"
		' edge must have code 1 to 4.
		If trg1 = 0 Then
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For	Each ctrl In Me.Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()
								If triangle45_3.Top - ctrl.Top <= 10 And triangle45_3.Top - ctrl.Top >= - 10 And triangle45_3.Left - (ctrl.Left - 30) <= 10 And triangle45_3.Left - (ctrl.Left - 30) >= - 10 Then
									If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										Call chiffrage()
										chiffre2g = chiffreg
										triangle45_3.Top = ctrl.Top
										triangle45_3.Left = ctrl.Left - 30
										triangle45_3.Enabled = False
										trg2 = 1
										gauche = 1
									Else
										triangle45_3.Top = triangle45_2.Top
										triangle45_3.Left = triangle45_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			
			' The side neighbour is searched exactly 30 to the left, on the far side from the
			' anchor, and its "d" edge must be 1 or 4.
			If trg2 = 1 Then
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For	Each ctrl2 In Me.Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle45_3.Left - 30 = ctrl2.Left And triangle45_3.Top = ctrl2.Top Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											Call chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle45_3.Top = triangle45_2.Top
											triangle45_3.Left = triangle45_2.Left
											triangle45_3.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl2
					Next d
				Next c
			End If
			
			' Lower neighbour search, as for the right placement; chiffre4h is shared by every
			' placement.
			If trg2 = 1 Then
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For	Each ctrl3 In Me.Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
									couleur_triangle()
									If triangle45_3.Top + 53 = ctrl3.Top And triangle45_3.Left = ctrl3.Left Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
											Call chiffrage()
											chiffre4h = chiffreh
											trh2 = 1
										Else
											triangle45_3.Top = triangle45_2.Top
											triangle45_3.Left = triangle45_2.Left
											triangle45_3.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If
			
			' The overlap check is repeated because the snap above may have moved the tile onto
			' another one.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For	Each ctrl4 In Me.Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								
								If triangle45_3.Top = ctrl4.Top And triangle45_3.Left = ctrl4.Left And ctrl4.Name <> "triangle45_3" Then
									triangle45_3.Enabled = True
									triangle45_3.Top = triangle45_2.Top
									triangle45_3.Left = triangle45_2.Left
									triangle45_3.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h
			
			' Row one pairs the anchor's chiffre2g with chiffre1d and row two pairs chiffre3d with
			' chiffre1g, the reverse of the right placement, while row three matches it.
			If trg2 = 1 Then
				Dim calculseul2 As New calculseul
				calculseul2.Show()
				If operation = 1 Then
					calculseul2.chiffre1.Text = chiffre2g
					calculseul2.chiffre2.Text = chiffre1d
					calculseul2.signe1.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre2g > chiffre1d Then
						calculseul2.chiffre1.Text = chiffre2g
						calculseul2.chiffre2.Text = chiffre1d
					Else
						calculseul2.chiffre1.Text = chiffre1d
						calculseul2.chiffre2.Text = chiffre2g
					End If
					calculseul2.signe1.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						calculseul2.chiffre1.Text = chiffre2g
						calculseul2.chiffre2.Text = chiffre1d
					Else
						calculseul2.chiffre1.Text = chiffre1d
						calculseul2.chiffre2.Text = chiffre2g
					End If
					calculseul2.signe1.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre2g > chiffre1d Then
						calculseul2.chiffre1.Text = chiffre2g
						calculseul2.chiffre2.Text = chiffre1d
					Else
						calculseul2.chiffre1.Text = chiffre1d
						calculseul2.chiffre2.Text = chiffre2g
					End If
					calculseul2.signe1.Text = ":"
				End If
				If trd2 = 1 Then
					If operation = 1 Then
						calculseul2.chiffre3.Text = chiffre3d
						calculseul2.chiffre4.Text = chiffre1g
						calculseul2.signe2.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre3d > chiffre1g Then
							calculseul2.chiffre3.Text = chiffre3d
							calculseul2.chiffre4.Text = chiffre1g
						Else
							calculseul2.chiffre3.Text = chiffre1g
							calculseul2.chiffre4.Text = chiffre3d
						End If
						calculseul2.signe2.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							calculseul2.chiffre3.Text = chiffre3d
							calculseul2.chiffre4.Text = chiffre1g
						Else
							calculseul2.chiffre3.Text = chiffre1g
							calculseul2.chiffre4.Text = chiffre3d
						End If
						calculseul2.signe2.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre3d > chiffre1g Then
							calculseul2.chiffre3.Text = chiffre3d
							calculseul2.chiffre4.Text = chiffre1g
						Else
							calculseul2.chiffre3.Text = chiffre1g
							calculseul2.chiffre4.Text = chiffre3d
						End If
						calculseul2.signe2.Text = ":"
					End If
				End If
				If trh2 = 1 Then
					If operation = 1 Then
						calculseul2.chiffre5.Text = chiffre4h
						calculseul2.chiffre6.Text = chiffre1b
						calculseul2.signe3.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre4h > chiffre1b Then
							calculseul2.chiffre5.Text = chiffre4h
							calculseul2.chiffre6.Text = chiffre1b
						Else
							calculseul2.chiffre5.Text = chiffre1b
							calculseul2.chiffre6.Text = chiffre4h
						End If
						calculseul2.signe3.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							calculseul2.chiffre5.Text = chiffre4h
							calculseul2.chiffre6.Text = chiffre1b
						Else
							calculseul2.chiffre5.Text = chiffre1b
							calculseul2.chiffre6.Text = chiffre4h
						End If
						calculseul2.signe3.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre4h > chiffre1b Then
							calculseul2.chiffre5.Text = chiffre4h
							calculseul2.chiffre6.Text = chiffre1b
						Else
							calculseul2.chiffre5.Text = chiffre1b
							calculseul2.chiffre6.Text = chiffre4h
						End If
						calculseul2.signe3.Text = ":"
					End If
				End If
				If trd2 = 0 Then
					calculseul2.chiffre3.Text = "/"
					calculseul2.chiffre4.Text = "/"
					calculseul2.resultat2.Text = "/"
					calculseul2.resultat2.Enabled = False
				End If
				If trh2 = 0 Then
					calculseul2.chiffre5.Text = "/"
					calculseul2.chiffre6.Text = "/"
					calculseul2.resultat3.Text = "/"
					calculseul2.resultat3.Enabled = False
				End If
				If trd2 = 0 And trh2 = 0 Then
					calculseul2.total.Text = "/"
					calculseul2.total.Enabled = False
				End If
				If chiffremultiple = 1 Then
					calculseul2.m1.Text = nombrechiffre & " x"
					calculseul2.m2.Text = nombrechiffre & " x"
					If trd2 = 1 Then
						calculseul2.m3.Text = nombrechiffre & " x"
						calculseul2.m4.Text = nombrechiffre & " x"
					End If
					If trh2 = 1 Then
						calculseul2.m5.Text = nombrechiffre & " x"
						calculseul2.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		
		
		' Placement above an anchor, tried only when neither side placement snapped; the anchor's
		' "h" edge must have code 2 or 4.
		If trg1 = 0 And trg2 = 0 Then
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For	Each ctrl In Me.Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
								couleur_triangle()
								' The window is ±10 pixels around the spot 53 above the anchor:
								' anchor Top 200 and tile Top 150 give 150 - 200 + 53 = 3, so the
								' tile snaps to Top 147 with the anchor's Left.
								If triangle45_3.Top - ctrl.Top + 53 <= 10 And triangle45_3.Top - ctrl.Top + 53 >= - 10 And triangle45_3.Left - ctrl.Left <= 10 And triangle45_3.Left - ctrl.Left >= - 10 Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "h"
										Call chiffrage()
										chiffre2h = chiffreh
										triangle45_3.Top = ctrl.Top - 53
										triangle45_3.Left = ctrl.Left
										triangle45_3.Enabled = False
										trg3 = 1
									Else
										triangle45_3.Top = triangle45_2.Top
										triangle45_3.Left = triangle45_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			
			' Side neighbours of the raised tile: one exactly 30 to the left whose "d" edge must
			' be 1 or 4, then one exactly 30 to the right whose "g" edge must be 1 to 4; both set
			' trd3.
			If trg3 = 1 Then
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For	Each ctrl2 In Me.Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle45_3.Left - 30 = ctrl2.Left And triangle45_3.Top = ctrl2.Top Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											Call chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle45_3.Top = triangle45_2.Top
											triangle45_3.Left = triangle45_2.Left
											triangle45_3.Enabled = True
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
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For	Each ctrl3 In Me.Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()
									If triangle45_3.Left + 30 = ctrl3.Left And triangle45_3.Top = ctrl3.Top Then
										If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
											Call chiffrage()
											chiffre3g = chiffreg
											trd3 = 1
										Else
											triangle45_3.Top = triangle45_2.Top
											triangle45_3.Left = triangle45_2.Left
											triangle45_3.Enabled = True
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
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For	Each ctrl4 In Me.Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								
								If triangle45_3.Top = ctrl4.Top And triangle45_3.Left = ctrl4.Left And ctrl4.Name <> "triangle45_3" Then
									triangle45_3.Enabled = True
									triangle45_3.Top = triangle45_2.Top
									triangle45_3.Left = triangle45_2.Left
									triangle45_3.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h
			
			' Row one pairs the anchor's chiffre2h with chiffre1b, and row two uses chiffre3d with
			' chiffre1g.
			If trg3 = 1 Then
				Dim calculseul3 As New calculseul
				calculseul3.Show()
				If operation = 1 Then
					calculseul3.chiffre1.Text = chiffre2h
					calculseul3.chiffre2.Text = chiffre1b
					calculseul3.signe1.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre2h > chiffre1b Then
						calculseul3.chiffre1.Text = chiffre2h
						calculseul3.chiffre2.Text = chiffre1b
					Else
						calculseul3.chiffre1.Text = chiffre1b
						calculseul3.chiffre2.Text = chiffre2h
					End If
					calculseul3.signe1.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						calculseul3.chiffre1.Text = chiffre2h
						calculseul3.chiffre2.Text = chiffre1b
					Else
						calculseul3.chiffre1.Text = chiffre1b
						calculseul3.chiffre2.Text = chiffre2h
					End If
					calculseul3.signe1.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre2h > chiffre1b Then
						calculseul3.chiffre1.Text = chiffre2h
						calculseul3.chiffre2.Text = chiffre1b
					Else
						calculseul3.chiffre1.Text = chiffre1b
						calculseul3.chiffre2.Text = chiffre2h
					End If
					calculseul3.signe1.Text = ":"
				End If
				
				If trd3 = 1 Then
					If operation = 1 Then
						calculseul3.chiffre3.Text = chiffre3d
						calculseul3.chiffre4.Text = chiffre1g
						calculseul3.signe2.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre3d > chiffre1g Then
							calculseul3.chiffre3.Text = chiffre3d
							calculseul3.chiffre4.Text = chiffre1g
						Else
							calculseul3.chiffre3.Text = chiffre1g
							calculseul3.chiffre4.Text = chiffre3d
						End If
						calculseul3.signe2.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							calculseul3.chiffre3.Text = chiffre3d
							calculseul3.chiffre4.Text = chiffre1g
						Else
							calculseul3.chiffre3.Text = chiffre1g
							calculseul3.chiffre4.Text = chiffre3d
						End If
						calculseul3.signe2.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre3d > chiffre1g Then
							calculseul3.chiffre3.Text = chiffre3d
							calculseul3.chiffre4.Text = chiffre1g
						Else
							calculseul3.chiffre3.Text = chiffre1g
							calculseul3.chiffre4.Text = chiffre3d
						End If
						calculseul3.signe2.Text = ":"
					End If
				End If
				If trh3 = 1 Then
					If operation = 1 Then
						calculseul3.chiffre5.Text = chiffre4h
						calculseul3.chiffre6.Text = chiffre1b
						calculseul3.signe3.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre4h > chiffre1b Then
							calculseul3.chiffre5.Text = chiffre4h
							calculseul3.chiffre6.Text = chiffre1b
						Else
							calculseul3.chiffre5.Text = chiffre1b
							calculseul3.chiffre6.Text = chiffre4h
						End If
						calculseul3.signe3.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							calculseul3.chiffre5.Text = chiffre4h
							calculseul3.chiffre6.Text = chiffre1b
						Else
							calculseul3.chiffre5.Text = chiffre1b
							calculseul3.chiffre6.Text = chiffre4h
						End If
						calculseul3.signe3.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre4h > chiffre1b Then
							calculseul3.chiffre5.Text = chiffre4h
							calculseul3.chiffre6.Text = chiffre1b
						Else
							calculseul3.chiffre5.Text = chiffre1b
							calculseul3.chiffre6.Text = chiffre4h
						End If
						calculseul3.signe3.Text = ":"
					End If
				End If
				' Blanking follows the same rules as the other two forms.
				If trd3 = 0 Then
					calculseul3.chiffre3.Text = "/"
					calculseul3.chiffre4.Text = "/"
					calculseul3.resultat2.Text = "/"
					calculseul3.resultat2.Enabled = False
				End If
				If trh3 = 0 Then
					calculseul3.chiffre5.Text = "/"
					calculseul3.chiffre6.Text = "/"
					calculseul3.resultat3.Text = "/"
					calculseul3.resultat3.Enabled = False
				End If
				If trd3 = 0 And trh3 = 0 Then
					calculseul3.total.Text = "/"
					calculseul3.total.Enabled = False
				End If
				If chiffremultiple = 1 Then
					calculseul3.m1.Text = nombrechiffre & " x"
					calculseul3.m2.Text = nombrechiffre & " x"
					If trd3 = 1 Then
						calculseul3.m3.Text = nombrechiffre & " x"
						calculseul3.m4.Text = nombrechiffre & " x"
					End If
					If trh3 = 1 Then
						calculseul3.m5.Text = nombrechiffre & " x"
						calculseul3.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		' Each successful snap adds one to compteurtriangle and shows it in compteur; releases
		' that returned early never get here.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
		' A release that matched no anchor window sends the tile back to triangle45_2's position.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle45_3.Top = triangle45_2.Top
			triangle45_3.Left = triangle45_2.Left
		End If
	End Sub
End Class
