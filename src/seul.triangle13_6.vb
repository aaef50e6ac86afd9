' Handles the release of the draggable tile triangle13_6 on a board of tiles. A right click swaps
' it for triangle13_1. Otherwise it tries to snap the tile against an already placed (disabled)
' tile whose edge colour fits, trying three attachments in order: to the right of a tile, to the
' left of one, then below one. Once a snap succeeds, it looks for exact neighbours on the
' remaining edges, and each matched edge pairs a value obtained through chiffrage with one of this
' tile's own values. A new calculseul window is then filled with up to three operations chosen by
' the shared operation setting. Flags, values and loop variables are not locals of this handler,
' so couleur_triangle and chiffrage exchange data with it through them.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic
Partial Public Class seul
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Runs on every mouse release over the tile. Each successful drop opens one calculseul window
	''' and adds one to the counter. Each failed drop sends the tile back to triangle13_1's
	''' position.
	''' </summary>
	Private Sub triangle13_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_6.MouseUpEvent
		' Button 2 is the right button. It swaps this tile for triangle13_1, and the rest of the
		' handler does not run.
		If e.button = 2 Then
			triangle13_6.Visible = False
			triangle13_1.Visible = True
			' Bringing triangle13_1 to the front keeps it drawn above neighbouring tiles in the
			' panel.
			triangle13_1.BringToFront()
			Exit Sub
		End If
		' Only button 1 clears _mouseDown. Any other button except 2 still runs the snapping below
		' with _mouseDown unchanged.
		If e.button = 1 Then
			_mouseDown = False
		End If
		' All nine flags are cleared on every release so a match from an earlier drop cannot fill
		' rows of this drop's window. trg1, trg2 and trg3 record which of the three attachments
		' snapped. The d and h flags of each set record extra neighbours.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		
		trg2 = 0
		trd2 = 0
		trh2 = 0
		
		trg3 = 0
		trd3 = 0
		trh3 = 0
		
		' Fixed values of this tile. In every row chiffre1g is paired with a neighbour's d value,
		' chiffre1d with a neighbour's g value and chiffre1h with a neighbour's b value.
		chiffre1g = 4
		chiffre1d = 7
		chiffre1h = 9
		' Only tiles whose suffix is 1, 3 or 5 are candidates to attach to. That gives 61 × 3
		' names, and each name is compared against every control in Panel1.
		For a = 1 To 61
			For b = 1 To 5 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' A disabled tile counts as placed. The height test refuses any snap once
						' this tile is lower than one tile height above socle1.
						If ctrl.Enabled = False And triangle13_6.Top < (socle1.Top - triangle1_1.Height) Then
							' Mid from position 9 drops the eight letters of "triangle", so
							' "triangle5_3" gives "coul5_3d".
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							' couleur_triangle reads couleur1 and leaves its result in couleur. It
							' runs for every placed candidate, before the distance test.
							Call couleur_triangle()
							' Tolerance window of ±10 pixels around the point 30 pixels right of
							' the candidate. Example: candidate at Left 100, Top 200 and this tile
							' at Left 135, Top 195 give 135-130=5 and 195-200=-5, so the tile
							' snaps to Left 130, Top 200.
							If triangle13_6.Top - ctrl.Top <= 10 And triangle13_6.Top - ctrl.Top >= -10 And triangle13_6.Left - (ctrl.Left + 30) <= 10 And triangle13_6.Left - (ctrl.Left + 30) >= -10 Then
								' Colour 4 is accepted on every edge in this handler, alongside 1
								' for d edges, 2 for g edges and 3 for b edges.
								If couleur = 1 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									Call chiffrage()
									chiffre2d = chiffred
									triangle13_6.Top = ctrl.Top
									triangle13_6.Left = ctrl.Left + 30
									' Disabling marks this tile as placed, the same state the
									' scans look for in other tiles.
									triangle13_6.Enabled = False
									trg1 = 1
								Else
									' A colour mismatch inside the window sends the tile back to
									' triangle13_1's position. The handler stops there without
									' opening a window or counting.
									triangle13_6.Top = triangle13_1.Top
									triangle13_6.Left = triangle13_1.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next ctrl
			Next b
		Next a
		' The tile now sits on snapped coordinates, so the extra neighbour tests use exact
		' equality with no tolerance.
		If trg1 = 1 Then
			For c = 1 To 61
				For d = 1 To 5 Step 2
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								Call couleur_triangle()
								' Looks for a placed tile exactly 30 pixels to the right at the
								' same height.
								If (triangle13_6.Left + 30) = ctrl2.Left And triangle13_6.Top = ctrl2.Top Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										Call chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										' Enabled is restored here because the first pass disabled
										' the tile when it snapped. Restoring it undoes the
										' placement.
										triangle13_6.Top = triangle13_1.Top
										triangle13_6.Left = triangle13_1.Left
										triangle13_6.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl2
				Next d
			Next c
		End If
		If trg1 = 1 Then
			For f = 1 To 61
				For g = 1 To 5 Step 2
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
								Call couleur_triangle()
								' Looks for a placed tile exactly 53 pixels higher at the same
								' Left.
								If (triangle13_6.Top - 53) = ctrl3.Top And triangle13_6.Left = ctrl3.Left Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
										Call chiffrage()
										chiffre4b = chiffreb
										trh1 = 1
									Else
										triangle13_6.Top = triangle13_1.Top
										triangle13_6.Left = triangle13_1.Left
										triangle13_6.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl3
				Next g
			Next f
		End If
		' Rejects a drop that lands exactly on a placed tile with suffix 2, 4 or 6. triangle13_6
		' has suffix 6 and is disabled after snapping, so it is excluded by name or it would match
		' itself. This check runs even when trg1 is 0, so an exact overlap also skips the later
		' attachment attempts.
		For h = 1 To 61
			For i = 2 To 6 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							If triangle13_6.Top = ctrl4.Top And triangle13_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle13_6" Then
								triangle13_6.Enabled = True
								triangle13_6.Top = triangle13_1.Top
								triangle13_6.Left = triangle13_1.Left
								triangle13_6.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next ctrl4
			Next i
		Next h
		' Each successful right-side snap opens its own calculseul window. It also starts Timer2
		' and sets valide to "1".
		If trg1 = 1 Then
			Dim infoform1 As New calculseul
			infoform1.Show()
			Timer2.Enabled = True
			valide.Text = "1"
			' Operation 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":". Row 1 always pairs
			' the snapped neighbour's value chiffre2d with chiffre1g.
			If operation = 1 Then
				infoform1.chiffre1.Text = chiffre2d
				infoform1.chiffre2.Text = chiffre1g
				infoform1.signe1.Text = "+"
			ElseIf operation = 2 Then
				' Subtraction and division show the larger operand first. Example: chiffre2d 3 and
				' chiffre1g 4 give "4 - 3". When the two are equal, the else branch writes the
				' same numbers.
				If chiffre2d > chiffre1g Then
					infoform1.chiffre1.Text = chiffre2d
					infoform1.chiffre2.Text = chiffre1g
				Else
					infoform1.chiffre1.Text = chiffre1g
					infoform1.chiffre2.Text = chiffre2d
				End If
				infoform1.signe1.Text = "-"
			ElseIf operation = 3 Then
				Randomize()
				' Rnd returns a value in [0,1), so Int(2*Rnd()+1) is 1 or 2. That coin flip
				' chooses the operand order for multiplication.
				mul = Int(2 * Rnd() + 1)
				If mul = 1 Then
					infoform1.chiffre1.Text = chiffre2d
					infoform1.chiffre2.Text = chiffre1g
				Else
					infoform1.chiffre1.Text = chiffre1g
					infoform1.chiffre2.Text = chiffre2d
				End If
				infoform1.signe1.Text = "x"
				
			ElseIf operation = 4 Then
				If chiffre2d > chiffre1g Then
					infoform1.chiffre1.Text = chiffre2d
					infoform1.chiffre2.Text = chiffre1g
				Else
					infoform1.chiffre1.Text = chiffre1g
					infoform1.chiffre2.Text = chiffre2d
				End If
				infoform1.signe1.Text = ":"
			End If
			' Row 2 is filled only when a right-hand neighbour matched. It pairs chiffre3g with
			' chiffre1d.
			If trd1 = 1 Then
				If operation = 1 Then
					infoform1.chiffre3.Text = chiffre3g
					infoform1.chiffre4.Text = chiffre1d
					infoform1.signe2.Text = "+"
				ElseIf operation = 2 Then
					If chiffre3g > chiffre1d Then
						infoform1.chiffre3.Text = chiffre3g
						infoform1.chiffre4.Text = chiffre1d
					Else
						infoform1.chiffre3.Text = chiffre1d
						infoform1.chiffre4.Text = chiffre3g
					End If
					infoform1.signe2.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						infoform1.chiffre3.Text = chiffre3g
						infoform1.chiffre4.Text = chiffre1d
					Else
						infoform1.chiffre3.Text = chiffre1d
						infoform1.chiffre4.Text = chiffre3g
					End If
					infoform1.signe2.Text = "x"
				ElseIf operation = 4 Then
					If chiffre3g > chiffre1d Then
						infoform1.chiffre3.Text = chiffre3g
						infoform1.chiffre4.Text = chiffre1d
					Else
						infoform1.chiffre3.Text = chiffre1d
						infoform1.chiffre4.Text = chiffre3g
					End If
					infoform1.signe2.Text = ":"
				End If
			End If
			' Row 3 is filled only when a tile above matched. It pairs chiffre4b with chiffre1h.
			If trh1 = 1 Then
				If operation = 1 Then
					infoform1.chiffre5.Text = chiffre4b
					infoform1.chiffre6.Text = chiffre1h
					infoform1.signe3.Text = "+"
				ElseIf operation = 2 Then
					If chiffre4b > chiffre1h Then
						infoform1.chiffre5.Text = chiffre4b
						infoform1.chiffre6.Text = chiffre1h
					Else
						infoform1.chiffre5.Text = chiffre1h
						infoform1.chiffre6.Text = chiffre4b
					End If
					infoform1.signe3.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						infoform1.chiffre5.Text = chiffre4b
						infoform1.chiffre6.Text = chiffre1h
					Else
						infoform1.chiffre5.Text = chiffre1h
						infoform1.chiffre6.Text = chiffre4b
					End If
					infoform1.signe3.Text = "x"
				ElseIf operation = 4 Then
					If chiffre4b > chiffre1h Then
						infoform1.chiffre5.Text = chiffre4b
						infoform1.chiffre6.Text = chiffre1h
					Else
						infoform1.chiffre5.Text = chiffre1h
						infoform1.chiffre6.Text = chiffre4b
					End If
					infoform1.signe3.Text = ":"
				End If
			End If
			' Rows without a neighbour show "/" and their result boxes are disabled. The total is
			' disabled when only row 1 is in use.
			If trd1 = 0 Then
				infoform1.chiffre3.Text = "/"
				infoform1.chiffre4.Text = "/"
				infoform1.resultat2.Text = "/"
				infoform1.resultat2.Enabled = False
			End If
			If trh1 = 0 Then
				infoform1.chiffre5.Text = "/"
				infoform1.chiffre6.Text = "/"
				infoform1.resultat3.Text = "/"
				infoform1.resultat3.Enabled = False
			End If
			If trd1 = 0 And trh1 = 0 Then
				infoform1.total.Text = "/"
				infoform1.total.Enabled = False
			End If
			' When chiffremultiple is 1, multiplier labels are shown: m1 and m2 always, m3 to m6
			' only beside filled rows.
			If chiffremultiple = 1 Then
				infoform1.m1.Text = nombrechiffre & " x"
				infoform1.m2.Text = nombrechiffre & " x"
				If trd1 = 1 Then
					infoform1.m3.Text = nombrechiffre & " x"
					infoform1.m4.Text = nombrechiffre & " x"
				End If
				If trh1 = 1 Then
					infoform1.m5.Text = nombrechiffre & " x"
					infoform1.m6.Text = nombrechiffre & " x"
				End If
			End If
		End If
		' The second attempt runs only if the first did not snap. It places this tile to the left
		' of a placed tile, at the candidate's Left minus 30.
		If trg1 = 0 Then
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And triangle13_6.Top < (socle1.Top - triangle1_1.Height) Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								Call couleur_triangle()
								' Same ±10 window, this time centred 30 pixels left of the
								' candidate.
								If triangle13_6.Top - ctrl.Top <= 10 And triangle13_6.Top - ctrl.Top >= -10 And triangle13_6.Left - (ctrl.Left - 30) <= 10 And triangle13_6.Left - (ctrl.Left - 30) >= -10 Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										Call chiffrage()
										chiffre2g = chiffreg
										triangle13_6.Top = ctrl.Top
										triangle13_6.Left = ctrl.Left - 30
										triangle13_6.Enabled = False
										trg2 = 1
										' gauche is set only by this left-side snap.
										gauche = 1
									Else
										triangle13_6.Top = triangle13_1.Top
										triangle13_6.Left = triangle13_1.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			If trg2 = 1 Then
				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									Call couleur_triangle()
									' Looks for a placed tile exactly 30 pixels to the left, using
									' its d colour.
									If (triangle13_6.Left - 30) = ctrl2.Left And triangle13_6.Top = ctrl2.Top Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											Call chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle13_6.Top = triangle13_1.Top
											triangle13_6.Left = triangle13_1.Left
											triangle13_6.Enabled = True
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
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
									Call couleur_triangle()
									' Looks for a placed tile exactly 53 pixels above, as in the
									' first attempt.
									If (triangle13_6.Top - 53) = ctrl3.Top And triangle13_6.Left = ctrl3.Left Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
											Call chiffrage()
											chiffre4b = chiffreb
											trh2 = 1
										Else
											triangle13_6.Top = triangle13_1.Top
											triangle13_6.Left = triangle13_1.Left
											triangle13_6.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If
			' Same exact-overlap rejection as after the first attempt.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle13_6.Top = ctrl4.Top And triangle13_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle13_6" Then
									triangle13_6.Enabled = True
									triangle13_6.Top = triangle13_1.Top
									triangle13_6.Left = triangle13_1.Left
									triangle13_6.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h
			' In this window row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with
			' chiffre1g and row 3 pairs chiffre4b with chiffre1h.
			If trg2 = 1 Then
				Dim infoform2 As New calculseul
				infoform2.Show()
				Timer2.Enabled = True
				valide.Text = "1"
				If operation = 1 Then
					infoform2.chiffre1.Text = chiffre2g
					infoform2.chiffre2.Text = chiffre1d
					infoform2.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2g > chiffre1d Then
						infoform2.chiffre1.Text = chiffre2g
						infoform2.chiffre2.Text = chiffre1d
					Else
						infoform2.chiffre1.Text = chiffre1d
						infoform2.chiffre2.Text = chiffre2g
					End If
					infoform2.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						infoform2.chiffre1.Text = chiffre2g
						infoform2.chiffre2.Text = chiffre1d
					Else
						infoform2.chiffre1.Text = chiffre1d
						infoform2.chiffre2.Text = chiffre2g
					End If
					infoform2.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2g > chiffre1d Then
						infoform2.chiffre1.Text = chiffre2g
						infoform2.chiffre2.Text = chiffre1d
					Else
						infoform2.chiffre1.Text = chiffre1d
						infoform2.chiffre2.Text = chiffre2g
					End If
					infoform2.signe1.Text = ":"
				End If
				' Row 2 uses the left-hand neighbour found with trd2.
				If trd2 = 1 Then
					If operation = 1 Then
						infoform2.chiffre3.Text = chiffre3d
						infoform2.chiffre4.Text = chiffre1g
						infoform2.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							infoform2.chiffre3.Text = chiffre3d
							infoform2.chiffre4.Text = chiffre1g
						Else
							infoform2.chiffre3.Text = chiffre1g
							infoform2.chiffre4.Text = chiffre3d
						End If
						infoform2.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							infoform2.chiffre3.Text = chiffre3d
							infoform2.chiffre4.Text = chiffre1g
						Else
							infoform2.chiffre3.Text = chiffre1g
							infoform2.chiffre4.Text = chiffre3d
						End If
						infoform2.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							infoform2.chiffre3.Text = chiffre3d
							infoform2.chiffre4.Text = chiffre1g
						Else
							infoform2.chiffre3.Text = chiffre1g
							infoform2.chiffre4.Text = chiffre3d
						End If
						infoform2.signe2.Text = ":"
					End If
				End If
				' Row 3 uses the tile above found with trh2, shared in chiffre4b with the first
				' attempt.
				If trh2 = 1 Then
					If operation = 1 Then
						infoform2.chiffre5.Text = chiffre4b
						infoform2.chiffre6.Text = chiffre1h
						infoform2.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4b > chiffre1h Then
							infoform2.chiffre5.Text = chiffre4b
							infoform2.chiffre6.Text = chiffre1h
						Else
							infoform2.chiffre5.Text = chiffre1h
							infoform2.chiffre6.Text = chiffre4b
						End If
						infoform2.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							infoform2.chiffre5.Text = chiffre4b
							infoform2.chiffre6.Text = chiffre1h
						Else
							infoform2.chiffre5.Text = chiffre1h
							infoform2.chiffre6.Text = chiffre4b
						End If
						infoform2.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4b > chiffre1h Then
							infoform2.chiffre5.Text = chiffre4b
							infoform2.chiffre6.Text = chiffre1h
						Else
							infoform2.chiffre5.Text = chiffre1h
							infoform2.chiffre6.Text = chiffre4b
						End If
						infoform2.signe3.Text = ":"
					End If
				End If
				' Unused rows and the total are blanked exactly as in the first window.
				If trd2 = 0 Then
					infoform2.chiffre3.Text = "/"
					infoform2.chiffre4.Text = "/"
					infoform2.resultat2.Text = "/"
					infoform2.resultat2.Enabled = False
				End If
				If trh2 = 0 Then
					infoform2.chiffre5.Text = "/"
					infoform2.chiffre6.Text = "/"
					infoform2.resultat3.Text = "/"
					infoform2.resultat3.Enabled = False
				End If
				If trd2 = 0 And trh2 = 0 Then
					infoform2.total.Text = "/"
					infoform2.total.Enabled = False
				End If
				If chiffremultiple = 1 Then
					infoform2.m1.Text = nombrechiffre & " x"
					infoform2.m2.Text = nombrechiffre & " x"
					If trd2 = 1 Then
						infoform2.m3.Text = nombrechiffre & " x"
						infoform2.m4.Text = nombrechiffre & " x"
					End If
					If trh2 = 1 Then
						infoform2.m5.Text = nombrechiffre & " x"
						infoform2.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		' The third attempt runs only when neither side snap succeeded. It places this tile 53
		' pixels below a placed tile, matching the candidate's b colour.
		If trg1 = 0 And trg2 = 0 Then
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And triangle13_6.Top < (socle1.Top - triangle1_1.Height) Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
								Call couleur_triangle()
								' Example: candidate at Top 100, Left 60 and this tile at Top 158,
								' Left 55 give 158-100-53=5 and 55-60=-5, so the tile snaps to Top
								' 153, Left 60.
								If triangle13_6.Top - ctrl.Top - 53 <= 10 And triangle13_6.Top - ctrl.Top - 53 >= -10 And triangle13_6.Left - ctrl.Left <= 10 And triangle13_6.Left - ctrl.Left >= -10 Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "b"
										Call chiffrage()
										chiffre2b = chiffreb
										triangle13_6.Top = ctrl.Top + 53
										triangle13_6.Left = ctrl.Left
										triangle13_6.Enabled = False
										trg3 = 1
									Else
										triangle13_6.Top = triangle13_1.Top
										triangle13_6.Left = triangle13_1.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			If trg3 = 1 Then
				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									Call couleur_triangle()
									' Looks for a left-hand neighbour with a d colour of 1 or 4.
									If (triangle13_6.Left - 30) = ctrl2.Left And triangle13_6.Top = ctrl2.Top Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											Call chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle13_6.Top = triangle13_1.Top
											triangle13_6.Left = triangle13_1.Left
											triangle13_6.Enabled = True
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
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									Call couleur_triangle()
									' Looks for a right-hand neighbour with a g colour of 2 or 4.
									' Its value goes to chiffre4g and sets trh3, so it fills the
									' third row of this window.
									If (triangle13_6.Left + 30) = ctrl3.Left And triangle13_6.Top = ctrl3.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											Call chiffrage()
											chiffre4g = chiffreg
											trh3 = 1
										Else
											triangle13_6.Top = triangle13_1.Top
											triangle13_6.Left = triangle13_1.Left
											triangle13_6.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If
			' Same exact-overlap rejection for the below attachment.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle13_6.Top = ctrl4.Top And triangle13_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle13_6" Then
									triangle13_6.Enabled = True
									triangle13_6.Top = triangle13_1.Top
									triangle13_6.Left = triangle13_1.Left
									triangle13_6.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h
			' In this window row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with
			' chiffre1g and row 3 pairs chiffre4g with chiffre1d.
			If trg3 = 1 Then
				Dim infoform3 As New calculseul
				infoform3.Show()
				Timer2.Enabled = True
				valide.Text = "1"
				If operation = 1 Then
					infoform3.chiffre1.Text = chiffre2b
					infoform3.chiffre2.Text = chiffre1h
					infoform3.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2b > chiffre1h Then
						infoform3.chiffre1.Text = chiffre2b
						infoform3.chiffre2.Text = chiffre1h
					Else
						infoform3.chiffre1.Text = chiffre1h
						infoform3.chiffre2.Text = chiffre2b
					End If
					infoform3.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						infoform3.chiffre1.Text = chiffre2b
						infoform3.chiffre2.Text = chiffre1h
					Else
						infoform3.chiffre1.Text = chiffre1h
						infoform3.chiffre2.Text = chiffre2b
					End If
					infoform3.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2b > chiffre1h Then
						infoform3.chiffre1.Text = chiffre2b
						infoform3.chiffre2.Text = chiffre1h
					Else
						infoform3.chiffre1.Text = chiffre1h
						infoform3.chiffre2.Text = chiffre2b
					End If
					infoform3.signe1.Text = ":"
				End If
				If trd3 = 1 Then
					If operation = 1 Then
						infoform3.chiffre3.Text = chiffre3d
						infoform3.chiffre4.Text = chiffre1g
						infoform3.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							infoform3.chiffre3.Text = chiffre3d
							infoform3.chiffre4.Text = chiffre1g
						Else
							infoform3.chiffre3.Text = chiffre1g
							infoform3.chiffre4.Text = chiffre3d
						End If
						infoform3.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							infoform3.chiffre3.Text = chiffre3d
							infoform3.chiffre4.Text = chiffre1g
						Else
							infoform3.chiffre3.Text = chiffre1g
							infoform3.chiffre4.Text = chiffre3d
						End If
						infoform3.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							infoform3.chiffre3.Text = chiffre3d
							infoform3.chiffre4.Text = chiffre1g
						Else
							infoform3.chiffre3.Text = chiffre1g
							infoform3.chiffre4.Text = chiffre3d
						End If
						infoform3.signe2.Text = ":"
					End If
				End If
				' In this attempt row 3 comes from the right-hand neighbour, not from a tile
				' above.
				If trh3 = 1 Then
					If operation = 1 Then
						infoform3.chiffre5.Text = chiffre4g
						infoform3.chiffre6.Text = chiffre1d
						infoform3.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4g > chiffre1d Then
							infoform3.chiffre5.Text = chiffre4g
							infoform3.chiffre6.Text = chiffre1d
						Else
							infoform3.chiffre5.Text = chiffre1d
							infoform3.chiffre6.Text = chiffre4g
						End If
						infoform3.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							infoform3.chiffre5.Text = chiffre4g
							infoform3.chiffre6.Text = chiffre1d
						Else
							infoform3.chiffre5.Text = chiffre1d
							infoform3.chiffre6.Text = chiffre4g
						End If
						infoform3.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4g > chiffre1d Then
							infoform3.chiffre5.Text = chiffre4g
							infoform3.chiffre6.Text = chiffre1d
						Else
							infoform3.chiffre5.Text = chiffre1d
							infoform3.chiffre6.Text = chiffre4g
						End If
						infoform3.signe3.Text = ":"
					End If
				End If
				' Unused rows and the total are blanked exactly as in the other windows.
				If trd3 = 0 Then
					infoform3.chiffre3.Text = "/"
					infoform3.chiffre4.Text = "/"
					infoform3.resultat2.Text = "/"
					infoform3.resultat2.Enabled = False
				End If
				If trh3 = 0 Then
					infoform3.chiffre5.Text = "/"
					infoform3.chiffre6.Text = "/"
					infoform3.resultat3.Text = "/"
					infoform3.resultat3.Enabled = False
				End If
				If trd3 = 0 And trh3 = 0 Then
					infoform3.total.Text = "/"
					infoform3.total.Enabled = False
				End If
				If chiffremultiple = 1 Then
					infoform3.m1.Text = nombrechiffre & " x"
					infoform3.m2.Text = nombrechiffre & " x"
					If trd3 = 1 Then
						infoform3.m3.Text = nombrechiffre & " x"
						infoform3.m4.Text = nombrechiffre & " x"
					End If
					If trh3 = 1 Then
						infoform3.m5.Text = nombrechiffre & " x"
						infoform3.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		' No attachment snapped, so the tile returns to triangle13_1's position.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle13_6.Top = triangle13_1.Top
			triangle13_6.Left = triangle13_1.Left
		End If
		' The counter grows by one per successful drop, however many rows the window shows.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
	End Sub
End Class
