' Snaps the dragged tile triangle36_5 next to a tile already on the board, checks that the
' touching sides agree through couleur_triangle and chiffrage, and opens a calculseul window with
' one sum per matched side. The handler first tries the slot to the right of an anchor, then the
' slot to its left, then the slot above it. After each placement it looks for further neighbours
' and for an occupied spot. The helpers and the window share class fields: couleur1 and chiffre
' name a side, couleur and chiffreg/chiffred/chiffreh carry the results, and operation,
' chiffremultiple and nombrechiffre shape the window.
Partial Public Class jeua2
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Handles the release of tile triangle36_5. A right click swaps in triangle36_6 in front of
	''' it, and the rest of the handler does not work on triangle36_5. The drop is tested against
	''' placed tiles in a fixed order. First it checks the slot to the right of a tile, then the
	''' slot to its left, then the slot above it. The first match snaps the tile, builds the
	''' exercise window and counts the tile.
	''' </summary>
	Private Sub triangle36_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_5.MouseUpEvent
		' A right click hides this tile, shows triangle36_6 and raises it above the other
		' controls, then returns at once, so the flags, position and counter stay as they were.
		If e.button = vbRightButton Then
			triangle36_5.Visible = False
			triangle36_6.Visible = True
			triangle36_6.BringToFront()
			Exit Sub
		End If
		If e.button = vbLeftButton Then
			' Only a left release clears _mouseDown. A release with any other button that is not a
			' right click still runs the placement below.
			_mouseDown = False
		End If
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		' Fixed values for this tile's own sides. chiffre1g is paired with the tile it sits to the
		' right of, chiffre1d with a tile to its right, and chiffre1b with a tile below it.
		chiffre1g = 6
		chiffre1d = 6
		chiffre1b = 3
		' Walks the names triangle1_2 to triangle61_6 with even suffixes only, 183 names in all.
		' Each name is found by scanning every control in Panel1, so the cost grows with names
		' times controls.
		For a = 1 To 61
			For b = 2 To 6 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Me.Panel1.Controls
					If ctrl.Name = triangle Then
						' A disabled tile counts as placed. The second test keeps anchors high
						' enough: with socle1.Top at 500 and a tile height of 53, only tiles with
						' Top below 447 qualify.
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
							' "triangle" has 8 characters, so Mid from position 9 keeps the
							' suffix. For example, triangle12_4 gives coul12_4d, which
							' couleur_triangle reads to set couleur.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()
							' The drop snaps if it lands within 10 pixels of the slot 30 pixels
							' right of the anchor. For an anchor at (Left 100, Top 200), a drop at
							' (137, 195) gives offsets 7 and -5, so it passes and moves to (130,
							' 200).
							If triangle36_5.Top - ctrl.Top <= 10 And triangle36_5.Top - ctrl.Top >= -10 And triangle36_5.Left - (ctrl.Left + 30) <= 10 And triangle36_5.Left - (ctrl.Left + 30) >= -10 Then
								' A right-side match accepts couleur 3 or 4. The other passes
								' accept 2 or 4 and 1 or 4, so 4 is accepted on every side.
								If couleur = 3 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									chiffrage()
									' chiffrage reads the side named in chiffre. Its result is
									' kept in chiffre2d as the first operand of row 1.
									chiffre2d = chiffred
									triangle36_5.Top = ctrl.Top
									triangle36_5.Left = ctrl.Left + 30
									' Disabling the tile marks it as placed. Later scans therefore
									' see this tile as a placed one.
									triangle36_5.Enabled = False
									trg1 = 1
								Else
									' When the sides clash, the tile goes back to triangle36_2's
									' position. Leaving here skips the counter and the window.
									triangle36_5.Top = triangle36_2.Top
									triangle36_5.Left = triangle36_2.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next
			Next
		Next
		' The tile is already snapped to whole positions at this point, so the neighbour tests
		' below use exact equality instead of the 10 pixel window.
		If trg1 = 1 Then
			For c = 1 To 61
				For d = 2 To 6 Step 2
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Me.Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								' This looks for a placed tile exactly 30 pixels to the right. Its
								' left-side value, chiffre3g, is paired with chiffre1d in row 2.
								If triangle36_5.Left + 30 = ctrl2.Left And triangle36_5.Top = ctrl2.Top Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										' The tile was disabled when it snapped, so a rejection
										' here re-enables it before sending it back.
										triangle36_5.Top = triangle36_2.Top
										triangle36_5.Left = triangle36_2.Left
										triangle36_5.Enabled = True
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
					For Each ctrl3 In Me.Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								couleur_triangle()
								' This looks for a placed tile exactly 53 pixels below. Its h-side
								' value, chiffre4h, is paired with chiffre1b in row 3.
								If triangle36_5.Top + 53 = ctrl3.Top And triangle36_5.Left = ctrl3.Left Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
										chiffrage()
										chiffre4h = chiffreh
										trh1 = 1
									Else
										triangle36_5.Top = triangle36_2.Top
										triangle36_5.Left = triangle36_2.Left
										triangle36_5.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next
		End If
		' Occupancy check over the odd suffixes 1, 3 and 5. If another placed tile already sits at
		' exactly this position, the drop is undone.
		For h = 1 To 61
			For i = 1 To 5 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Me.Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							' triangle36_5 has an odd suffix and was just disabled at this very
							' spot, so without the name test it would always match itself and be
							' rejected.
							If triangle36_5.Top = ctrl4.Top And triangle36_5.Left = ctrl4.Left And ctrl4.Name <> "triangle36_5" Then
								triangle36_5.Enabled = True
								triangle36_5.Top = triangle36_2.Top
								triangle36_5.Left = triangle36_2.Left
								triangle36_5.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next
			Next
		Next
		If trg1 = 1 Then
			' Every successful drop creates and shows a new calculseul window, and only then fills
			' its labels.
			Dim essai As New calculseul
			essai.Show()
			' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":".
			If operation = 1 Then
				essai.chiffre1.Text = chiffre2d
				essai.chiffre2.Text = chiffre1g
				essai.signe1.Text = "+"
			ElseIf operation = 2 Then
				' For "-" and ":" the larger value comes first. For example, chiffre2d 2 and
				' chiffre1g 6 give "6 - 2".
				If chiffre2d > chiffre1g Then
					essai.chiffre1.Text = chiffre2d
					essai.chiffre2.Text = chiffre1g
				Else
					essai.chiffre1.Text = chiffre1g
					essai.chiffre2.Text = chiffre2d
				End If
				essai.signe1.Text = "-"
			ElseIf operation = 3 Then
				Randomize()
				' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
				' or 2. This picks a random operand order for "x".
				mul = Int(2 * Rnd() + 1)
				If mul = 1 Then
					essai.chiffre1.Text = chiffre2d
					essai.chiffre2.Text = chiffre1g
				Else
					essai.chiffre1.Text = chiffre1g
					essai.chiffre2.Text = chiffre2d
				End If
				essai.signe1.Text = "x"
			ElseIf operation = 4 Then
				If chiffre2d > chiffre1g Then
					essai.chiffre1.Text = chiffre2d
					essai.chiffre2.Text = chiffre1g
				Else
					essai.chiffre1.Text = chiffre1g
					essai.chiffre2.Text = chiffre2d
				End If
				essai.signe1.Text = ":"
			End If
			'rangée 2
			If trd1 = 1 Then
				' Row 2 is filled only when a second neighbour matched.
				If operation = 1 Then
					essai.chiffre3.Text = chiffre3g
					essai.chiffre4.Text = chiffre1d
					essai.signe2.Text = "+"
				ElseIf operation = 2 Then
					If chiffre3g > chiffre1d Then
						essai.chiffre3.Text = chiffre3g
						essai.chiffre4.Text = chiffre1d
					Else
						essai.chiffre3.Text = chiffre1d
						essai.chiffre4.Text = chiffre3g
					End If
					essai.signe2.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						essai.chiffre3.Text = chiffre3g
						essai.chiffre4.Text = chiffre1d
					Else
						essai.chiffre3.Text = chiffre1d
						essai.chiffre4.Text = chiffre3g
					End If
					essai.signe2.Text = "x"
				ElseIf operation = 4 Then
					If chiffre3g > chiffre1d Then
						essai.chiffre3.Text = chiffre3g
						essai.chiffre4.Text = chiffre1d
					Else
						essai.chiffre3.Text = chiffre1d
						essai.chiffre4.Text = chiffre3g
					End If
					essai.signe2.Text = ":"
				End If
			End If
			'rangée 3
			If trh1 = 1 Then
				' Row 3 is filled only when a tile below matched.
				If operation = 1 Then
					essai.chiffre5.Text = chiffre4h
					essai.chiffre6.Text = chiffre1b
					essai.signe3.Text = "+"
				ElseIf operation = 2 Then
					If chiffre4h > chiffre1b Then
						essai.chiffre5.Text = chiffre4h
						essai.chiffre6.Text = chiffre1b
					Else
						essai.chiffre5.Text = chiffre1b
						essai.chiffre6.Text = chiffre4h
					End If
					essai.signe3.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						essai.chiffre5.Text = chiffre4h
						essai.chiffre6.Text = chiffre1b
					Else
						essai.chiffre5.Text = chiffre1b
						essai.chiffre6.Text = chiffre4h
					End If
					essai.signe3.Text = "x"
				ElseIf operation = 4 Then
					If chiffre4h > chiffre1b Then
						essai.chiffre5.Text = chiffre4h
						essai.chiffre6.Text = chiffre1b
					Else
						essai.chiffre5.Text = chiffre1b
						essai.chiffre6.Text = chiffre4h
					End If
					essai.signe3.Text = ":"
				End If
			End If
			' A row with no neighbour shows "/" and its result box is disabled.
			If trd1 = 0 Then
				essai.chiffre3.Text = "/"
				essai.chiffre4.Text = "/"
				essai.resultat2.Text = "/"
				essai.resultat2.Enabled = False
			End If
			If trh1 = 0 Then
				essai.chiffre5.Text = "/"
				essai.chiffre6.Text = "/"
				essai.resultat3.Text = "/"
				essai.resultat3.Enabled = False
			End If

			' The total stays usable as long as at least one extra row exists beside row 1.
			If trd1 = 0 And trh1 = 0 Then
				essai.total.Text = "/"
				essai.total.Enabled = False
			End If
			' When chiffremultiple is 1, each operand label of a filled row is prefixed with
			' nombrechiffre followed by " x". Rows that were not filled keep their labels.
			If chiffremultiple = 1 Then
				essai.m1.Text = nombrechiffre & " x"
				essai.m2.Text = nombrechiffre & " x"
				If trd1 = 1 Then
					essai.m3.Text = nombrechiffre & " x"
					essai.m4.Text = nombrechiffre & " x"
				End If
				If trh1 = 1 Then
					essai.m5.Text = nombrechiffre & " x"
					essai.m6.Text = nombrechiffre & " x"
				End If
			End If
		End If
		' The left slot is tried only when no right-slot anchor matched.
		If trg1 = 0 Then

			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Me.Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()
								' This mirrors the right-slot test with the slot 30 pixels to the
								' left. An anchor at Left 100 accepts drops with Left between 60
								' and 80 and snaps them to 70.
								If triangle36_5.Top - ctrl.Top <= 10 And triangle36_5.Top - ctrl.Top >= -10 And triangle36_5.Left - (ctrl.Left - 30) <= 10 And triangle36_5.Left - (ctrl.Left - 30) >= -10 Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										chiffre2g = chiffreg
										triangle36_5.Top = ctrl.Top
										triangle36_5.Left = ctrl.Left - 30
										triangle36_5.Enabled = False
										trg2 = 1
										' gauche is set only on this path.
										gauche = 1
									Else
										triangle36_5.Top = triangle36_2.Top
										triangle36_5.Left = triangle36_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next

			' With the tile now left of its anchor, this looks for a neighbour 30 pixels further
			' left. That tile's d side is paired with chiffre1g.
			If trg2 = 1 Then
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Me.Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle36_5.Left - 30 = ctrl2.Left And triangle36_5.Top = ctrl2.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle36_5.Top = triangle36_2.Top
											triangle36_5.Left = triangle36_2.Left
											triangle36_5.Enabled = True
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
						For Each ctrl3 In Me.Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
									couleur_triangle()
									' The tile-below test is the same as in the first attempt and
									' also fills chiffre4h.
									If triangle36_5.Top + 53 = ctrl3.Top And triangle36_5.Left = ctrl3.Left Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
											chiffrage()
											chiffre4h = chiffreh
											trh2 = 1
										Else
											triangle36_5.Top = triangle36_2.Top
											triangle36_5.Left = triangle36_2.Left
											triangle36_5.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next
					Next
				Next
			End If

			' The same occupancy check, run against the left-slot position.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Me.Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle36_5.Top = ctrl4.Top And triangle36_5.Left = ctrl4.Left And ctrl4.Name <> "triangle36_5" Then
									triangle36_5.Enabled = True
									triangle36_5.Top = triangle36_2.Top
									triangle36_5.Left = triangle36_2.Left
									triangle36_5.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next
				Next
			Next

			' Row 1 pairs the anchor's g value with chiffre1d, because the anchor lies to the
			' right of this tile.
			If trg2 = 1 Then
				Dim essai As New calculseul
				essai.Show()
				If operation = 1 Then
					essai.chiffre1.Text = chiffre2g
					essai.chiffre2.Text = chiffre1d
					essai.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2g > chiffre1d Then
						essai.chiffre1.Text = chiffre2g
						essai.chiffre2.Text = chiffre1d
					Else
						essai.chiffre1.Text = chiffre1d
						essai.chiffre2.Text = chiffre2g
					End If
					essai.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						essai.chiffre1.Text = chiffre2g
						essai.chiffre2.Text = chiffre1d
					Else
						essai.chiffre1.Text = chiffre1d
						essai.chiffre2.Text = chiffre2g
					End If
					essai.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2g > chiffre1d Then
						essai.chiffre1.Text = chiffre2g
						essai.chiffre2.Text = chiffre1d
					Else
						essai.chiffre1.Text = chiffre1d
						essai.chiffre2.Text = chiffre2g
					End If
					essai.signe1.Text = ":"
				End If

				'rangée 2
				If trd2 = 1 Then
					If operation = 1 Then
						essai.chiffre3.Text = chiffre3d
						essai.chiffre4.Text = chiffre1g
						essai.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							essai.chiffre3.Text = chiffre3d
							essai.chiffre4.Text = chiffre1g
						Else
							essai.chiffre3.Text = chiffre1g
							essai.chiffre4.Text = chiffre3d
						End If
						essai.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							essai.chiffre3.Text = chiffre3d
							essai.chiffre4.Text = chiffre1g
						Else
							essai.chiffre3.Text = chiffre1g
							essai.chiffre4.Text = chiffre3d
						End If
						essai.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							essai.chiffre3.Text = chiffre3d
							essai.chiffre4.Text = chiffre1g
						Else
							essai.chiffre3.Text = chiffre1g
							essai.chiffre4.Text = chiffre3d
						End If
						essai.signe2.Text = ":"
					End If
				End If
				'rangée 3
				If trh2 = 1 Then
					If operation = 1 Then
						essai.chiffre5.Text = chiffre4h
						essai.chiffre6.Text = chiffre1b
						essai.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4h > chiffre1b Then
							essai.chiffre5.Text = chiffre4h
							essai.chiffre6.Text = chiffre1b
						Else
							essai.chiffre5.Text = chiffre1b
							essai.chiffre6.Text = chiffre4h
						End If
						essai.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							essai.chiffre5.Text = chiffre4h
							essai.chiffre6.Text = chiffre1b
						Else
							essai.chiffre5.Text = chiffre1b
							essai.chiffre6.Text = chiffre4h
						End If
						essai.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4h > chiffre1b Then
							essai.chiffre5.Text = chiffre4h
							essai.chiffre6.Text = chiffre1b
						Else
							essai.chiffre5.Text = chiffre1b
							essai.chiffre6.Text = chiffre4h
						End If
						essai.signe3.Text = ":"
					End If
				End If
				If trd2 = 0 Then
					essai.chiffre3.Text = "/"
					essai.chiffre4.Text = "/"
					essai.resultat2.Text = "/"
					essai.resultat2.Enabled = False
				End If
				If trh2 = 0 Then
					essai.chiffre5.Text = "/"
					essai.chiffre6.Text = "/"
					essai.resultat3.Text = "/"
					essai.resultat3.Enabled = False
				End If

				If trd2 = 0 And trh2 = 0 Then
					essai.total.Text = "/"
					essai.total.Enabled = False
				End If
				If chiffremultiple = 1 Then
					essai.m1.Text = nombrechiffre & " x"
					essai.m2.Text = nombrechiffre & " x"
					If trd2 = 1 Then
						essai.m3.Text = nombrechiffre & " x"
						essai.m4.Text = nombrechiffre & " x"
					End If
					If trh2 = 1 Then
						essai.m5.Text = nombrechiffre & " x"
						essai.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		' The slot above an anchor is tried only when neither side slot matched.
		If trg1 = 0 And trg2 = 0 Then
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Me.Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
								couleur_triangle()
								' Top - ctrl.Top + 53 measures the distance from a spot 53 pixels
								' above the anchor. An anchor at Top 300 accepts drops with Top
								' between 237 and 257, within 10 pixels horizontally.
								If triangle36_5.Top - ctrl.Top + 53 <= 10 And triangle36_5.Top - ctrl.Top + 53 >= -10 And triangle36_5.Left - ctrl.Left <= 10 And triangle36_5.Left - ctrl.Left >= -10 Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "h"
										chiffrage()
										chiffre2h = chiffreh
										' The tile snaps 53 pixels above the anchor and aligns
										' with its Left.
										triangle36_5.Top = ctrl.Top - 53
										triangle36_5.Left = ctrl.Left
										triangle36_5.Enabled = False
										trg3 = 1
									Else
										triangle36_5.Top = triangle36_2.Top
										triangle36_5.Left = triangle36_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next
			' Looks for a neighbour 30 pixels to the left, whose d value goes into chiffre3d.
			If trg3 = 1 Then
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Me.Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle36_5.Left - 30 = ctrl2.Left And triangle36_5.Top = ctrl2.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle36_5.Top = triangle36_2.Top
											triangle36_5.Left = triangle36_2.Left
											triangle36_5.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next
					Next
				Next
			End If

			' Looks for a neighbour 30 pixels to the right, checked on its g side.
			If trg3 = 1 Then
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Me.Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()
									If triangle36_5.Left + 30 = ctrl3.Left And triangle36_5.Top = ctrl3.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
											chiffrage()
											chiffre3g = chiffreg
											trd3 = 1
										Else
											triangle36_5.Top = triangle36_2.Top
											triangle36_5.Left = triangle36_2.Left
											triangle36_5.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next
					Next
				Next
			End If
			' The same occupancy check, run against the position above the anchor.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Me.Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle36_5.Top = ctrl4.Top And triangle36_5.Left = ctrl4.Left And ctrl4.Name <> "triangle36_5" Then
									triangle36_5.Enabled = True
									triangle36_5.Top = triangle36_2.Top
									triangle36_5.Left = triangle36_2.Left
									triangle36_5.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next
				Next
			Next
			' Row 1 pairs the lower anchor's h value chiffre2h with chiffre1b.
			If trg3 = 1 Then
				Dim essai As New calculseul
				essai.Show()
				If operation = 1 Then
					essai.chiffre1.Text = chiffre2h
					essai.chiffre2.Text = chiffre1b
					essai.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2h > chiffre1b Then
						essai.chiffre1.Text = chiffre2h
						essai.chiffre2.Text = chiffre1b
					Else
						essai.chiffre1.Text = chiffre1b
						essai.chiffre2.Text = chiffre2h
					End If
					essai.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						essai.chiffre1.Text = chiffre2h
						essai.chiffre2.Text = chiffre1b
					Else
						essai.chiffre1.Text = chiffre1b
						essai.chiffre2.Text = chiffre2h
					End If
					essai.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2h > chiffre1b Then
						essai.chiffre1.Text = chiffre2h
						essai.chiffre2.Text = chiffre1b
					Else
						essai.chiffre1.Text = chiffre1b
						essai.chiffre2.Text = chiffre2h
					End If
					essai.signe1.Text = ":"
				End If
				'rangée 2
				If trd3 = 1 Then
					If operation = 1 Then
						essai.chiffre3.Text = chiffre3d
						essai.chiffre4.Text = chiffre1g
						essai.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							essai.chiffre3.Text = chiffre3d
							essai.chiffre4.Text = chiffre1g
						Else
							essai.chiffre3.Text = chiffre1g
							essai.chiffre4.Text = chiffre3d
						End If
						essai.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							essai.chiffre3.Text = chiffre3d
							essai.chiffre4.Text = chiffre1g
						Else
							essai.chiffre3.Text = chiffre1g
							essai.chiffre4.Text = chiffre3d
						End If
						essai.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							essai.chiffre3.Text = chiffre3d
							essai.chiffre4.Text = chiffre1g
						Else
							essai.chiffre3.Text = chiffre1g
							essai.chiffre4.Text = chiffre3d
						End If
						essai.signe2.Text = ":"
					End If
				End If
				'rangée 3
				If trh3 = 1 Then
					If operation = 1 Then
						essai.chiffre5.Text = chiffre4h
						essai.chiffre6.Text = chiffre1b
						essai.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4h > chiffre1b Then
							essai.chiffre5.Text = chiffre4h
							essai.chiffre6.Text = chiffre1b
						Else
							essai.chiffre5.Text = chiffre1b
							essai.chiffre6.Text = chiffre4h
						End If
						essai.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							essai.chiffre5.Text = chiffre4h
							essai.chiffre6.Text = chiffre1b
						Else
							essai.chiffre5.Text = chiffre1b
							essai.chiffre6.Text = chiffre4h
						End If
						essai.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4h > chiffre1b Then
							essai.chiffre5.Text = chiffre4h
							essai.chiffre6.Text = chiffre1b
						Else
							essai.chiffre5.Text = chiffre1b
							essai.chiffre6.Text = chiffre4h
						End If
						essai.signe3.Text = ":"
					End If
				End If
				If trd3 = 0 Then
					essai.chiffre3.Text = "/"
					essai.chiffre4.Text = "/"
					essai.resultat2.Text = "/"
					essai.resultat2.Enabled = False
				End If
				If trh3 = 0 Then
					essai.chiffre5.Text = "/"
					essai.chiffre6.Text = "/"
					essai.resultat3.Text = "/"
					essai.resultat3.Enabled = False
				End If
				If trd3 = 0 And trh3 = 0 Then
					essai.total.Text = "/"
					essai.total.Enabled = False
				End If
				If chiffremultiple = 1 Then
					essai.m1.Text = nombrechiffre & " x"
					essai.m2.Text = nombrechiffre & " x"
					If trd3 = 1 Then
						essai.m3.Text = nombrechiffre & " x"
						essai.m4.Text = nombrechiffre & " x"
					End If
					If trh3 = 1 Then
						essai.m5.Text = nombrechiffre & " x"
						essai.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		' Only a drop that snapped through one of the three attempts raises compteurtriangle and
		' shows it in compteur.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
		' If no attempt matched, the tile returns to triangle36_2's position and stays enabled.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle36_5.Top = triangle36_2.Top
			triangle36_5.Left = triangle36_2.Left
		End If
	End Sub

End Class
