' Handles the mouse release on the piece triangle38_1 inside Panel1. A right release swaps it for
' triangle38_2, and any other release tries to snap it next to a piece that is already placed.
' Three snap modes run in a fixed order: 30 pixels right of a placed piece, 30 pixels left, then
' 53 pixels above. The first mode that finds a piece within 10 pixels wins, and that mode then
' looks for exact neighbours on the piece's other sides. Colours come from couleur_triangle()
' through the fields couleur1 and couleur, and digits come from chiffrage() through chiffre and
' chiffred, chiffreg or chiffreh, so each input field must be set before its call. A successful
' snap opens a calculseul form holding one to three operand pairs; a colour mismatch or an overlap
' sends the piece back to triangle38_2's position.
Partial Public Class seul
	Private Sub triangle38_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_1.MouseUpEvent


		' A right-button release only swaps which of the two controls is shown. The placement checks
		' below do not run after a right release.
		If e.button = 2 Then
			triangle38_1.Visible = False
			triangle38_2.Visible = True
			triangle38_2.BringToFront()
			Exit Sub

		End If
		' Only a left release clears _mouseDown; a release with another non-right button still
		' goes through the placement logic without touching that flag.
		If e.button = 1 Then
			_mouseDown = False

		End If
		' The nine match flags are class fields, so every release clears them first; a 1 left over
		' from an earlier drop would otherwise make the later blocks act as if this drop had
		' matched.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0

		' These are the fixed digits on this piece's three sides; each one is paired with the
		' digit of the neighbour that touches that side.
		chiffre1g = 9
		chiffre1d = 4
		chiffre1b = 8

		' First mode: look up each name triangle1_2 to triangle61_6 (even second index only) by
		' scanning every control in Panel1, which makes 183 names times the number of controls per
		' pass.
		For a = 1 To 61 Step 1
			For b = 2 To 6 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls

					If ctrl.Name = triangle Then


						' A disabled control counts as already placed; controls whose Top is not
						' above socle1.Top minus one piece height are ignored as snap targets.
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
							' Mid from position 9 drops the 8-letter prefix "triangle", so
							' "triangle12_4" yields the key "coul12_4d". couleur_triangle reads
							' couleur1 and leaves its code in couleur.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()
							' Both offsets must lie in -10..10. For example, this piece at Top
							' 210, Left 145 and a placed piece at Top 205, Left 110 give 5 and
							' 145-140=5, so the piece snaps to Top 205, Left 140.
							If (triangle38_1.Top - ctrl.Top) <= 10 And (triangle38_1.Top - ctrl.Top) >= -10 And ((triangle38_1.Left) - (ctrl.Left + 30)) <= 10 And (triangle38_1.Left) - (ctrl.Left + 30) >= -10 Then


								' Colour 4 is accepted on every side, alongside that side's own
								' code: 1 for the "d" key, 3 for "g" and 2 for "h".
								If couleur = 1 Or couleur = 4 Then

									' chiffrage reads the key from chiffre and writes the digit to
									' chiffred; it is copied into chiffre2d at once because later
									' chiffrage calls reuse the shared result fields.
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									chiffrage()
									chiffre2d = chiffred
									' Snapping copies the target's Top and its Left plus 30, then
									' disables this piece, so every later scan in this handler
									' counts it as placed.
									triangle38_1.Top = ctrl.Top
									triangle38_1.Left = ctrl.Left + 30
									triangle38_1.Enabled = False
									trg1 = 1
								Else
									' On a colour mismatch the piece returns to triangle38_2's
									' position and the handler ends before any form or counter
									' update.
									triangle38_1.Top = triangle38_2.Top
									triangle38_1.Left = triangle38_2.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next

			Next
		Next

		' Once the piece has snapped, look for a placed piece exactly 30 pixels to its right on
		' the same Top whose "g" colour is 3 or 4. The test is exact equality, so only a piece
		' sitting precisely at that offset counts.
		If trg1 = 1 Then

			For c = 1 To 61 Step 1
				For d = 2 To 6 Step 2
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls

						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then

								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()

								If (triangle38_1.Left + 30) = ctrl2.Left And (triangle38_1.Top) = ctrl2.Top Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										triangle38_1.Top = triangle38_2.Top
										triangle38_1.Left = triangle38_2.Left
										' Enabled is set back here because the snap above disabled
										' the piece; otherwise it would stay marked as placed,
										' since every scan treats disabled controls as placed
										' pieces.
										triangle38_1.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next

				Next
			Next

		End If
		' The same search for a piece exactly 53 pixels below with "h" colour 2 or 4; its digit is
		' kept in chiffre4h for the third operand pair.
		If trg1 = 1 Then
			For f = 1 To 61 Step 1
				For g = 2 To 6 Step 2
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Panel1.Controls

						If ctrl3.Name = triangle3 Then

							If ctrl3.Enabled = False Then

								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								couleur_triangle()
								If (triangle38_1.Top + 53) = ctrl3.Top And (triangle38_1.Left) = ctrl3.Left Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
										chiffrage()
										chiffre4h = chiffreh
										trh1 = 1
									Else
										triangle38_1.Top = triangle38_2.Top
										triangle38_1.Left = triangle38_2.Left
										triangle38_1.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next

				Next
			Next

		End If
		' Overlap check: a placed piece with an odd second index at exactly this position sends
		' the piece back. triangle38_1 itself fits this name pattern, so it is excluded by name.
		For h = 1 To 61 Step 1
			For i = 1 To 5 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls

					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							If (triangle38_1.Top = ctrl4.Top) And (triangle38_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle38_1" Then
								triangle38_1.Enabled = True
								triangle38_1.Top = triangle38_2.Top
								triangle38_1.Left = triangle38_2.Left
								triangle38_1.Enabled = True
								Exit Sub
							End If

						End If
					End If
				Next
			Next
		Next


		' A new calculseul form is created and shown on each successful drop, and Timer2 is
		' started with it; calcul is local, so this handler keeps no reference to the form
		' afterwards.
		If trg1 = 1 Then

			Dim calcul As New calculseul

			calcul.Show()
			Timer2.Enabled = True


			' The integer 1 is converted implicitly to the text "1".
			valide.Text = 1

			' Operation 1 shows +, 2 shows -, 3 shows x and 4 shows :. For 2 and 4 the larger
			' digit is put first; for example, chiffre2d 3 against chiffre1g 9 is shown as 9 - 3.
			If operation = 1 Then
				calcul.chiffre1.Text = chiffre2d
				calcul.chiffre2.Text = chiffre1g
				calcul.signe1.Text = "+"
			ElseIf operation = 2 Then

				' On a tie the Else branch runs, which shows the same pair either way.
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
				' Rnd returns a value in [0,1), so Int(2 * Rnd() + 1) is 1 or 2, each about half
				' the time; this picks the order of the two factors.
				mul = Int(2 * Rnd() + 1)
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

			' The second row pairs the right neighbour's digit chiffre3g with this piece's
			' chiffre1d, and it is filled only when that neighbour was found.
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
					mul = Int(2 * Rnd() + 1)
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

			' The third row pairs the lower neighbour's digit chiffre4h with chiffre1b, using the
			' same ordering rules for each operation.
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
					mul = Int(2 * Rnd() + 1)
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


			' A row with no neighbour shows "/" and disables its answer box (0 converts to False);
			' when both extra rows are missing, the total box is disabled as well.
			If trd1 = 0 Then
				calcul.chiffre3.Text = "/"
				calcul.chiffre4.Text = "/"
				calcul.resultat2.Text = "/"
				calcul.resultat2.Enabled = 0
			End If

			If trh1 = 0 Then
				calcul.chiffre5.Text = "/"
				calcul.chiffre6.Text = "/"
				calcul.resultat3.Text = "/"
				calcul.resultat3.Enabled = 0
			End If
			If trd1 = 0 And trh1 = 0 Then

				calcul.total.Text = "/"
				calcul.total.Enabled = 0
			End If
			' When chiffremultiple is 1, the labels of each filled row get nombrechiffre followed
			' by " x"; for example, nombrechiffre 3 gives "3 x".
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

		' Second mode, tried only when the first mode found nothing: the piece snaps 30 pixels
		' left of a placed piece whose "g" colour is 3 or 4.
		If trg1 = 0 Then
			For a = 1 To 61 Step 1
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls

						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()
								' Example: a placed piece at Left 200 and this piece at Left 165
								' give 165 - 170 = -5, which is inside the window, so Left becomes
								' 170.
								If (triangle38_1.Top - ctrl.Top) <= 10 And (triangle38_1.Top - ctrl.Top) >= -10 And (triangle38_1.Left) - (ctrl.Left - 30) <= 10 And (triangle38_1.Left) - (ctrl.Left - 30) >= -10 Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										chiffre2g = chiffreg
										triangle38_1.Top = ctrl.Top
										triangle38_1.Left = ctrl.Left - 30
										triangle38_1.Enabled = False
										' gauche is set only in this mode and records that the
										' piece was placed by the left-side snap.
										trg2 = 1
										gauche = 1
									Else
										triangle38_1.Top = triangle38_2.Top
										triangle38_1.Left = triangle38_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next

				Next
			Next


			' The neighbour searches mirror the first mode with the sides swapped: a piece exactly
			' 30 pixels left must show "d" colour 1 or 4, and a piece exactly 53 pixels below must
			' show "h" colour 2 or 4.
			If trg2 = 1 Then

				For c = 1 To 61 Step 1
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls

							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If (triangle38_1.Left - 30) = ctrl2.Left And (triangle38_1.Top) = ctrl2.Top Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle38_1.Top = triangle38_2.Top
											triangle38_1.Left = triangle38_2.Left
											triangle38_1.Enabled = True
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
				For f = 1 To 61 Step 1
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls

							If ctrl3.Name = triangle3 Then

								If ctrl3.Enabled = False Then

									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
									couleur_triangle()
									If (triangle38_1.Top + 53) = ctrl3.Top And (triangle38_1.Left) = ctrl3.Left Then
										If couleur = 2 Or couleur = 4 Then

											chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
											chiffrage()
											chiffre4h = chiffreh
											trh2 = 1
										Else
											triangle38_1.Top = triangle38_2.Top
											triangle38_1.Left = triangle38_2.Left
											triangle38_1.Enabled = True
											Exit Sub

										End If
									End If
								End If
							End If
						Next

					Next
				Next

			End If

			' This overlap check runs inside the second-mode block whether or not that mode
			' matched; with no match it tests the unmoved drop position.
			For h = 1 To 61 Step 1
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls

						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If (triangle38_1.Top = ctrl4.Top) And (triangle38_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle38_1" Then
									triangle38_1.Enabled = True
									triangle38_1.Top = triangle38_2.Top
									triangle38_1.Left = triangle38_2.Left
									triangle38_1.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next
				Next
			Next
			' The pairs for this mode are (chiffre2g, chiffre1d), (chiffre3d, chiffre1g) and
			' (chiffre4h, chiffre1b), with the same per-operation ordering as the first mode.
			If trg2 = 1 Then
				Dim calcul As New calculseul

				calcul.Show()
				Timer2.Enabled = True


				valide.Text = 1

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
					mul = Int(2 * Rnd() + 1)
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
						mul = Int(2 * Rnd() + 1)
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
						mul = Int(2 * Rnd() + 1)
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
					calcul.resultat2.Enabled = 0

				End If
				If trh2 = 0 Then
					calcul.chiffre5.Text = "/"
					calcul.chiffre6.Text = "/"
					calcul.resultat3.Text = "/"
					calcul.resultat3.Enabled = 0

				End If
				If trd2 = 0 And trh2 = 0 Then

					calcul.total.Text = "/"
					calcul.total.Enabled = 0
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

		' Third mode: the piece snaps 53 pixels above a placed piece whose "h" colour is 2 or 4.
		' For example, ctrl.Top 300 and Top 250 give 250 - 300 + 53 = 3, which is inside the
		' window, so Top becomes 247.
		If trg1 = 0 And trg2 = 0 Then

			For a = 1 To 61 Step 1
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls

						If ctrl.Name = triangle Then

							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

								couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
								couleur_triangle()
								If (triangle38_1.Top - ctrl.Top + 53) <= 10 And (triangle38_1.Top - ctrl.Top + 53) >= -10 And (triangle38_1.Left - ctrl.Left) <= 10 And (triangle38_1.Left - ctrl.Left) >= -10 Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "h"
										chiffrage()
										chiffre2h = chiffreh
										triangle38_1.Top = ctrl.Top - 53
										triangle38_1.Left = ctrl.Left
										triangle38_1.Enabled = False
										trg3 = 1
									Else
										triangle38_1.Top = triangle38_2.Top
										triangle38_1.Left = triangle38_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next

				Next
			Next
			' A piece exactly 30 pixels to the left (colour "d" 1 or 4) and one exactly 30 pixels
			' to the right (colour "g" 3 or 4) both set trd3; their digits go to chiffre3d and
			' chiffre3g.
			If trg3 = 1 Then

				For c = 1 To 61 Step 1
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls

							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then

									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If (triangle38_1.Left - 30) = ctrl2.Left And (triangle38_1.Top) = ctrl2.Top Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle38_1.Top = triangle38_2.Top
											triangle38_1.Left = triangle38_2.Left
											triangle38_1.Enabled = True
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
				For f = 1 To 61 Step 1
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls

							If ctrl3.Name = triangle3 Then

								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()
									If (triangle38_1.Left + 30) = ctrl3.Left And (triangle38_1.Top) = ctrl3.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											chiffrage()
											chiffre3g = chiffreg
											trd3 = 1
										Else
											triangle38_1.Top = triangle38_2.Top
											triangle38_1.Left = triangle38_2.Left
											triangle38_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next

					Next
				Next

			End If
			' Same overlap check as in the other modes, here run after the third-mode snap.
			For h = 1 To 61 Step 1
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls

						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If (triangle38_1.Top = ctrl4.Top) And (triangle38_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle38_1" Then
									triangle38_1.Enabled = True
									triangle38_1.Top = triangle38_2.Top
									triangle38_1.Left = triangle38_2.Left
									triangle38_1.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next
				Next
			Next

			' The first row combines the lower piece's digit chiffre2h with this piece's
			' chiffre1b.
			If trg3 = 1 Then

				Dim calcul As New calculseul

				calcul.Show()
				Timer2.Enabled = True

				valide.Text = 1

				If operation = 1 Then

					calcul.chiffre1.Text = chiffre2h
					calcul.chiffre2.Text = chiffre1b
					calcul.signe1.Text = "+"

				ElseIf operation = 2 Then
					If chiffre2h > chiffre1b Then
						calcul.chiffre1.Text = chiffre2h
						calcul.chiffre2.Text = chiffre1b
					Else
						calcul.chiffre1.Text = chiffre1b
						calcul.chiffre2.Text = chiffre2h
					End If
					calcul.signe1.Text = "-"

				ElseIf operation = 3 Then
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						calcul.chiffre1.Text = chiffre2h
						calcul.chiffre2.Text = chiffre1b
					Else
						calcul.chiffre1.Text = chiffre1b
						calcul.chiffre2.Text = chiffre2h
					End If
					calcul.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2h > chiffre1b Then
						calcul.chiffre1.Text = chiffre2h
						calcul.chiffre2.Text = chiffre1b
					Else
						calcul.chiffre1.Text = chiffre1b
						calcul.chiffre2.Text = chiffre2h
					End If
					calcul.signe1.Text = ":"
				End If


				If trd3 = 1 Then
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
						mul = Int(2 * Rnd() + 1)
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

				If trh3 = 1 Then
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
						mul = Int(2 * Rnd() + 1)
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

				If trd3 = 0 Then
					calcul.chiffre3.Text = "/"
					calcul.chiffre4.Text = "/"
					calcul.resultat2.Text = "/"
					calcul.resultat2.Enabled = 0

				End If
				If trh3 = 0 Then
					calcul.chiffre5.Text = "/"
					calcul.chiffre6.Text = "/"
					calcul.resultat3.Text = "/"
					calcul.resultat3.Enabled = 0

				End If
				If trd3 = 0 And trh3 = 0 Then

					calcul.total.Text = "/"
					calcul.total.Enabled = 0
				End If
				If chiffremultiple = 1 Then
					calcul.m1.Text = nombrechiffre & " x"
					calcul.m2.Text = nombrechiffre & " x"
					If trd3 = 1 Then
						calcul.m3.Text = nombrechiffre & " x"
						calcul.m4.Text = nombrechiffre & " x"
					End If
					If trh3 = 1 Then
						calcul.m5.Text = nombrechiffre & " x"
						calcul.m6.Text = nombrechiffre & " x"
					End If
				End If


			End If

		End If

		' Only successful snaps reach this point, because every mismatch or overlap exit above
		' returns first, so the counter shown in compteur counts placed pieces.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
		' No mode matched, so the piece goes back to triangle38_2's position; Enabled was never
		' changed on this path.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle38_1.Top = triangle38_2.Top
			triangle38_1.Left = triangle38_2.Left
		End If
	End Sub
End Class
