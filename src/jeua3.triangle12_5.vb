' Handles the mouse release of the draggable triangle12_5 piece in Panel1. It tries to snap the
' piece beside or above an already placed (disabled) triangle, checks every edge it then touches,
' and opens a calculseul form with one calculation per touching edge pair. Three placement cases
' are tried in order: right of a placed piece, left of one, then above one; each later case runs
' only if no earlier one snapped. Each check puts a name in couleur1 before calling
' couleur_triangle and testing couleur, then puts a name in chiffre before calling chiffrage and
' reading chiffred, chiffreg or chiffreh. A rejected edge, an overlap or a failure to snap sends
' the piece back to triangle12_2's position, while an accepted placement raises the counter shown
' in compteur.
Option Strict Off
Option Explicit On
Partial Public Class jeua3
	Inherits System.Windows.Forms.Form
	Private Sub triangle12_5_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_5.MouseUpEvent
		' The button code is read as a Short, where 1 is the left button and 2 the right. With any
		' other value both tests below are skipped, the placement logic still runs, and _mouseDown
		' is left unchanged.
		Dim Button As Short = eventArgs.button
		
		
		' Each case block below creates its own calculseul form. At most one is created per
		' release, because each later case needs the earlier trg flags to still be 0.
		Dim calculo As calculseul
		Dim calcul As calculseul
		Dim calcule As calculseul
		
		' The right button swaps visibility to triangle12_6 without moving anything. The placement
		' checks below do not act on triangle12_5.
		If Button = 2 Then
			triangle12_5.Visible = False
			triangle12_6.Visible = True
			triangle12_6.BringToFront()
			Exit Sub
		End If
		If Button = 1 Then
			' This is cleared before any of the exits below, so every path out of a left-button
			' release leaves _mouseDown False.
			_mouseDown = False
		End If
		
		' For cases 1 to 3, trg marks a snap, trd a matching side neighbour and trh a matching
		' piece below. These flags are not declared in this method, so they are reset here to drop
		' the results of the previous release.
		trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
		
		' These are the digits on this piece's own left (g), right (d) and bottom (b) edges. Each
		' one is paired with the digit read from the neighbouring edge it touches.
		chiffre1g = 3
		chiffre1d = 9
		chiffre1b = 1
		
		' Case 1 looks for a placed even-numbered triangle whose right side this piece can sit
		' against, at a spot 30 px right of it and at the same height. Names built by the loops
		' that match no control are skipped by the name test.
		For a = 1 To 61
			For b = 2 To 6 Step 2
				' Mid from character 9 drops the 8-character prefix "triangle", so "triangle7_4"
				' gives the colour name "coul7_4d".
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' In this first scan, only placed pieces lying higher than one piece
						' height above socle1 can be snap targets. The neighbour scans further
						' down do not apply this height test.
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							Call couleur_triangle()
							' The test allows ±10 px on both axes around (ctrl.Left + 30,
							' ctrl.Top). With ctrl at Left 100, Top 200, a drop at Left 136, Top
							' 195 gives 6 and -5, so it is accepted and snapped to Left 130, Top
							' 200.
							If triangle12_5.Top - ctrl.Top <= 10 And triangle12_5.Top - ctrl.Top >= -10 And triangle12_5.Left - (ctrl.Left + 30) <= 10 And triangle12_5.Left - (ctrl.Left + 30) >= -10 Then
								' Colour 4 is accepted on every side. Each side also accepts one
								' value of its own: 3 for d, 2 for g and 1 for h.
								If couleur = 3 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									Call chiffrage()
									' For a right-side name, the digit returned by chiffrage is
									' read from chiffred.
									chiffre2d = chiffred
									triangle12_5.Top = ctrl.Top
									triangle12_5.Left = ctrl.Left + 30
									' Disabling marks the piece as placed, which matches the
									' Enabled = False test these scans use to find placed pieces.
									triangle12_5.Enabled = False
									trg1 = 1
								Else
									' A close target with the wrong colour sends the piece home
									' and ends the handler, with no form opened and no change to
									' the counter.
									triangle12_5.Top = triangle12_2.Top
									triangle12_5.Left = triangle12_2.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next 
			Next 
		Next 
		' The piece now sits on exact coordinates, so neighbours are found by equality instead of
		' a tolerance. A placed piece exactly 30 px to the right has its left side (suffix g)
		' checked.
		If trg1 = 1 Then
			For c = 1 To 61
				For d = 2 To 6 Step 2
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								Call couleur_triangle()
								If triangle12_5.Left + 30 = ctrl2.Left And triangle12_5.Top = ctrl2.Top Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										Call chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										' A mismatch undoes the snap: the piece goes home and is
										' re-enabled so it can be dragged again.
										triangle12_5.Top = triangle12_2.Top
										triangle12_5.Left = triangle12_2.Left
										triangle12_5.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
		End If
		' A placed piece exactly 53 px lower at the same Left has its top side (suffix h) checked
		' against colour 1 or 4, and its digit is stored in chiffre4h.
		If trg1 = 1 Then
			For f = 1 To 61
				For g = 2 To 6 Step 2
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								Call couleur_triangle()
								If triangle12_5.Top + 53 = ctrl3.Top And triangle12_5.Left = ctrl3.Left Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
										Call chiffrage()
										chiffre4h = chiffreh
										trh1 = 1
									Else
										triangle12_5.Top = triangle12_2.Top
										triangle12_5.Left = triangle12_2.Left
										triangle12_5.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
		End If
		
		' This checks for overlap with any placed odd-numbered triangle (1, 3 or 5) at exactly the
		' same position. This piece is itself odd-numbered, so its own name is excluded. The check
		' also runs when case 1 did not snap, using the drop position.
		For h = 1 To 61
			For i = 1 To 5 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							If triangle12_5.Top = ctrl4.Top And triangle12_5.Left = ctrl4.Left And ctrl4.Name <> "triangle12_5" Then
								triangle12_5.Enabled = True
								triangle12_5.Top = triangle12_2.Top
								triangle12_5.Left = triangle12_2.Left
								triangle12_5.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next 
			Next 
		Next 
		
		' Row 1 pairs the neighbour's digit with this piece's left digit, row 2 pairs the right
		' neighbour's digit with its right digit, and row 3 pairs the lower piece's digit with its
		' bottom digit. For operation 1 the neighbour's digit comes first; 2 and 4 put the larger
		' digit first; 3 chooses the order at random.
		If trg1 = 1 Then
			calculo = New calculseul
			calculo.Show()
			If operation = 1 Then
				calculo.chiffre1.Text = chiffre2d
				calculo.chiffre2.Text = chiffre1g
				calculo.signe1.Text = "+"
			ElseIf operation = 2 Then 
				' With chiffre2d = 5 and chiffre1g = 3 the row reads 5 - 3, and with chiffre2d = 2
				' it reads 3 - 2. Equal values go to the Else branch, which gives the same text
				' either way.
				If chiffre2d > chiffre1g Then
					calculo.chiffre1.Text = chiffre2d
					calculo.chiffre2.Text = chiffre1g
				Else
					calculo.chiffre1.Text = chiffre1g
					calculo.chiffre2.Text = chiffre2d
				End If
				calculo.signe1.Text = "-"
			ElseIf operation = 3 Then 
				' Randomize seeds Rnd from the timer. Because Rnd() is in [0, 1), Int(2 * Rnd() +
				' 1) is 1 or 2 with equal odds, and that picks which digit comes first in the
				' product.
				Randomize()
				mul = Int((2 * Rnd()) + 1)
				If mul = 1 Then
					calculo.chiffre1.Text = chiffre2d
					calculo.chiffre2.Text = chiffre1g
				Else
					calculo.chiffre1.Text = chiffre1g
					calculo.chiffre2.Text = chiffre2d
				End If
				calculo.signe1.Text = "x"
			ElseIf operation = 4 Then 
				If chiffre2d > chiffre1g Then
					calculo.chiffre1.Text = chiffre2d
					calculo.chiffre2.Text = chiffre1g
				Else
					calculo.chiffre1.Text = chiffre1g
					calculo.chiffre2.Text = chiffre2d
				End If
				calculo.signe1.Text = ":"
			End If
			' Row 2 is filled only when a right-hand neighbour matched in the scan above.
			If trd1 = 1 Then
				If operation = 1 Then
					calculo.chiffre3.Text = chiffre3g
					calculo.chiffre4.Text = chiffre1d
					calculo.signe2.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre3g > chiffre1d Then
						calculo.chiffre3.Text = chiffre3g
						calculo.chiffre4.Text = chiffre1d
					Else
						calculo.chiffre3.Text = chiffre1d
						calculo.chiffre4.Text = chiffre3g
					End If
					calculo.signe2.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calculo.chiffre3.Text = chiffre3g
						calculo.chiffre4.Text = chiffre1d
					Else
						calculo.chiffre3.Text = chiffre1d
						calculo.chiffre4.Text = chiffre3g
					End If
					calculo.signe2.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre3g > chiffre1d Then
						calculo.chiffre3.Text = chiffre3g
						calculo.chiffre4.Text = chiffre1d
					Else
						calculo.chiffre3.Text = chiffre1d
						calculo.chiffre4.Text = chiffre3g
					End If
					calculo.signe2.Text = ":"
				End If
			End If
			If trh1 = 1 Then
				If operation = 1 Then
					calculo.chiffre5.Text = chiffre4h
					calculo.chiffre6.Text = chiffre1b
					calculo.signe3.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre4h > chiffre1b Then
						calculo.chiffre5.Text = chiffre4h
						calculo.chiffre6.Text = chiffre1b
					Else
						calculo.chiffre5.Text = chiffre1b
						calculo.chiffre6.Text = chiffre4h
					End If
					calculo.signe3.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calculo.chiffre5.Text = chiffre4h
						calculo.chiffre6.Text = chiffre1b
					Else
						calculo.chiffre5.Text = chiffre1b
						calculo.chiffre6.Text = chiffre4h
					End If
					calculo.signe3.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre4h > chiffre1b Then
						calculo.chiffre5.Text = chiffre4h
						calculo.chiffre6.Text = chiffre1b
					Else
						calculo.chiffre5.Text = chiffre1b
						calculo.chiffre6.Text = chiffre4h
					End If
					calculo.signe3.Text = ":"
				End If
			End If
			
			' A row with no matching neighbour is shown as "/" in all three boxes, and its result
			' box is disabled.
			If trd1 = 0 Then
				calculo.chiffre3.Text = "/"
				calculo.chiffre4.Text = "/"
				calculo.resultat2.Text = "/"
				calculo.resultat2.Enabled = False
			End If
			
			If trh1 = 0 Then
				calculo.chiffre5.Text = "/"
				calculo.chiffre6.Text = "/"
				calculo.resultat3.Text = "/"
				calculo.resultat3.Enabled = False
			End If
			
			' The total box is disabled only when row 1 is the only calculation. With two or three
			' rows it stays enabled.
			If trd1 = 0 And trh1 = 0 Then
				calculo.total.Text = "/"
				calculo.total.Enabled = False
			End If
			
			' When chiffremultiple is 1, each active row's operand labels get the text
			' nombrechiffre & " x"; for example, 4 gives "4 x". Labels of rows shown as "/" are
			' not touched.
			If chiffremultiple = 1 Then
				calculo.m1.Text = nombrechiffre & " x"
				calculo.m2.Text = nombrechiffre & " x"
				If trd1 = 1 Then
					calculo.m3.Text = nombrechiffre & " x"
					calculo.m4.Text = nombrechiffre & " x"
				End If
				If trh1 = 1 Then
					calculo.m5.Text = nombrechiffre & " x"
					calculo.m6.Text = nombrechiffre & " x"
				End If
			End If
		End If
		
		' Case 2 runs only if case 1 did not snap. The piece may sit 30 px left of a placed piece,
		' against that piece's left side (suffix g, colour 2 or 4), and the digit goes to
		' chiffre2g.
		If trg1 = 0 Then
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								Call couleur_triangle()
								' With ctrl at Left 100, the target Left is 70. A drop at Left 62
								' gives 62 - 70 = -8, which is within tolerance, so the piece
								' snaps to 70.
								If triangle12_5.Top - ctrl.Top <= 10 And triangle12_5.Top - ctrl.Top >= -10 And triangle12_5.Left - (ctrl.Left - 30) <= 10 And triangle12_5.Left - (ctrl.Left - 30) >= -10 Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										Call chiffrage()
										chiffre2g = chiffreg
										triangle12_5.Top = ctrl.Top
										triangle12_5.Left = ctrl.Left - 30
										triangle12_5.Enabled = False
										trg2 = 1
										' Only this case sets gauche to 1, and this handler never
										' resets it.
										gauche = 1
									Else
										triangle12_5.Top = triangle12_2.Top
										triangle12_5.Left = triangle12_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
			' In case 2 the side neighbour is the placed piece 30 px to the left. Its right side
			' (suffix d) must be colour 3 or 4, and its digit is paired with this piece's left
			' digit in row 2.
			If trg2 = 1 Then
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									Call couleur_triangle()
									If triangle12_5.Left - 30 = ctrl2.Left And triangle12_5.Top = ctrl2.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											Call chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle12_5.Top = triangle12_2.Top
											triangle12_5.Left = triangle12_2.Left
											triangle12_5.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			' This is the same piece-below check as in case 1; it fills chiffre4h and sets trh2.
			If trg2 = 1 Then
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
									Call couleur_triangle()
									If triangle12_5.Top + 53 = ctrl3.Top And triangle12_5.Left = ctrl3.Left Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
											Call chiffrage()
											chiffre4h = chiffreh
											trh2 = 1
										Else
											triangle12_5.Top = triangle12_2.Top
											triangle12_5.Left = triangle12_2.Left
											triangle12_5.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			
			' This is the same overlap test as in case 1, now against the position case 2 may have
			' snapped to.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle12_5.Top = ctrl4.Top And triangle12_5.Left = ctrl4.Left And ctrl4.Name <> "triangle12_5" Then
									triangle12_5.Enabled = True
									triangle12_5.Top = triangle12_2.Top
									triangle12_5.Left = triangle12_2.Left
									triangle12_5.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			' Case 2's form mirrors case 1 with the sides swapped. Row 1 pairs chiffre2g with the
			' right digit chiffre1d, and row 2 pairs chiffre3d with the left digit chiffre1g.
			If trg2 = 1 Then
				calcul = New calculseul
				calcul.Show()
				If operation = 1 Then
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
					mul = Int((2 * Rnd()) + 1)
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
						mul = Int((2 * Rnd()) + 1)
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
				
				If trd2 = 0 Then
					calcul.chiffre3.Text = "/"
					calcul.chiffre4.Text = "/"
					calcul.resultat2.Text = "/"
					calcul.resultat2.Enabled = False
				End If
				
				If trh2 = 0 Then
					calcul.chiffre5.Text = "/"
					calcul.chiffre6.Text = "/"
					calcul.resultat3.Text = "/"
					calcul.resultat3.Enabled = False
				End If
				
				If trd2 = 0 And trh2 = 0 Then
					calcul.total.Text = "/"
					calcul.total.Enabled = False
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
		
		
		' Case 3 runs only if neither side placement snapped. The piece may sit 53 px above a
		' placed piece, against that piece's top side (suffix h, colour 1 or 4), and that digit is
		' later paired with chiffre1b.
		If trg1 = 0 And trg2 = 0 Then
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
								Call couleur_triangle()
								' With ctrl.Top at 200, a drop at Top 150 gives 150 - 200 + 53 =
								' 3, which is within ±10. The piece then snaps to Top 147 at
								' ctrl's Left.
								If triangle12_5.Top - ctrl.Top + 53 <= 10 And triangle12_5.Top - ctrl.Top + 53 >= -10 And triangle12_5.Left - ctrl.Left <= 10 And triangle12_5.Left - ctrl.Left >= -10 Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "h"
										Call chiffrage()
										chiffre2h = chiffreh
										triangle12_5.Top = ctrl.Top - 53
										triangle12_5.Left = ctrl.Left
										triangle12_5.Enabled = False
										trg3 = 1
									Else
										triangle12_5.Top = triangle12_2.Top
										triangle12_5.Left = triangle12_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
			' After a vertical snap, both side neighbours are checked. A piece 30 px to the left
			' is tested on its d side here, and a piece 30 px to the right is tested on its g side
			' in the next block.
			If trg3 = 1 Then
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									Call couleur_triangle()
									If triangle12_5.Left - 30 = ctrl2.Left And triangle12_5.Top = ctrl2.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											Call chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle12_5.Top = triangle12_2.Top
											triangle12_5.Left = triangle12_2.Left
											triangle12_5.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			' A matching right-hand neighbour stores its digit in chiffre3g and sets the same trd3
			' flag as the left-hand one.
			If trg3 = 1 Then
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									Call couleur_triangle()
									If triangle12_5.Left + 30 = ctrl3.Left And triangle12_5.Top = ctrl3.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											Call chiffrage()
											chiffre3g = chiffreg
											trd3 = 1
										Else
											triangle12_5.Top = triangle12_2.Top
											triangle12_5.Left = triangle12_2.Left
											triangle12_5.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			
			' This overlap test uses the position case 3 may have snapped to, with the same
			' exact-match rule as before.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle12_5.Top = ctrl4.Top And triangle12_5.Left = ctrl4.Left And ctrl4.Name <> "triangle12_5" Then
									triangle12_5.Enabled = True
									triangle12_5.Top = triangle12_2.Top
									triangle12_5.Left = triangle12_2.Left
									triangle12_5.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			' Row 1 pairs the lower piece's top digit with this piece's bottom digit chiffre1b.
			' The remaining rows follow the same operation rules as the other cases.
			If trg3 = 1 Then
				calcule = New calculseul
				calcule.Show()
				If operation = 1 Then
					calcule.chiffre1.Text = chiffre2h
					calcule.chiffre2.Text = chiffre1b
					calcule.signe1.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre2h > chiffre1b Then
						calcule.chiffre1.Text = chiffre2h
						calcule.chiffre2.Text = chiffre1b
					Else
						calcule.chiffre1.Text = chiffre1b
						calcule.chiffre2.Text = chiffre2h
					End If
					calcule.signe1.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calcule.chiffre1.Text = chiffre2h
						calcule.chiffre2.Text = chiffre1b
					Else
						calcule.chiffre1.Text = chiffre1b
						calcule.chiffre2.Text = chiffre2h
					End If
					calcule.signe1.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre2h > chiffre1b Then
						calcule.chiffre1.Text = chiffre2h
						calcule.chiffre2.Text = chiffre1b
					Else
						calcule.chiffre1.Text = chiffre1b
						calcule.chiffre2.Text = chiffre2h
					End If
					calcule.signe1.Text = ":"
				End If
				If trd3 = 1 Then
					If operation = 1 Then
						calcule.chiffre3.Text = chiffre3d
						calcule.chiffre4.Text = chiffre1g
						calcule.signe2.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre3d > chiffre1g Then
							calcule.chiffre3.Text = chiffre3d
							calcule.chiffre4.Text = chiffre1g
						Else
							calcule.chiffre3.Text = chiffre1g
							calcule.chiffre4.Text = chiffre3d
						End If
						calcule.signe2.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calcule.chiffre3.Text = chiffre3d
							calcule.chiffre4.Text = chiffre1g
						Else
							calcule.chiffre3.Text = chiffre1g
							calcule.chiffre4.Text = chiffre3d
						End If
						calcule.signe2.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre3d > chiffre1g Then
							calcule.chiffre3.Text = chiffre3d
							calcule.chiffre4.Text = chiffre1g
						Else
							calcule.chiffre3.Text = chiffre1g
							calcule.chiffre4.Text = chiffre3d
						End If
						calcule.signe2.Text = ":"
					End If
				End If
				If trh3 = 1 Then
					If operation = 1 Then
						calcule.chiffre5.Text = chiffre4h
						calcule.chiffre6.Text = chiffre1b
						calcule.signe3.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre4h > chiffre1b Then
							calcule.chiffre5.Text = chiffre4h
							calcule.chiffre6.Text = chiffre1b
						Else
							calcule.chiffre5.Text = chiffre1b
							calcule.chiffre6.Text = chiffre4h
						End If
						calcule.signe3.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calcule.chiffre5.Text = chiffre4h
							calcule.chiffre6.Text = chiffre1b
						Else
							calcule.chiffre5.Text = chiffre1b
							calcule.chiffre6.Text = chiffre4h
						End If
						calcule.signe3.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre4h > chiffre1b Then
							calcule.chiffre5.Text = chiffre4h
							calcule.chiffre6.Text = chiffre1b
						Else
							calcule.chiffre5.Text = chiffre1b
							calcule.chiffre6.Text = chiffre4h
						End If
						calcule.signe3.Text = ":"
					End If
				End If
				
				If trd3 = 0 Then
					calcule.chiffre3.Text = "/"
					calcule.chiffre4.Text = "/"
					calcule.resultat2.Text = "/"
					calcule.resultat2.Enabled = False
				End If
				
				If trh3 = 0 Then
					calcule.chiffre5.Text = "/"
					calcule.chiffre6.Text = "/"
					calcule.resultat3.Text = "/"
					calcule.resultat3.Enabled = False
				End If
				
				If trd3 = 0 And trh3 = 0 Then
					calcule.total.Text = "/"
					calcule.total.Enabled = False
				End If
				
				If chiffremultiple = 1 Then
					calcule.m1.Text = nombrechiffre & " x"
					calcule.m2.Text = nombrechiffre & " x"
					If trd3 = 1 Then
						calcule.m3.Text = nombrechiffre & " x"
						calcule.m4.Text = nombrechiffre & " x"
					End If
					If trh3 = 1 Then
						calcule.m5.Text = nombrechiffre & " x"
						calcule.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		
		' This line is reached only if no check sent the piece home, so the count rises once per
		' accepted placement. Option Strict Off allows the number to be assigned to compteur.Text
		' without an explicit conversion.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
		' If no case snapped, the piece returns to triangle12_2's position. It is still enabled,
		' because no case disabled it.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle12_5.Top = triangle12_2.Top
			triangle12_5.Left = triangle12_2.Left
		End If
		
		
	End Sub
End Class
