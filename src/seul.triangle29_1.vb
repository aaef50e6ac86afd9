' Handles the release of the draggable piece triangle29_1: a right release swaps it for
' triangle29_2, and any other release tries to snap it next to a piece already placed in Panel1. A
' placed piece is one whose Enabled is False and whose name has the form "triangle{n}_{k}".
' Snapping is tried in a fixed order: to the right of a placed piece, then to its left, then above
' it. Each side's colour class and number come from shared fields. The code fills couleur1 or
' chiffre with a "coul" key, calls couleur_triangle or chiffrage, and then reads couleur,
' chiffred, chiffreg or chiffreh. When a snap holds, the exact neighbours are checked and an
' overlap test runs, then a calculseul window opens with one operation per touching side; a
' rejected drop sends the piece back to triangle29_2's position.
Partial Public Class seul
	Inherits System.Windows.Forms.Form

	Private Sub triangle29_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_1.MouseUpEvent

		' Right-click shows triangle29_2 in place of this control. The placement checks below do not
		' run for triangle29_1.
		If e.button = vbRightButton Then
			triangle29_1.Visible = False
			triangle29_2.Visible = True
			' BringToFront puts triangle29_2 above its sibling controls so overlapping pieces do
			' not hide it.
			triangle29_2.BringToFront()
			Exit Sub
		End If

		' A release with a button other than left or right still runs the placement below, with
		' _mouseDown left as it was.
		If e.button = vbLeftButton Then
			_mouseDown = False
		End If

		' trg* marks the anchor snap of each mode (1 right of a piece, 2 left of it, 3 above it),
		' trd* a side-by-side neighbour and trh* a neighbour below; all must start at 0 because
		' later blocks test for 0 to blank out missing lines.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0

		' These are the numbers on this piece's own g, d and b sides; each touching neighbour's
		' number is paired with one of them in the exercise.
		chiffre1g = 7
		chiffre1d = 3
		chiffre1b = 3

		' Mode 1 looks for an anchor among even-suffixed names. For each candidate name the whole
		' Panel1.Controls list is scanned, so this costs 61 × 3 passes over the panel.
		For a = 1 To 61
			For b = 2 To 6 Step 2

				triangle = "triangle" & a & "_" & b

				For Each ctrl In Panel1.Controls

					If ctrl.Name = triangle Then

						' Only placed pieces count as anchors, and only those whose Top is less
						' than socle1.Top minus the height of triangle1_1.
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
							' Mid from position 9 drops the 8-character "triangle" prefix, so
							' "triangle12_4" gives "coul12_4d". The trailing letter selects the
							' side whose colour is looked up.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()

							' This allows a ±10 pixel tolerance around the snap point, which is 30
							' pixels right of the anchor at the same Top. Example: anchor Left 100
							' and drop at Left 138 give 138 − 130 = 8, so the piece snaps to Left
							' 130.
							If triangle29_1.Top - ctrl.Top <= 10 And triangle29_1.Top - ctrl.Top >= -10 And triangle29_1.Left - (ctrl.Left + 30) <= 10 And triangle29_1.Left - (ctrl.Left + 30) >= -10 Then

								' Colour 2 or 4 accepts the join. Any other value rejects the drop
								' at once, even if another anchor further on would have fitted.
								If couleur = 2 Or couleur = 4 Then

									' The number is read from chiffred straight after chiffrage,
									' before a later call can overwrite it.
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									chiffrage()
									chiffre2d = chiffred
									triangle29_1.Top = ctrl.Top
									triangle29_1.Left = ctrl.Left + 30
									' Disabling marks the piece as placed, which is the same test
									' the scans here use to recognise placed pieces.
									triangle29_1.Enabled = False
									trg1 = 1

								Else
									' The drop is rejected, so the piece returns to triangle29_2's
									' spot and the handler stops before the counter or any
									' exercise is touched.
									triangle29_1.Top = triangle29_2.Top
									triangle29_1.Left = triangle29_2.Left
									Exit Sub

								End If

							End If

						End If

					End If

				Next

			Next

		Next

		' Neighbours must line up exactly, because placed pieces were snapped to exact
		' coordinates. The right neighbour sits 30 pixels further right at the same Top.
		If trg1 = 1 Then
			For c = 1 To 61
				For d = 2 To 6 Step 2
					triangle2 = "triangle" & c & "_" & d

					For Each ctrl2 In Panel1.Controls

						If ctrl2.Name = triangle2 Then

							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()

								If triangle29_1.Left + 30 = ctrl2.Left And triangle29_1.Top = ctrl2.Top Then

									' The right neighbour's g side must be colour 3 or 4.
									' Otherwise the snap is undone and the piece is re-enabled so
									' it can be dragged again.
									If couleur = 3 Or couleur = 4 Then

										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1

									Else
										triangle29_1.Top = triangle29_2.Top
										triangle29_1.Left = triangle29_2.Left
										triangle29_1.Enabled = True
										Exit Sub

									End If

								End If

							End If

						End If

					Next

				Next

			Next

		End If

		' A placed piece exactly 53 pixels lower at the same Left counts as a neighbour below, and
		' its h side must be colour 1 or 4.
		If trg1 = 1 Then
			For f = 1 To 61
				For g = 2 To 6 Step 2
					triangle3 = "triangle" & f & "_" & g

					For Each ctrl3 In Panel1.Controls

						If ctrl3.Name = triangle3 Then

							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								couleur_triangle()

								If triangle29_1.Top + 53 = ctrl3.Top And triangle29_1.Left = ctrl3.Left Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
										chiffrage()
										chiffre4h = chiffreh
										trh1 = 1
									Else
										triangle29_1.Top = triangle29_2.Top
										triangle29_1.Left = triangle29_2.Left
										triangle29_1.Enabled = True
										Exit Sub
									End If
								End If
							End If

						End If
					Next
				Next

			Next

		End If

		' The overlap test checks odd-suffixed placed pieces. If one already occupies the exact
		' spot, the piece is re-enabled and sent back. The name check skips triangle29_1 itself,
		' which has an odd suffix and may have just been disabled.
		For h = 1 To 61
			For i = 1 To 5 Step 2

				triangle4 = "triangle" & h & "_" & i

				For Each ctrl4 In Panel1.Controls

					If ctrl4.Name = triangle4 Then

						If ctrl4.Enabled = False Then

							If triangle29_1.Top = ctrl4.Top And triangle29_1.Left = ctrl4.Left And ctrl4.Name <> "triangle29_1" Then
								triangle29_1.Enabled = True
								triangle29_1.Top = triangle29_2.Top
								triangle29_1.Left = triangle29_2.Left
								triangle29_1.Enabled = True
								Exit Sub
							End If

						End If

					End If

				Next

			Next

		Next

		' Each successful snap opens a new calculseul window, starts Timer2 and sets valide.Text
		' to "1".
		If trg1 = 1 Then
			Dim a As New calculseul()
			a.Show()
			Timer2.Enabled = True
			valide.Text = "1"

			' operation selects the operator: 1 is addition in a fixed order, 2 is subtraction and
			' 4 is division with the larger number first, and 3 is multiplication in random order.
			' Example for 2: with chiffre2d at 5, the test 5 > 7 fails, so the line reads 7 − 5.
			If operation = 1 Then
				a.chiffre1.Text = chiffre2d
				a.chiffre2.Text = chiffre1g
				a.signe1.Text = "+"
			ElseIf operation = 2 Then
				If chiffre2d > chiffre1g Then
					a.chiffre1.Text = chiffre2d
					a.chiffre2.Text = chiffre1g
				Else
					a.chiffre1.Text = chiffre1g
					a.chiffre2.Text = chiffre2d
				End If
				a.signe1.Text = "-"
			ElseIf operation = 3 Then
				Randomize()
				' Rnd lies in [0,1), so 2*Rnd()+1 lies in [1,3) and Int yields 1 or 2. For
				' example, Rnd 0.7 gives 2.4, then 2, which selects the swapped order.
				mul = Int((2 * Rnd()) + 1)
				If mul = 1 Then
					a.chiffre1.Text = chiffre2d
					a.chiffre2.Text = chiffre1g
				Else
					a.chiffre1.Text = chiffre1g
					a.chiffre2.Text = chiffre2d
				End If
				a.signe1.Text = "x"
			ElseIf operation = 4 Then
				If chiffre2d > chiffre1g Then
					a.chiffre1.Text = chiffre2d
					a.chiffre2.Text = chiffre1g
				Else
					a.chiffre1.Text = chiffre1g
					a.chiffre2.Text = chiffre2d
				End If
				a.signe1.Text = ":"
			End If

			' The second line exists only when a right neighbour was found, and it pairs that
			' neighbour's g number with chiffre1d.
			If trd1 = 1 Then
				If operation = 1 Then
					a.chiffre3.Text = chiffre3g
					a.chiffre4.Text = chiffre1d
					a.signe2.Text = "+"
				ElseIf operation = 2 Then
					If chiffre3g > chiffre1d Then
						a.chiffre3.Text = chiffre3g
						a.chiffre4.Text = chiffre1d
					Else
						a.chiffre3.Text = chiffre1d
						a.chiffre4.Text = chiffre3g
					End If
					a.signe2.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						a.chiffre3.Text = chiffre3g
						a.chiffre4.Text = chiffre1d
					Else
						a.chiffre3.Text = chiffre1d
						a.chiffre4.Text = chiffre3g
					End If
					a.signe2.Text = "x"
				ElseIf operation = 4 Then
					If chiffre3g > chiffre1d Then
						a.chiffre3.Text = chiffre3g
						a.chiffre4.Text = chiffre1d
					Else
						a.chiffre3.Text = chiffre1d
						a.chiffre4.Text = chiffre3g
					End If
					a.signe2.Text = ":"
				End If

			End If

			' The third line pairs the neighbour below's h number with chiffre1b.
			If trh1 = 1 Then
				If operation = 1 Then
					a.chiffre5.Text = chiffre4h
					a.chiffre6.Text = chiffre1b
					a.signe3.Text = "+"
				ElseIf operation = 2 Then
					If chiffre4h > chiffre1b Then
						a.chiffre5.Text = chiffre4h
						a.chiffre6.Text = chiffre1b
					Else
						a.chiffre5.Text = chiffre1b
						a.chiffre6.Text = chiffre4h
					End If
					a.signe3.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						a.chiffre5.Text = chiffre4h
						a.chiffre6.Text = chiffre1b
					Else
						a.chiffre5.Text = chiffre1b
						a.chiffre6.Text = chiffre4h
					End If
					a.signe3.Text = "x"
				ElseIf operation = 4 Then
					If chiffre4h > chiffre1b Then
						a.chiffre5.Text = chiffre4h
						a.chiffre6.Text = chiffre1b
					Else
						a.chiffre5.Text = chiffre1b
						a.chiffre6.Text = chiffre4h
					End If
					a.signe3.Text = ":"
				End If

			End If

			' A missing neighbour gets "/" in its operands and a disabled answer box, so that line
			' cannot be answered.
			If trd1 = 0 Then
				a.chiffre3.Text = "/"
				a.chiffre4.Text = "/"
				a.resultat2.Text = "/"
				a.resultat2.Enabled = False
			End If

			If trh1 = 0 Then
				a.chiffre5.Text = "/"
				a.chiffre6.Text = "/"
				a.resultat3.Text = "/"
				a.resultat3.Enabled = False
			End If

			' When only the first line is present, the total box is also blanked and disabled.
			If trd1 = 0 And trh1 = 0 Then
				a.total.Text = "/"
				a.total.Enabled = False
			End If

			' When chiffremultiple is 1, each active operand gets a "nombrechiffre x" label; m3 to
			' m6 are set only for lines that exist.
			If chiffremultiple = 1 Then

				a.m1.Text = nombrechiffre & " x"
				a.m2.Text = nombrechiffre & " x"

				If trd1 = 1 Then
					a.m3.Text = nombrechiffre & " x"
					a.m4.Text = nombrechiffre & " x"
				End If

				If trh1 = 1 Then
					a.m5.Text = nombrechiffre & " x"
					a.m6.Text = nombrechiffre & " x"
				End If

			End If

		End If

		' Mode 2 runs only when mode 1 found no anchor. The piece snaps 30 pixels left of a placed
		' piece, joining the anchor's g side (colour 3 or 4) to this piece's d number.
		If trg1 = 0 Then

			For a = 1 To 61
				For b = 2 To 6 Step 2

					triangle = "triangle" & a & "_" & b

					For Each ctrl In Panel1.Controls

						If ctrl.Name = triangle Then

							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()

								If triangle29_1.Top - ctrl.Top <= 10 And triangle29_1.Top - ctrl.Top >= -10 And triangle29_1.Left - (ctrl.Left - 30) <= 10 And triangle29_1.Left - (ctrl.Left - 30) >= -10 Then

									If couleur = 3 Or couleur = 4 Then

										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										chiffre2g = chiffreg
										triangle29_1.Top = ctrl.Top
										triangle29_1.Left = ctrl.Left - 30
										triangle29_1.Enabled = False
										trg2 = 1
										' gauche is set only in this mode and is not read in this
										' handler.
										gauche = 1

									Else
										triangle29_1.Top = triangle29_2.Top
										triangle29_1.Left = triangle29_2.Left
										Exit Sub

									End If

								End If

							End If

						End If

					Next

				Next

			Next

			' The extra side-by-side neighbour is now on the left, 30 pixels lower in Left, and it
			' must offer a d side of colour 2 or 4.
			If trg2 = 1 Then
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d

						For Each ctrl2 In Panel1.Controls

							If ctrl2.Name = triangle2 Then

								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()

									If triangle29_1.Left - 30 = ctrl2.Left And triangle29_1.Top = ctrl2.Top Then

										If couleur = 2 Or couleur = 4 Then

											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1

										Else
											triangle29_1.Top = triangle29_2.Top
											triangle29_1.Left = triangle29_2.Left
											triangle29_1.Enabled = True
											Exit Sub

										End If

									End If

								End If

							End If

						Next

					Next

				Next

			End If

			' This is the same check for a neighbour below as in mode 1, storing into chiffre4h
			' and trh2.
			If trg2 = 1 Then
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g

						For Each ctrl3 In Panel1.Controls

							If ctrl3.Name = triangle3 Then

								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
									couleur_triangle()

									If triangle29_1.Top + 53 = ctrl3.Top And triangle29_1.Left = ctrl3.Left Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
											chiffrage()
											chiffre4h = chiffreh
											trh2 = 1
										Else
											triangle29_1.Top = triangle29_2.Top
											triangle29_1.Left = triangle29_2.Left
											triangle29_1.Enabled = True
											Exit Sub
										End If
									End If
								End If

							End If
						Next
					Next

				Next

			End If

			' The overlap test repeats because this mode may have snapped the piece to a new spot.
			For h = 1 To 61
				For i = 1 To 5 Step 2

					triangle4 = "triangle" & h & "_" & i

					For Each ctrl4 In Panel1.Controls

						If ctrl4.Name = triangle4 Then

							If ctrl4.Enabled = False Then

								If triangle29_1.Top = ctrl4.Top And triangle29_1.Left = ctrl4.Left And ctrl4.Name <> "triangle29_1" Then
									triangle29_1.Enabled = True
									triangle29_1.Top = triangle29_2.Top
									triangle29_1.Left = triangle29_2.Left
									triangle29_1.Enabled = True
									Exit Sub
								End If

							End If

						End If

					Next

				Next

			Next

			' In the mode 2 exercise, the anchor's g number is paired with chiffre1d and the left
			' neighbour's d number with chiffre1g, using mode 1's operator rules.
			If trg2 = 1 Then
				Dim b As New calculseul()
				b.Show()
				Timer2.Enabled = True
				valide.Text = "1"

				If operation = 1 Then
					b.chiffre1.Text = chiffre2g
					b.chiffre2.Text = chiffre1d
					b.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2g > chiffre1d Then
						b.chiffre1.Text = chiffre2g
						b.chiffre2.Text = chiffre1d
					Else
						b.chiffre1.Text = chiffre1d
						b.chiffre2.Text = chiffre2g
					End If
					b.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						b.chiffre1.Text = chiffre2g
						b.chiffre2.Text = chiffre1d

					Else
						b.chiffre1.Text = chiffre1d
						b.chiffre2.Text = chiffre2g
					End If
					b.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2g > chiffre1d Then
						b.chiffre1.Text = chiffre2g
						b.chiffre2.Text = chiffre1d
					Else
						b.chiffre1.Text = chiffre1d
						b.chiffre2.Text = chiffre2g
					End If
					b.signe1.Text = ":"
				End If

				If trd2 = 1 Then

					If operation = 1 Then
						b.chiffre3.Text = chiffre3d
						b.chiffre4.Text = chiffre1g
						b.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							b.chiffre3.Text = chiffre3d
							b.chiffre4.Text = chiffre1g
						Else
							b.chiffre3.Text = chiffre1g
							b.chiffre4.Text = chiffre3d
						End If
						b.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							b.chiffre3.Text = chiffre3d
							b.chiffre4.Text = chiffre1g
						Else
							b.chiffre3.Text = chiffre1g
							b.chiffre4.Text = chiffre3d
						End If
						b.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							b.chiffre3.Text = chiffre3d
							b.chiffre4.Text = chiffre1g
						Else
							b.chiffre3.Text = chiffre1g
							b.chiffre4.Text = chiffre3d
						End If
						b.signe2.Text = ":"
					End If

				End If

				If trh2 = 1 Then

					If operation = 1 Then
						b.chiffre5.Text = chiffre4h
						b.chiffre6.Text = chiffre1b
						b.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4h > chiffre1b Then
							b.chiffre5.Text = chiffre4h
							b.chiffre6.Text = chiffre1b
						Else
							b.chiffre5.Text = chiffre1b
							b.chiffre6.Text = chiffre4h
						End If
						b.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							b.chiffre5.Text = chiffre4h
							b.chiffre6.Text = chiffre1b
						Else
							b.chiffre5.Text = chiffre1b
							b.chiffre6.Text = chiffre4h
						End If
						b.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4h > chiffre1b Then
							b.chiffre5.Text = chiffre4h
							b.chiffre6.Text = chiffre1b
						Else
							b.chiffre5.Text = chiffre1b
							b.chiffre6.Text = chiffre4h
						End If
						b.signe3.Text = ":"
					End If

				End If


				If trd2 = 0 Then
					b.chiffre3.Text = "/"
					b.chiffre4.Text = "/"
					b.resultat2.Text = "/"
					b.resultat2.Enabled = False
				End If

				If trh2 = 0 Then
					b.chiffre5.Text = "/"
					b.chiffre6.Text = "/"
					b.resultat3.Text = "/"
					b.resultat3.Enabled = False
				End If

				If trd2 = 0 And trh2 = 0 Then
					b.total.Text = "/"
					b.total.Enabled = False
				End If

				If chiffremultiple = 1 Then

					b.m1.Text = nombrechiffre & " x"
					b.m2.Text = nombrechiffre & " x"

					If trd2 = 1 Then
						b.m3.Text = nombrechiffre & " x"
						b.m4.Text = nombrechiffre & " x"
					End If

					If trh2 = 1 Then
						b.m5.Text = nombrechiffre & " x"
						b.m6.Text = nombrechiffre & " x"
					End If

				End If

			End If

		End If

		' Mode 3 runs only when neither horizontal snap worked. The piece snaps 53 pixels above a
		' placed piece, pairing the anchor's h number with chiffre1b.
		If trg1 = 0 And trg2 = 0 Then

			For a = 1 To 61
				For b = 2 To 6 Step 2

					triangle = "triangle" & a & "_" & b

					For Each ctrl In Panel1.Controls

						If ctrl.Name = triangle Then

							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
								couleur_triangle()

								' Top − ctrl.Top + 53 is the error from the target Top ctrl.Top −
								' 53. Example: anchor Top 200 and drop Top 150 give 3, which is
								' within tolerance, so Top becomes 147.
								If triangle29_1.Top - ctrl.Top + 53 <= 10 And triangle29_1.Top - ctrl.Top + 53 >= -10 And triangle29_1.Left - ctrl.Left <= 10 And triangle29_1.Left - ctrl.Left >= -10 Then
									If couleur = 1 Or couleur = 4 Then

										chiffre = "coul" & Mid(triangle, 9, 12) & "h"
										chiffrage()
										chiffre2h = chiffreh
										triangle29_1.Top = ctrl.Top - 53
										triangle29_1.Left = ctrl.Left
										triangle29_1.Enabled = False
										trg3 = 1
									Else
										triangle29_1.Top = triangle29_2.Top
										triangle29_1.Left = triangle29_2.Left
										Exit Sub
									End If
								End If

							End If

						End If

					Next

				Next

			Next

			' The left neighbour check uses the same rule as mode 2: a d side of colour 2 or 4.
			If trg3 = 1 Then
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d

						For Each ctrl2 In Panel1.Controls

							If ctrl2.Name = triangle2 Then

								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()

									If triangle29_1.Left - 30 = ctrl2.Left And triangle29_1.Top = ctrl2.Top Then

										If couleur = 2 Or couleur = 4 Then

											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1

										Else
											triangle29_1.Top = triangle29_2.Top
											triangle29_1.Left = triangle29_2.Left
											triangle29_1.Enabled = True
											Exit Sub

										End If

									End If

								End If

							End If

						Next

					Next

				Next

			End If

			' The right neighbour check needs a g side of colour 3 or 4, and a match sets the same
			' trd3 flag as the left check.
			If trg3 = 1 Then
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g

						For Each ctrl3 In Panel1.Controls

							If ctrl3.Name = triangle3 Then

								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()

									If triangle29_1.Left + 30 = ctrl3.Left And triangle29_1.Top = ctrl3.Top Then

										If couleur = 3 Or couleur = 4 Then

											chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
											chiffrage()
											chiffre3g = chiffreg
											trd3 = 1

										Else
											triangle29_1.Top = triangle29_2.Top
											triangle29_1.Left = triangle29_2.Left
											triangle29_1.Enabled = True
											Exit Sub

										End If

									End If

								End If

							End If

						Next

					Next

				Next

			End If

			' The overlap test runs again for the spot chosen by mode 3.
			For h = 1 To 61
				For i = 1 To 5 Step 2

					triangle4 = "triangle" & h & "_" & i

					For Each ctrl4 In Panel1.Controls

						If ctrl4.Name = triangle4 Then

							If ctrl4.Enabled = False Then

								If triangle29_1.Top = ctrl4.Top And triangle29_1.Left = ctrl4.Left And ctrl4.Name <> "triangle29_1" Then
									triangle29_1.Enabled = True
									triangle29_1.Top = triangle29_2.Top
									triangle29_1.Left = triangle29_2.Left
									triangle29_1.Enabled = True
									Exit Sub
								End If

							End If

						End If

					Next

				Next

			Next

			' In the mode 3 exercise, the first line is the anchor's h number against chiffre1b
			' and the second is chiffre3d against chiffre1g.
			If trg3 = 1 Then
				Dim c As New calculseul()
				c.Show()
				Timer2.Enabled = True
				valide.Text = "1"

				If operation = 1 Then
					c.chiffre1.Text = chiffre2h
					c.chiffre2.Text = chiffre1b
					c.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2h > chiffre1b Then
						c.chiffre1.Text = chiffre2h
						c.chiffre2.Text = chiffre1b
					Else
						c.chiffre1.Text = chiffre1b
						c.chiffre2.Text = chiffre2h
					End If
					c.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						c.chiffre1.Text = chiffre2h
						c.chiffre2.Text = chiffre1b
					Else
						c.chiffre1.Text = chiffre1b
						c.chiffre2.Text = chiffre2h
					End If
					c.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2h > chiffre1b Then
						c.chiffre1.Text = chiffre2h
						c.chiffre2.Text = chiffre1b
					Else
						c.chiffre1.Text = chiffre1b
						c.chiffre2.Text = chiffre2h
					End If
					c.signe1.Text = ":"
				End If

				If trd3 = 1 Then

					If operation = 1 Then
						c.chiffre3.Text = chiffre3d
						c.chiffre4.Text = chiffre1g
						c.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							c.chiffre3.Text = chiffre3d
							c.chiffre4.Text = chiffre1g
						Else
							c.chiffre3.Text = chiffre1g
							c.chiffre4.Text = chiffre3d
						End If
						c.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							c.chiffre3.Text = chiffre3d
							c.chiffre4.Text = chiffre1g
						Else
							c.chiffre3.Text = chiffre1g
							c.chiffre4.Text = chiffre3d
						End If
						c.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							c.chiffre3.Text = chiffre3d
							c.chiffre4.Text = chiffre1g
						Else
							c.chiffre3.Text = chiffre1g
							c.chiffre4.Text = chiffre3d
						End If
						c.signe2.Text = ":"
					End If

				End If

				If trh3 = 1 Then

					If operation = 1 Then
						c.chiffre5.Text = chiffre4h
						c.chiffre6.Text = chiffre1b
						c.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4h > chiffre1b Then
							c.chiffre5.Text = chiffre4h
							c.chiffre6.Text = chiffre1b
						Else
							c.chiffre5.Text = chiffre1b
							c.chiffre6.Text = chiffre4h
						End If
						c.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							c.chiffre5.Text = chiffre4h
							c.chiffre6.Text = chiffre1b
						Else
							c.chiffre5.Text = chiffre1b
							c.chiffre6.Text = chiffre4h
						End If
						c.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4h > chiffre1b Then
							c.chiffre5.Text = chiffre4h
							c.chiffre6.Text = chiffre1b
						Else
							c.chiffre5.Text = chiffre1b
							c.chiffre6.Text = chiffre4h
						End If
						c.signe3.Text = ":"
					End If

				End If

				If trd3 = 0 Then
					c.chiffre3.Text = "/"
					c.chiffre4.Text = "/"
					c.resultat2.Text = "/"
					c.resultat2.Enabled = False
				End If

				If trh3 = 0 Then
					c.chiffre5.Text = "/"
					c.chiffre6.Text = "/"
					c.resultat3.Text = "/"
					c.resultat3.Enabled = False
				End If

				If trd3 = 0 And trh3 = 0 Then
					c.total.Text = "/"
					c.total.Enabled = False
				End If

				If chiffremultiple = 1 Then

					c.m1.Text = nombrechiffre & " x"
					c.m2.Text = nombrechiffre & " x"

					If trd3 = 1 Then
						c.m3.Text = nombrechiffre & " x"
						c.m4.Text = nombrechiffre & " x"
					End If

					If trh3 = 1 Then
						c.m5.Text = nombrechiffre & " x"
						c.m6.Text = nombrechiffre & " x"
					End If

				End If

			End If

		End If

		' The placed-piece counter grows once per successful drop, and every early exit above
		' skips it.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If

		' If no mode found an anchor, the piece was never disabled; it returns to triangle29_2's
		' position, ready for another drag.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle29_1.Top = triangle29_2.Top
			triangle29_1.Left = triangle29_2.Left
		End If

	End Sub

End Class
