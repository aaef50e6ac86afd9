' Handles the mouse release on the draggable piece triangle32_4 of the jeua2 form: it either snaps
' the piece beside an already placed piece and opens a calculseul window, or sends it back to
' triangle32_1's position. A right click swaps it for triangle32_5 instead. A left release tries
' three placements in turn: to the right of a placed piece, to its left, then below it, and each
' later attempt runs only when the earlier ones did not snap. Each attempt sets couleur1 or
' chiffre, calls couleur_triangle or chiffrage, then reads couleur or chiffred/chiffreg/chiffreb,
' so these shared form fields carry values between the calls. A mismatched side or an occupied
' spot returns the piece, and a successful snap increments compteurtriangle.
Option Strict Off
Option Explicit On

Imports AxTransPicture

Partial Public Class jeua2
	Inherits System.Windows.Forms.Form

#Region "Méthodes"

	''' <summary>
	''' Runs once per release. Every placement decision is made here from the current Top/Left of
	''' triangle32_4 and of the controls in Panel1. Controls with Enabled = False count as placed
	''' pieces.
	''' </summary>
	Private Sub triangle32_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_4.MouseUpEvent

		'si clic droit, triangle32_4 est remplacé par triangle32_5
		If e.button = 2 Then
			' A right click swaps the shown piece for triangle32_5, and the placement logic below
			' does not run for triangle32_4.
			triangle32_4.Visible = False
			triangle32_5.Visible = True
			' Raising triangle32_5 in the z-order keeps the swapped piece drawn above any control
			' it overlaps.
			triangle32_5.BringToFront()
			Exit Sub
		End If

		'si clic gauche
		If e.button = 1 Then
			' Only a left release clears _mouseDown. A right release has already left the handler
			' above, and other buttons leave the flag unchanged while still running the placement
			' logic below.
			_mouseDown = False
		End If

		'pour la grande boucle qui suit : 
		'si le triangle se situe à gauche du compte, alors 'trg1' vaut 0, sinon 'trg1' vaut 1
		'si le triangle se situe à droite du compte, alors 'trg1' vaut 1, sinon 'trg1' vaut 0
		'si le triangle se situe en haut du compte, alors 'trg1' vaut 1, sinon 'trg1' vaut 0
		trg1 = 0
		trd1 = 0
		trh1 = 0

		'si le triangle se situe à gauche du compte, alors 'trg2' vaut 0, sinon 'trg2' vaut 1
		'si le triangle se situe à droite du compte, alors 'trg2' vaut 1, sinon 'trg2' vaut 0
		'si le triangle se situe en haut du compte, alors 'trg2' vaut 1, sinon 'trg2' vaut 0
		trg2 = 0
		trd2 = 0
		trh2 = 0

		'si le triangle se situe à gauche du compte, alors 'trg3' vaut 0, sinon 'trg3' vaut 1
		'si le triangle se situe à droite du compte, alors 'trg3' vaut 1, sinon 'trg3' vaut 0
		'si le triangle se situe en haut du compte, alors 'trg3' vaut 1, sinon 'trg3' vaut 0
		trg3 = 0
		trd3 = 0
		trh3 = 0

		' These three are reset to 1 on every release. Each calculation row built below pairs one
		' neighbour value with one of them.
		chiffre1g = 1
		chiffre1d = 1
		chiffre1h = 1
		' Builds names triangle1_1, triangle1_3, triangle1_5 … triangle61_5, covering 183 names,
		' and looks each up by a linear pass over Panel1.Controls. Names with no matching control
		' are simply never matched. The loop does not stop on a snap, so triangles later in the
		' order are tested against the already snapped position.
		For a = 1 To 61 Step 1
			For b = 1 To 5 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' Only placed pieces are candidates, and only while triangle32_4 lies
						' above socle1 by at least one triangle height. For example, with
						' socle1.Top = 500 and a height of 53, Top must be below 447.
						If ctrl.Enabled = False And triangle32_4.Top < socle1.Top - triangle1_1.Height Then
							' Mid from position 9 drops the 8-letter "triangle" prefix. For
							' example, "triangle5_3" gives "5_3", and couleur1 becomes "coul5_3d",
							' the key for that piece's right side.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()
							' Accepts a drop within ±10 px of the slot 30 px to the right of the
							' candidate. With ctrl at Left 200 and Top 100, a drop at Left 236 and
							' Top 95 gives 236−230 = 6 and −5, so it matches.
							If triangle32_4.Top - ctrl.Top <= 10 And triangle32_4.Top - ctrl.Top >= -10 And triangle32_4.Left - (ctrl.Left + 30) <= 10 And triangle32_4.Left - (ctrl.Left + 30) >= -10 Then
								' Only couleur values 3 or 4 on the candidate's right side allow
								' this snap. Any other value at a matching spot rejects the drop
								' immediately.
								If couleur = 3 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									chiffrage()
									chiffre2d = chiffred
									' Snaps to the exact slot, so the following neighbour checks
									' can compare coordinates with plain equality.
									triangle32_4.Top = ctrl.Top
									triangle32_4.Left = ctrl.Left + 30
									' Disabling it makes the piece count as placed for the scans,
									' since they only consider disabled controls.
									triangle32_4.Enabled = False
									trg1 = 1
								Else
									' The drop is rejected. The piece returns to triangle32_1's
									' position and the handler ends with no calculation and no
									' counter change.
									triangle32_4.Top = triangle32_1.Top
									triangle32_4.Left = triangle32_1.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next
			Next b
		Next a

		' Second check after a right-side snap: looks for a placed piece directly to the right of
		' triangle32_4 and tests that piece's left side ("g"), whose value becomes chiffre3g.
		If trg1 = 1 Then
			For c = 1 To 61 Step 1
				For d = 1 To 5 Step 2
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								' Unlike the ±10 drop test, this requires the coordinates to agree
								' to the pixel.
								If triangle32_4.Left + 30 = ctrl2.Left And triangle32_4.Top = ctrl2.Top Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										' A mismatching neighbour undoes the snap. The piece moves
										' back and is re-enabled so it can be dragged again.
										triangle32_4.Top = triangle32_1.Top
										triangle32_4.Left = triangle32_1.Left
										triangle32_4.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next d
			Next c
		End If

		' Third check: a placed piece exactly 53 px higher at the same Left, whose bottom side
		' ("b") must be colour 1 or 4. Its value becomes chiffre4b.
		If trg1 = 1 Then
			For f = 1 To 61 Step 1
				For g = 1 To 5 Step 2
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
								couleur_triangle()
								' For example, with triangle32_4 at Top 153, only a piece at Top
								' 100 and the same Left matches.
								If triangle32_4.Top - 53 = ctrl3.Top And triangle32_4.Left = ctrl3.Left Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
										chiffrage()
										chiffre4b = chiffreb
										trh1 = 1
									Else
										triangle32_4.Top = triangle32_1.Top
										triangle32_4.Left = triangle32_1.Left
										triangle32_4.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next g
			Next f
		End If

		' Occupancy check over the even-suffixed pieces (_2, _4, _6). If another placed piece
		' already sits at exactly this position, the drop is cancelled. This runs even when no
		' snap happened, using the raw drop position.
		For h = 1 To 61 Step 1
			For i = 2 To 6 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							' triangle32_4 itself has an even suffix and is disabled after a snap,
							' so it is excluded by name to avoid matching itself.
							If triangle32_4.Top = ctrl4.Top And triangle32_4.Left = ctrl4.Left And ctrl4.Name <> "triangle32_4" Then
								triangle32_4.Enabled = True
								triangle32_4.Top = triangle32_1.Top
								triangle32_4.Left = triangle32_1.Left
								triangle32_4.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next
			Next i
		Next h

		' Opens a new calculseul window for each successful right-side snap. Row 1 always pairs
		' chiffre2d with chiffre1g. Rows 2 and 3 are filled only when the matching neighbour was
		' found.
		If trg1 = 1 Then
			Dim f5 As New calculseul
			f5.Show()
			' operation selects the sign: 1 "+", 2 "-", 3 "x", 4 ":".
			If operation = 1 Then f5.chiffre1.Text = chiffre2d : f5.chiffre2.Text = chiffre1g : f5.signe1.Text = "+"
			' For subtraction the larger value is written first, so the displayed difference is
			' never negative. Division below uses the same ordering.
			If operation = 2 Then If chiffre2d > chiffre1g Then f5.chiffre1.Text = chiffre2d : f5.chiffre2.Text = chiffre1g Else f5.chiffre1.Text = chiffre1g : f5.chiffre2.Text = chiffre2d
			If operation = 2 Then f5.signe1.Text = "-"
			' Rnd is in [0,1), so Int(2·Rnd + 1) is 1 or 2. For example, Rnd = 0.7 gives Int(2.4)
			' = 2, which puts chiffre1g first.
			If operation = 3 Then Randomize() : mul = Int((2 - 1 + 1) * Rnd() + 1)
			If operation = 3 Then If mul = 1 Then f5.chiffre1.Text = chiffre2d : f5.chiffre2.Text = chiffre1g Else f5.chiffre1.Text = chiffre1g : f5.chiffre2.Text = chiffre2d
			If operation = 3 Then f5.signe1.Text = "x"
			If operation = 4 Then If chiffre2d > chiffre1g Then f5.chiffre1.Text = chiffre2d : f5.chiffre2.Text = chiffre1g Else f5.chiffre1.Text = chiffre1g : f5.chiffre2.Text = chiffre2d
			If operation = 4 Then f5.signe1.Text = ":"

			' Row 2 pairs the right-hand neighbour's value chiffre3g with chiffre1d, using the
			' same operation rules as row 1.
			If trd1 = 1 Then
				If operation = 1 Then f5.chiffre3.Text = chiffre3g : f5.chiffre4.Text = chiffre1d : f5.signe2.Text = "+"
				If operation = 2 Then If chiffre3g > chiffre1d Then f5.chiffre3.Text = chiffre3g : f5.chiffre4.Text = chiffre1d Else f5.chiffre3.Text = chiffre1d : f5.chiffre4.Text = chiffre3g
				If operation = 2 Then f5.signe2.Text = "-"
				If operation = 3 Then Randomize() : mul = Int((2 - 1 + 1) * Rnd() + 1)
				If operation = 3 Then If mul = 1 Then f5.chiffre3.Text = chiffre3g : f5.chiffre4.Text = chiffre1d Else f5.chiffre3.Text = chiffre1d : f5.chiffre4.Text = chiffre3g
				If operation = 3 Then f5.signe2.Text = "x"
				If operation = 4 Then If chiffre3g > chiffre1d Then f5.chiffre3.Text = chiffre3g : f5.chiffre4.Text = chiffre1d Else f5.chiffre3.Text = chiffre1d : f5.chiffre4.Text = chiffre3g
				If operation = 4 Then f5.signe2.Text = ":"
			End If

			' Row 3 pairs the upper neighbour's value chiffre4b with chiffre1h.
			If trh1 = 1 Then
				If operation = 1 Then f5.chiffre5.Text = chiffre4b : f5.chiffre6.Text = chiffre1h : f5.signe3.Text = "+"
				If operation = 2 Then If chiffre4b > chiffre1h Then f5.chiffre5.Text = chiffre4b : f5.chiffre6.Text = chiffre1h Else f5.chiffre5.Text = chiffre1h : f5.chiffre6.Text = chiffre4b
				If operation = 2 Then f5.signe3.Text = "-"
				If operation = 3 Then Randomize() : mul = Int((2 - 1 + 1) * Rnd() + 1)
				If operation = 3 Then If mul = 1 Then f5.chiffre5.Text = chiffre4b : f5.chiffre6.Text = chiffre1h Else f5.chiffre5.Text = chiffre1h : f5.chiffre6.Text = chiffre4b
				If operation = 3 Then f5.signe3.Text = "x"
				If operation = 4 Then If chiffre4b > chiffre1h Then f5.chiffre5.Text = chiffre4b : f5.chiffre6.Text = chiffre1h Else f5.chiffre5.Text = chiffre1h : f5.chiffre6.Text = chiffre4b
				If operation = 4 Then f5.signe3.Text = ":"
			End If

			' A missing neighbour fills its row with "/" and disables that row's result field.
			If trd1 = 0 Then f5.chiffre3.Text = "/" : f5.chiffre4.Text = "/" : f5.resultat2.Text = "/" : f5.resultat2.Enabled = False
			If trh1 = 0 Then f5.chiffre5.Text = "/" : f5.chiffre6.Text = "/" : f5.resultat3.Text = "/" : f5.resultat3.Enabled = False
			' The total field is disabled only when both rows 2 and 3 are missing, leaving a
			' single calculation.
			If trd1 = 0 And trh1 = 0 Then f5.total.Text = "/" : f5.total.Enabled = False

			' When chiffremultiple is 1, each operand shown gets a "nombrechiffre x" prefix label,
			' but only on rows that hold real values.
			If chiffremultiple = 1 Then
				f5.m1.Text = nombrechiffre & " x"
				f5.m2.Text = nombrechiffre & " x"
				If trd1 = 1 Then f5.m3.Text = nombrechiffre & " x"
				If trd1 = 1 Then f5.m4.Text = nombrechiffre & " x"
				If trh1 = 1 Then f5.m5.Text = nombrechiffre & " x"
				If trh1 = 1 Then f5.m6.Text = nombrechiffre & " x"
			End If


		End If


		' Mirror case, tried only when no right-side snap happened: the piece snaps 30 px to the
		' left of a placed piece whose left side ("g") is colour 2 or 4.
		If trg1 = 0 Then
			For a = 1 To 61 Step 1
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And triangle32_4.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()
								' Tolerance is ±10 px around ctrl.Left − 30. With ctrl at Left
								' 200, drops between Left 160 and 180 match.
								If triangle32_4.Top - ctrl.Top <= 10 And triangle32_4.Top - ctrl.Top >= -10 And triangle32_4.Left - (ctrl.Left - 30) <= 10 And triangle32_4.Left - (ctrl.Left - 30) >= -10 Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										chiffre2g = chiffreg
										triangle32_4.Top = ctrl.Top
										triangle32_4.Left = ctrl.Left - 30
										triangle32_4.Enabled = False
										trg2 = 1
										' gauche is set only in this left-side case.
										gauche = 1
									Else
										triangle32_4.Top = triangle32_1.Top
										triangle32_4.Left = triangle32_1.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next b
			Next a

			' Checks for a placed piece directly to the left of the snapped piece. Its right side
			' ("d") must be colour 3 or 4, and its value becomes chiffre3d.
			If trg2 = 1 Then
				For c = 1 To 61 Step 1
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle32_4.Left - 30 = ctrl2.Left And triangle32_4.Top = ctrl2.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle32_4.Top = triangle32_1.Top
											triangle32_4.Left = triangle32_1.Left
											triangle32_4.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next
					Next d
				Next c
			End If

			' Same upper-neighbour check as in the first case, writing into the same chiffre4b
			' field.
			If trg2 = 1 Then
				For f = 1 To 61 Step 1
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
									couleur_triangle()
									If triangle32_4.Top - 53 = ctrl3.Top And triangle32_4.Left = ctrl3.Left Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
											chiffrage()
											chiffre4b = chiffreb
											trh2 = 1
										Else
											triangle32_4.Top = triangle32_1.Top
											triangle32_4.Left = triangle32_1.Left
											triangle32_4.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next
					Next g
				Next f
			End If

			' Repeats the occupancy check against the left-side snap position.
			For h = 1 To 61 Step 1
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle32_4.Top = ctrl4.Top And triangle32_4.Left = ctrl4.Left And ctrl4.Name <> "triangle32_4" Then
									triangle32_4.Enabled = True
									triangle32_4.Top = triangle32_1.Top
									triangle32_4.Left = triangle32_1.Left
									triangle32_4.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next
				Next i
			Next h

			' Row 1 here pairs chiffre2g with chiffre1d, the opposite sides from the right-side
			' case.
			If trg2 = 1 Then
				Dim f6 As New calculseul
				f6.Show()
				If operation = 1 Then f6.chiffre1.Text = chiffre2g : f6.chiffre2.Text = chiffre1d : f6.signe1.Text = "+"
				If operation = 2 Then If chiffre2g > chiffre1d Then f6.chiffre1.Text = chiffre2g : f6.chiffre2.Text = chiffre1d Else f6.chiffre1.Text = chiffre1d : f6.chiffre2.Text = chiffre2g
				If operation = 2 Then f6.signe1.Text = "-"
				If operation = 3 Then Randomize() : mul = Int((2 - 1 + 1) * Rnd() + 1)
				If operation = 3 Then If mul = 1 Then f6.chiffre1.Text = chiffre2g : f6.chiffre2.Text = chiffre1d Else f6.chiffre1.Text = chiffre1d : f6.chiffre2.Text = chiffre2g
				If operation = 3 Then f6.signe1.Text = "x"
				If operation = 4 Then If chiffre2g > chiffre1d Then f6.chiffre1.Text = chiffre2g : f6.chiffre2.Text = chiffre1d Else f6.chiffre1.Text = chiffre1d : f6.chiffre2.Text = chiffre2g
				If operation = 4 Then f6.signe1.Text = ":"

				' Row 2 pairs chiffre3d, from the left-hand neighbour, with chiffre1g.
				If trd2 = 1 Then
					If operation = 1 Then f6.chiffre3.Text = chiffre3d : f6.chiffre4.Text = chiffre1g : f6.signe2.Text = "+"
					If operation = 2 Then If chiffre3d > chiffre1g Then f6.chiffre3.Text = chiffre3d : f6.chiffre4.Text = chiffre1g Else f6.chiffre3.Text = chiffre1g : f6.chiffre4.Text = chiffre3d
					If operation = 2 Then f6.signe2.Text = "-"
					If operation = 3 Then Randomize() : mul = Int((2 - 1 + 1) * Rnd() + 1)
					If operation = 3 Then If mul = 1 Then f6.chiffre3.Text = chiffre3d : f6.chiffre4.Text = chiffre1g Else f6.chiffre3.Text = chiffre1g : f6.chiffre4.Text = chiffre3d
					If operation = 3 Then f6.signe2.Text = "x"
					If operation = 4 Then If chiffre3d > chiffre1g Then f6.chiffre3.Text = chiffre3d : f6.chiffre4.Text = chiffre1g Else f6.chiffre3.Text = chiffre1g : f6.chiffre4.Text = chiffre3d
					If operation = 4 Then f6.signe2.Text = ":"
				End If

				' Row 3 pairs chiffre4b with chiffre1h, as in the first case.
				If trh2 = 1 Then
					If operation = 1 Then f6.chiffre5.Text = chiffre4b : f6.chiffre6.Text = chiffre1h : f6.signe3.Text = "+"
					If operation = 2 Then If chiffre4b > chiffre1h Then f6.chiffre5.Text = chiffre4b : f6.chiffre6.Text = chiffre1h Else f6.chiffre5.Text = chiffre1h : f6.chiffre6.Text = chiffre4b
					If operation = 2 Then f6.signe3.Text = "-"
					If operation = 3 Then Randomize() : mul = Int((2 - 1 + 1) * Rnd() + 1)
					If operation = 3 Then If mul = 1 Then f6.chiffre5.Text = chiffre4b : f6.chiffre6.Text = chiffre1h Else f6.chiffre5.Text = chiffre1h : f6.chiffre6.Text = chiffre4b
					If operation = 3 Then f6.signe3.Text = "x"
					If operation = 4 Then If chiffre4b > chiffre1h Then f6.chiffre5.Text = chiffre4b : f6.chiffre6.Text = chiffre1h Else f6.chiffre5.Text = chiffre1h : f6.chiffre6.Text = chiffre4b
					If operation = 4 Then f6.signe3.Text = ":"
				End If

				' Same "/" filling for absent neighbours, based on trd2 and trh2.
				If trd2 = 0 Then f6.chiffre3.Text = "/" : f6.chiffre4.Text = "/" : f6.resultat2.Text = "/" : f6.resultat2.Enabled = False
				If trh2 = 0 Then f6.chiffre5.Text = "/" : f6.chiffre6.Text = "/" : f6.resultat3.Text = "/" : f6.resultat3.Enabled = False
				If trd2 = 0 And trh2 = 0 Then f6.total.Text = "/" : f6.total.Enabled = False

				' Multiplier labels follow the same rule as in the first case, keyed on trd2 and
				' trh2.
				If chiffremultiple = 1 Then
					f6.m1.Text = nombrechiffre & " x"
					f6.m2.Text = nombrechiffre & " x"
					If trd2 = 1 Then f6.m3.Text = nombrechiffre & " x"
					If trd2 = 1 Then f6.m4.Text = nombrechiffre & " x"
					If trh2 = 1 Then f6.m5.Text = nombrechiffre & " x"
					If trh2 = 1 Then f6.m6.Text = nombrechiffre & " x"
				End If


			End If
		End If

		' Last case: the piece snaps 53 px below a placed piece whose bottom side ("b") is colour
		' 1 or 4.
		If trg1 = 0 And trg2 = 0 Then
			For a = 1 To 61 Step 1
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And triangle32_4.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
								couleur_triangle()
								' With ctrl at Top 100, a drop at Top 160 gives 160−100−53 = 7,
								' which is within tolerance, and the piece snaps to Top 153.
								If triangle32_4.Top - ctrl.Top - 53 <= 10 And triangle32_4.Top - ctrl.Top - 53 >= -10 And triangle32_4.Left - ctrl.Left <= 10 And triangle32_4.Left - ctrl.Left >= -10 Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "b"
										chiffrage()
										chiffre2b = chiffreb
										triangle32_4.Top = ctrl.Top + 53
										triangle32_4.Left = ctrl.Left
										triangle32_4.Enabled = False
										trg3 = 1
									Else
										triangle32_4.Top = triangle32_1.Top
										triangle32_4.Left = triangle32_1.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next b
			Next a

			' Checks for a left neighbour's right side ("d"), whose value becomes chiffre3d, for
			' row 2.
			If trg3 = 1 Then
				For c = 1 To 61 Step 1
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle32_4.Left - 30 = ctrl2.Left And triangle32_4.Top = ctrl2.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle32_4.Top = triangle32_1.Top
											triangle32_4.Left = triangle32_1.Left
											triangle32_4.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next
					Next d
				Next c
			End If

			' Checks for a right neighbour's left side ("g"), whose value becomes chiffre4g, for
			' row 3. Here trh3 marks this side neighbour, not a piece above.
			If trg3 = 1 Then
				For f = 1 To 61 Step 1
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()
									If triangle32_4.Left + 30 = ctrl3.Left And triangle32_4.Top = ctrl3.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											chiffrage()
											chiffre4g = chiffreg
											trh3 = 1
										Else
											triangle32_4.Top = triangle32_1.Top
											triangle32_4.Left = triangle32_1.Left
											triangle32_4.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next
					Next g
				Next f
			End If

			' Occupancy check for the below-snap position.
			For h = 1 To 61 Step 1
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle32_4.Top = ctrl4.Top And triangle32_4.Left = ctrl4.Left And ctrl4.Name <> "triangle32_4" Then
									triangle32_4.Enabled = True
									triangle32_4.Top = triangle32_1.Top
									triangle32_4.Left = triangle32_1.Left
									triangle32_4.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next
				Next i
			Next h

			' Row 1 pairs chiffre2b, from the piece above, with chiffre1h.
			If trg3 = 1 Then
				Dim f7 As New calculseul
				f7.Show()
				If operation = 1 Then f7.chiffre1.Text = chiffre2b : f7.chiffre2.Text = chiffre1h : f7.signe1.Text = "+"
				If operation = 2 Then If chiffre2b > chiffre1h Then f7.chiffre1.Text = chiffre2b : f7.chiffre2.Text = chiffre1h Else f7.chiffre1.Text = chiffre1h : f7.chiffre2.Text = chiffre2b
				If operation = 2 Then f7.signe1.Text = "-"
				If operation = 3 Then Randomize() : mul = Int((2 - 1 + 1) * Rnd() + 1)
				If operation = 3 Then If mul = 1 Then f7.chiffre1.Text = chiffre2b : f7.chiffre2.Text = chiffre1h Else f7.chiffre1.Text = chiffre1h : f7.chiffre2.Text = chiffre2b
				If operation = 3 Then f7.signe1.Text = "x"
				If operation = 4 Then If chiffre2b > chiffre1h Then f7.chiffre1.Text = chiffre2b : f7.chiffre2.Text = chiffre1h Else f7.chiffre1.Text = chiffre1h : f7.chiffre2.Text = chiffre2b
				If operation = 4 Then f7.signe1.Text = ":"

				' Row 2 pairs chiffre3d with chiffre1g.
				If trd3 = 1 Then
					If operation = 1 Then f7.chiffre3.Text = chiffre3d : f7.chiffre4.Text = chiffre1g : f7.signe2.Text = "+"
					If operation = 2 Then If chiffre3d > chiffre1g Then f7.chiffre3.Text = chiffre3d : f7.chiffre4.Text = chiffre1g Else f7.chiffre3.Text = chiffre1g : f7.chiffre4.Text = chiffre3d
					If operation = 2 Then f7.signe2.Text = "-"
					If operation = 3 Then Randomize() : mul = Int((2 - 1 + 1) * Rnd() + 1)
					If operation = 3 Then If mul = 1 Then f7.chiffre3.Text = chiffre3d : f7.chiffre4.Text = chiffre1g Else f7.chiffre3.Text = chiffre1g : f7.chiffre4.Text = chiffre3d
					If operation = 3 Then f7.signe2.Text = "x"
					If operation = 4 Then If chiffre3d > chiffre1g Then f7.chiffre3.Text = chiffre3d : f7.chiffre4.Text = chiffre1g Else f7.chiffre3.Text = chiffre1g : f7.chiffre4.Text = chiffre3d
					If operation = 4 Then f7.signe2.Text = ":"
				End If

				' Row 3 pairs chiffre4g with chiffre1d.
				If trh3 = 1 Then
					If operation = 1 Then f7.chiffre5.Text = chiffre4g : f7.chiffre6.Text = chiffre1d : f7.signe3.Text = "+"
					If operation = 2 Then If chiffre4g > chiffre1d Then f7.chiffre5.Text = chiffre4g : f7.chiffre6.Text = chiffre1d Else f7.chiffre5.Text = chiffre1d : f7.chiffre6.Text = chiffre4g
					If operation = 2 Then f7.signe3.Text = "-"
					If operation = 3 Then Randomize() : mul = Int((2 - 1 + 1) * Rnd() + 1)
					If operation = 3 Then If mul = 1 Then f7.chiffre5.Text = chiffre4g : f7.chiffre6.Text = chiffre1d Else f7.chiffre5.Text = chiffre1d : f7.chiffre6.Text = chiffre4g
					If operation = 3 Then f7.signe3.Text = "x"
					If operation = 4 Then If chiffre4g > chiffre1d Then f7.chiffre5.Text = chiffre4g : f7.chiffre6.Text = chiffre1d Else f7.chiffre5.Text = chiffre1d : f7.chiffre6.Text = chiffre4g
					If operation = 4 Then f7.signe3.Text = ":"
				End If

				' Absent neighbours are shown as "/", keyed on trd3 and trh3.
				If trd3 = 0 Then f7.chiffre3.Text = "/" : f7.chiffre4.Text = "/" : f7.resultat2.Text = "/" : f7.resultat2.Enabled = False
				If trh3 = 0 Then f7.chiffre5.Text = "/" : f7.chiffre6.Text = "/" : f7.resultat3.Text = "/" : f7.resultat3.Enabled = False
				If trd3 = 0 And trh3 = 0 Then f7.total.Text = "/" : f7.total.Enabled = False

				' Multiplier labels for this case are keyed on trd3 and trh3.
				If chiffremultiple = 1 Then
					f7.m1.Text = nombrechiffre & " x"
					f7.m2.Text = nombrechiffre & " x"
					If trd3 = 1 Then f7.m3.Text = nombrechiffre & " x"
					If trd3 = 1 Then f7.m4.Text = nombrechiffre & " x"
					If trh3 = 1 Then f7.m5.Text = nombrechiffre & " x"
					If trh3 = 1 Then f7.m6.Text = nombrechiffre & " x"
				End If
			End If
		End If

		' When no case snapped, the piece returns to triangle32_1's position. It was never
		' disabled, so it stays draggable.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle32_4.Top = triangle32_1.Top
			triangle32_4.Left = triangle32_1.Left
		End If

		'si 2 fois consécutivement le triangle est présent, on ajoute 'compteurtriangle' qui va servir pour le compte de points
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			' Only a successful snap reaches this line, because every rejection above leaves
			' through Exit Sub. The displayed counter is updated in step with compteurtriangle.
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
	End Sub

#End Region

End Class
