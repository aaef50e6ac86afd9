' Handles the mouse release of the draggable piece triangle24_6, whose three edges are given the
' values 4, 6 and 9 in chiffre1g, chiffre1d and chiffre1h. On release it tries three snaps in
' order: to the right of an already placed triangle with an odd suffix, then to its left, then
' below it, each within 10 pixels and each accepted only when the couleur code fits that edge.
' After a snap it collects the numbers of placed triangles touching the piece's other edges. It
' rejects the spot if a placed even-suffixed triangle already sits there, and otherwise opens a
' calculseul form with one exercise per touching edge and increments the placed counter. Helpers
' communicate through fields: couleur1 or chiffre must be set before couleur_triangle or chiffrage
' runs, and couleur, chiffreg, chiffred or chiffreb are read right after.
Option Strict Off
Option Explicit On

Partial Public Class jeua3
	Inherits System.Windows.Forms.Form

	Private Sub triangle24_6_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_6.MouseUpEvent

		' A right click hides this control and brings triangle24_1 to the front, and the drop logic
		' below does not run.
		If eventArgs.button = 2 Then

			triangle24_6.Visible = False
			triangle24_1.Visible = True
			triangle24_1.BringToFront()
			Exit Sub

		End If


		' Only button 1 clears _mouseDown; any other non-right button skips this but still runs
		' the whole drop logic below.
		If eventArgs.button = 1 Then
			_mouseDown = False
		End If

		' These flags are fields that outlive the call, so they are zeroed here to keep an earlier
		' drop from leaking in. trg1 to trg3 record which snap succeeded, and trd and trh record
		' whether the side and top neighbours were found for that snap.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0


		' This piece's edge values: g is paired with a neighbour's d value, d with a neighbour's g
		' value, and h with a neighbour's b value in the exercises built below.
		chiffre1g = 4
		chiffre1d = 6
		chiffre1h = 9


		' Builds 61 × 3 candidate names with odd suffixes 1, 3 and 5, and scans all of
		' Panel1.Controls for each one; names with no matching control simply never match. The
		' loop variables and ctrl are declared outside this method, so they keep their last values
		' after it returns.
		For a = 1 To 61
			For b = 1 To 5 Step 2
				triangle = "triangle" & a & "_" & b

				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then

						' A disabled control counts as placed, the same state this handler gives
						' the piece when it snaps. The socle test only allows snapping while the
						' piece's Top is above socle1.Top minus one triangle height; for example,
						' with socle1.Top 500 and height 50, Top must be below 450.
						If ctrl.Enabled = False And triangle24_6.Top < (socle1.Top - triangle1_1.Height) Then


							' Mid from position 9 drops the eight letters of "triangle", so
							' "triangle12_3" gives "12_3" and couleur1 becomes "coul12_3d".
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

							' Runs for every placed candidate, before the distance test, and the
							' couleur it leaves is read immediately after, so the call must stay
							' right after couleur1 is assigned.
							couleur_triangle()


							' Accepts the piece when it is within ±10 px of the spot 30 px to the
							' right of ctrl. For example, ctrl at Top 100, Left 200 and the piece
							' at Top 105, Left 236 give differences of 5 and 6, so it qualifies.
							If (((triangle24_6.Top - ctrl.Top) <= 10) And ((triangle24_6.Top - ctrl.Top) >= -10) And ((triangle24_6.Left - (ctrl.Left + 30) <= 10) And ((triangle24_6.Left - (ctrl.Left + 30)) >= -10))) Then

								' Code à exécuter si la condition est vérifiée.
								If couleur = 2 Or couleur = 4 Then

									' chiffrage reads chiffre, so chiffre must be assigned first;
									' the value for a "d" name is then taken from chiffred.
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									chiffrage()
									chiffre2d = chiffred

									' Snapping to the exact offset matters because the neighbour
									' checks that follow compare positions with strict equality.
									triangle24_6.Top = ctrl.Top
									triangle24_6.Left = ctrl.Left + 30
									triangle24_6.Enabled = False
									trg1 = 1

								Else
									' A couleur that does not fit sends the piece back to
									' triangle24_1's position, and Exit Sub skips the form and the
									' counter.
									triangle24_6.Top = triangle24_1.Top
									triangle24_6.Left = triangle24_1.Left

									Exit Sub
								End If

							End If
						End If
					End If
				Next

			Next
		Next
		' The neighbour search runs only after a snap, so exact offsets can be used. Only odd
		' suffixes are scanned, so the even-suffixed piece never matches itself.
		If trg1 = 1 Then

			For c = 1 To 61
				For d = 1 To 5 Step 2
					triangle2 = "triangle" & c & "_" & d

					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then

							If ctrl2.Enabled = False Then


								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

								couleur_triangle()

								' A placed triangle exactly 30 px to the right on the same row
								' touches the piece's d edge, and its g value is the one
								' collected.
								If ((triangle24_6.Left) + 30) = (ctrl2.Left) And (triangle24_6.Top) = (ctrl2.Top) Then

									' Code à exécuter si la condition est vérifiée.
									If couleur = 1 Or couleur = 4 Then

										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1

									Else
										triangle24_6.Top = triangle24_1.Top
										triangle24_6.Left = triangle24_1.Left

										' The piece was disabled by the snap, so it is re-enabled
										' when it is rejected here, letting it be dragged and
										' scanned as unplaced again.
										triangle24_6.Enabled = True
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
				For g = 1 To 5 Step 2
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then

							If ctrl3.Enabled = False Then


								couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

								couleur_triangle()

								' A placed triangle exactly 53 px above at the same Left touches
								' the h edge, and its b value is collected into chiffre4b.
								If ((triangle24_6.Top) - 53) = (ctrl3.Top) And (triangle24_6.Left) = (ctrl3.Left) Then

									' Code à exécuter si la condition est vérifiée.
									If couleur = 3 Or couleur = 4 Then

										chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
										chiffrage()
										chiffre4b = chiffreb
										trh1 = 1

									Else
										triangle24_6.Top = triangle24_1.Top
										triangle24_6.Left = triangle24_1.Left
										triangle24_6.Enabled = True
										Exit Sub

									End If
								End If

							End If

						End If
					Next

				Next
			Next
		End If

		' Refuses a spot already taken by another placed even-suffixed triangle at exactly the
		' same Top and Left. This runs even when trg1 is 0, in which case the piece's unsnapped
		' position is compared. The name test excludes the piece itself.
		For h = 1 To 61
			For i = 2 To 6 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then

						If ctrl4.Enabled = False Then

							If (triangle24_6.Top = ctrl4.Top) And (triangle24_6.Left = ctrl4.Left) And ctrl4.Name <> "triangle24_6" Then
								triangle24_6.Enabled = True

								triangle24_6.Top = triangle24_1.Top
								triangle24_6.Left = triangle24_1.Left
								triangle24_6.Enabled = True
								Exit Sub

							End If
						End If

					End If
				Next

			Next
		Next

		' Each successful snap opens a new calculseul form; row 1 holds the snapped pair, row 2
		' the side neighbour and row 3 the top neighbour.
		If trg1 = 1 Then

			Dim c4 As New calculseul

			c4.Show()


			' operation 1 to 4 map to the signs +, -, x and :. Any other value leaves the operands
			' and sign of the row unset.
			If operation = 1 Then
				c4.chiffre1.Text = chiffre2d
				c4.chiffre2.Text = chiffre1g

				c4.signe1.Text = "+"

			ElseIf operation = 2 Then


				' The operand that compares greater goes first for subtraction and division. For
				' example, chiffre2d 7 against chiffre1g 4 shows 7 - 4.
				If chiffre2d > chiffre1g Then

					c4.chiffre1.Text = chiffre2d
					c4.chiffre2.Text = chiffre1g
				Else
					c4.chiffre1.Text = chiffre1g
					c4.chiffre2.Text = chiffre2d

				End If
				c4.signe1.Text = "-"
			ElseIf operation = 3 Then
				Randomize()   ' met rnd a un valeur different
				' Rnd is in [0, 1), so this yields 1 or 2. For example, Rnd 0.6 gives Int(2.2) =
				' 2, which swaps the operand order.
				mul = Int((2 * Rnd()) + 1)

				If mul = 1 Then
					c4.chiffre1.Text = chiffre2d
					c4.chiffre2.Text = chiffre1g
				Else
					c4.chiffre1.Text = chiffre1g
					c4.chiffre2.Text = chiffre2d
				End If
				c4.signe1.Text = "x"

			ElseIf operation = 4 Then

				If chiffre2d > chiffre1g Then

					c4.chiffre1.Text = chiffre2d
					c4.chiffre2.Text = chiffre1g
				Else
					c4.chiffre1.Text = chiffre1g
					c4.chiffre2.Text = chiffre2d

				End If
				c4.signe1.Text = ":"
			End If

			' Row 2 is filled only when the right-hand neighbour was found; it pairs that
			' neighbour's g value with this piece's d value.
			If trd1 = 1 Then
				If operation = 1 Then
					c4.chiffre3.Text = chiffre3g
					c4.chiffre4.Text = chiffre1d

					c4.signe2.Text = "+"
				ElseIf operation = 2 Then
					If chiffre3g > chiffre1d Then

						c4.chiffre3.Text = chiffre3g
						c4.chiffre4.Text = chiffre1d
					Else
						c4.chiffre3.Text = chiffre1d
						c4.chiffre4.Text = chiffre3g
					End If
					c4.signe2.Text = "-"
				ElseIf operation = 3 Then
					Randomize()   ' met rnd a un valeur different
					mul = Int((2 * Rnd()) + 1)

					If mul = 1 Then
						c4.chiffre3.Text = chiffre3g
						c4.chiffre4.Text = chiffre1d
					Else
						c4.chiffre3.Text = chiffre1d
						c4.chiffre4.Text = chiffre3g
					End If
					c4.signe2.Text = "x"
				ElseIf operation = 4 Then
					If chiffre3g > chiffre1d Then

						c4.chiffre3.Text = chiffre3g
						c4.chiffre4.Text = chiffre1d
					Else
						c4.chiffre3.Text = chiffre1d
						c4.chiffre4.Text = chiffre3g
					End If

					c4.signe2.Text = ":"

				End If
			End If

			' Row 3 pairs the top neighbour's b value with this piece's h value.
			If trh1 = 1 Then
				If operation = 1 Then
					c4.chiffre5.Text = chiffre4b
					c4.chiffre6.Text = chiffre1h

					c4.signe3.Text = "+"
				ElseIf operation = 2 Then
					If chiffre4b > chiffre1h Then

						c4.chiffre5.Text = chiffre4b
						c4.chiffre6.Text = chiffre1h
					Else
						c4.chiffre5.Text = chiffre1h
						c4.chiffre6.Text = chiffre4b
					End If
					c4.signe3.Text = "-"
				ElseIf operation = 3 Then
					Randomize()   ' met rnd a un valeur different
					mul = Int((2 * Rnd()) + 1)

					If mul = 1 Then
						c4.chiffre5.Text = chiffre4b
						c4.chiffre6.Text = chiffre1h
					Else
						c4.chiffre5.Text = chiffre1h
						c4.chiffre6.Text = chiffre4b
					End If
					c4.signe3.Text = "x"
				ElseIf operation = 4 Then
					If chiffre4b > chiffre1h Then

						c4.chiffre5.Text = chiffre4b
						c4.chiffre6.Text = chiffre1h
					Else
						c4.chiffre5.Text = chiffre1h
						c4.chiffre6.Text = chiffre4b
					End If

					c4.signe3.Text = ":"

				End If
			End If

			' A missing neighbour blanks its row with "/" and disables its result box.
			If trd1 = 0 Then
				c4.chiffre3.Text = "/"
				c4.chiffre4.Text = "/"
				c4.resultat2.Text = "/"
				c4.resultat2.Enabled = False
			End If
			If trh1 = 0 Then
				c4.chiffre5.Text = "/"
				c4.chiffre6.Text = "/"
				c4.resultat3.Text = "/"
				c4.resultat3.Enabled = False
			End If
			' The total is disabled only when both extra rows are absent, which leaves a single
			' exercise.
			If trd1 = 0 And trh1 = 0 Then
				c4.total.Text = "/"
				c4.total.Enabled = False
			End If


			' When chiffremultiple is 1, each shown operand label is prefixed with nombrechiffre
			' and " x", but only for rows actually in use.
			If chiffremultiple = 1 Then
				c4.m1.Text = nombrechiffre & " x"
				c4.m2.Text = nombrechiffre & " x"


				If trd1 = 1 Then
					c4.m3.Text = nombrechiffre & " x"
					c4.m4.Text = nombrechiffre & " x"

				End If
				If trh1 = 1 Then
					c4.m5.Text = nombrechiffre & " x"
					c4.m6.Text = nombrechiffre & " x"

				End If


			End If
		End If
		' The left-side snap is tried only when the right-side snap did not happen.
		If trg1 = 0 Then

			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b

					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then

							If ctrl.Enabled = False And triangle24_6.Top < (socle1.Top - triangle1_1.Height) Then


								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

								couleur_triangle()


								' Same ±10 px window, but aimed 30 px to the left of ctrl. For
								' example, ctrl.Left 200 with the piece at Left 165 gives 165 -
								' 170 = -5, so it qualifies.
								If (((triangle24_6.Top - ctrl.Top) <= 10) And ((triangle24_6.Top - ctrl.Top) >= -10) And ((triangle24_6.Left - (ctrl.Left - 30) <= 10) And ((triangle24_6.Left - (ctrl.Left - 30)) >= -10))) Then

									' Code à exécuter si la condition est vérifiée.
									If couleur = 1 Or couleur = 4 Then

										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										chiffre2g = chiffreg
										triangle24_6.Top = ctrl.Top
										triangle24_6.Left = ctrl.Left - 30
										triangle24_6.Enabled = False
										trg2 = 1
										' gauche is set only on this path, and this handler never
										' resets it.
										gauche = 1

									Else
										triangle24_6.Top = triangle24_1.Top
										triangle24_6.Left = triangle24_1.Left
										Exit Sub
									End If

								End If
							End If
						End If
					Next

				Next

			Next

			If trg2 = 1 Then

				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d

						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then

								If ctrl2.Enabled = False Then


									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

									couleur_triangle()

									' With the piece on the left, a placed triangle exactly 30 px
									' further left touches its g edge, and that triangle's d value
									' is collected.
									If (((triangle24_6.Left) - 30) = (ctrl2.Left)) And (triangle24_6.Top = (ctrl2.Top)) Then

										' Code à exécuter si la condition est vérifiée.
										If couleur = 2 Or couleur = 4 Then

											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred

											trd2 = 1

										Else
											triangle24_6.Top = triangle24_1.Top
											triangle24_6.Left = triangle24_1.Left
											triangle24_6.Enabled = True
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
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then

								If ctrl3.Enabled = False Then


									couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

									couleur_triangle()

									' The top-neighbour rule is the same as in the first snap:
									' exactly 53 px above at the same Left, using its b value.
									If (((triangle24_6.Top) - 53)) = (ctrl3.Top) And (triangle24_6.Left) = (ctrl3.Left) Then

										' Code à exécuter si la condition est vérifiée.
										If couleur = 3 Or couleur = 4 Then

											chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
											chiffrage()
											chiffre4b = chiffreb
											trh2 = 1

										Else
											triangle24_6.Top = triangle24_1.Top
											triangle24_6.Left = triangle24_1.Left
											triangle24_6.Enabled = True
											Exit Sub

										End If
									End If

								End If

							End If
						Next

					Next
				Next
			End If

			' Same occupancy check as before, now applied to the left-snapped position.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then

							If ctrl4.Enabled = False Then

								If ((triangle24_6.Top = ctrl4.Top) And (triangle24_6.Left = ctrl4.Left)) And ctrl4.Name <> "triangle24_6" Then
									triangle24_6.Enabled = True


									triangle24_6.Top = triangle24_1.Top
									triangle24_6.Left = triangle24_1.Left
									triangle24_6.Enabled = True
									Exit Sub

								End If
							End If

						End If
					Next

				Next
			Next

			' This form pairs chiffre2g with this piece's d value in row 1, and chiffre3d with its
			' g value in row 2.
			If trg2 = 1 Then

				Dim c7 As New calculseul

				c7.Show()


				If operation = 1 Then
					c7.chiffre1.Text = chiffre2g
					c7.chiffre2.Text = chiffre1d

					c7.signe1.Text = "+"
				ElseIf operation = 2 Then


					If chiffre2g > chiffre1d Then

						c7.chiffre1.Text = chiffre2g
						c7.chiffre2.Text = chiffre1d
					Else
						c7.chiffre1.Text = chiffre1d
						c7.chiffre2.Text = chiffre2g

					End If
					c7.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()   ' met rnd a un valeur different
					mul = Int((2 * Rnd()) + 1)

					If mul = 1 Then
						c7.chiffre1.Text = chiffre2g
						c7.chiffre2.Text = chiffre1d
					Else
						c7.chiffre1.Text = chiffre1d
						c7.chiffre2.Text = chiffre2g
					End If
					c7.signe1.Text = "x"

				ElseIf operation = 4 Then

					If chiffre2g > chiffre1d Then

						c7.chiffre1.Text = chiffre2g
						c7.chiffre2.Text = chiffre1d
					Else
						c7.chiffre1.Text = chiffre1d
						c7.chiffre2.Text = chiffre2g

					End If
					c7.signe1.Text = ":"
				End If

				If trd2 = 1 Then
					If operation = 1 Then
						c7.chiffre3.Text = chiffre3d
						c7.chiffre4.Text = chiffre1g

						c7.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then

							c7.chiffre3.Text = chiffre3d
							c7.chiffre4.Text = chiffre1g
						Else
							c7.chiffre3.Text = chiffre1g
							c7.chiffre4.Text = chiffre3d
						End If
						c7.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()   ' met rnd a un valeur different
						mul = Int((2 * Rnd()) + 1)

						If mul = 1 Then
							c7.chiffre3.Text = chiffre3d
							c7.chiffre4.Text = chiffre1g
						Else
							c7.chiffre3.Text = chiffre1g
							c7.chiffre4.Text = chiffre3d
						End If
						c7.signe2.Text = "x"

					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then

							c7.chiffre3.Text = chiffre3d
							c7.chiffre4.Text = chiffre1g
						Else
							c7.chiffre3.Text = chiffre1g
							c7.chiffre4.Text = chiffre3d
						End If

						c7.signe2.Text = ":"

					End If
				End If

				If trh2 = 1 Then
					If operation = 1 Then
						c7.chiffre5.Text = chiffre4b
						c7.chiffre6.Text = chiffre1h

						c7.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4b > chiffre1h Then

							c7.chiffre5.Text = chiffre4b
							c7.chiffre6.Text = chiffre1h
						Else
							c7.chiffre5.Text = chiffre1h
							c7.chiffre6.Text = chiffre4b
						End If
						c7.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()   ' met rnd a un valeur different
						mul = Int((2 * Rnd()) + 1)

						If mul = 1 Then
							c7.chiffre5.Text = chiffre4b
							c7.chiffre6.Text = chiffre1h
						Else
							c7.chiffre5.Text = chiffre1h
							c7.chiffre6.Text = chiffre4b
						End If
						c7.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4b > chiffre1h Then

							c7.chiffre5.Text = chiffre4b
							c7.chiffre6.Text = chiffre1h
						Else
							c7.chiffre5.Text = chiffre1h
							c7.chiffre6.Text = chiffre4b
						End If

						c7.signe3.Text = ":"

					End If
				End If
				If trd2 = 0 Then
					c7.chiffre3.Text = "/"
					c7.chiffre4.Text = "/"
					c7.resultat2.Text = "/"
					c7.resultat2.Enabled = False
				End If
				If trh2 = 0 Then
					c7.chiffre5.Text = "/"
					c7.chiffre6.Text = "/"
					c7.resultat3.Text = "/"
					c7.resultat3.Enabled = False
				End If
				If trd2 = 0 And trh2 = 0 Then
					c7.total.Text = "/"
					c7.total.Enabled = False
				End If

				If chiffremultiple = 1 Then
					c7.m1.Text = nombrechiffre & " x"
					c7.m2.Text = nombrechiffre & " x"
					If trd2 = 1 Then
						c7.m3.Text = nombrechiffre & " x"
						c7.m4.Text = nombrechiffre & " x"

					End If

					If trh2 = 1 Then

						c7.m5.Text = nombrechiffre & " x"
						c7.m6.Text = nombrechiffre & " x"

					End If


				End If
			End If
		End If

		' The downward snap is tried only when neither sideways snap succeeded.
		If trg1 = 0 And trg2 = 0 Then
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b

					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then

							If ctrl.Enabled = False And triangle24_6.Top < (socle1.Top - triangle1_1.Height) Then


								couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

								couleur_triangle()


								' Aims 53 px below ctrl. For example, ctrl.Top 100 with the piece
								' at Top 160 gives 160 - 100 - 53 = 7, which is within range, so
								' the piece snaps to Top 153.
								If (((triangle24_6.Top - ctrl.Top) - 53 <= 10) And ((triangle24_6.Top - ctrl.Top) - 53 >= -10) And ((triangle24_6.Left - ctrl.Left <= 10) And ((triangle24_6.Left - ctrl.Left) >= -10))) Then

									' Code à exécuter si la condition est vérifiée.
									If couleur = 3 Or couleur = 4 Then

										chiffre = "coul" & Mid(triangle, 9, 12) & "b"
										chiffrage()
										chiffre2b = chiffreb
										' Snapping under ctrl pairs ctrl's b value with this
										' piece's h value.
										triangle24_6.Top = ctrl.Top + 53
										triangle24_6.Left = ctrl.Left
										triangle24_6.Enabled = False
										trg3 = 1

									Else
										triangle24_6.Top = triangle24_1.Top
										triangle24_6.Left = triangle24_1.Left
										Exit Sub
									End If

								End If
							End If
						End If
					Next

				Next

			Next
			If trg3 = 1 Then

				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d

						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then

								If ctrl2.Enabled = False Then


									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

									couleur_triangle()

									' Once the piece is below ctrl, a placed triangle 30 px to its
									' left supplies its d value against this piece's g.
									If (((triangle24_6.Left) - 30) = (ctrl2.Left)) And (triangle24_6.Top = (ctrl2.Top)) Then

										' Code à exécuter si la condition est vérifiée.
										If couleur = 2 Or couleur = 4 Then

											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1

										Else
											triangle24_6.Top = triangle24_1.Top
											triangle24_6.Left = triangle24_1.Left
											triangle24_6.Enabled = True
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

									' A placed triangle 30 px to its right supplies its g value,
									' which goes into chiffre4g.
									If (((triangle24_6.Left) + 30) = (ctrl3.Left)) And (triangle24_6.Top = (ctrl3.Top)) Then

										' Code à exécuter si la condition est vérifiée.
										If couleur = 1 Or couleur = 4 Then

											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											chiffrage()
											chiffre4g = chiffreg

											trh3 = 1

										Else
											triangle24_6.Top = triangle24_1.Top
											triangle24_6.Left = triangle24_1.Left
											triangle24_6.Enabled = True
											Exit Sub

										End If
									End If

								End If

							End If
						Next

					Next
				Next
			End If

			' Occupancy check for the downward-snapped position.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then

							If ctrl4.Enabled = False Then

								If (triangle24_6.Top = ctrl4.Top) And (triangle24_6.Left = ctrl4.Left) And ctrl4.Name <> "triangle24_6" Then
									triangle24_6.Enabled = True


									triangle24_6.Top = triangle24_1.Top
									triangle24_6.Left = triangle24_1.Left
									triangle24_6.Enabled = True
									Exit Sub

								End If
							End If

						End If
					Next

				Next
			Next
			' Row 1 uses chiffre2b against h, row 2 uses chiffre3d against g, and row 3 uses
			' chiffre4g against d.
			If trg3 = 1 Then

				Dim c8 As New calculseul

				c8.Show()


				If operation = 1 Then
					c8.chiffre1.Text = chiffre2b
					c8.chiffre2.Text = chiffre1h

					c8.signe1.Text = "+"
				ElseIf operation = 2 Then


					If chiffre2b > chiffre1h Then

						c8.chiffre1.Text = chiffre2b
						c8.chiffre2.Text = chiffre1h
					Else
						c8.chiffre1.Text = chiffre1h
						c8.chiffre2.Text = chiffre2b

					End If
					c8.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()   ' met rnd a un valeur different
					mul = Int((2 * Rnd()) + 1)

					If mul = 1 Then
						c8.chiffre1.Text = chiffre2b
						c8.chiffre2.Text = chiffre1h
					Else
						c8.chiffre1.Text = chiffre1h
						c8.chiffre2.Text = chiffre2b
					End If
					c8.signe1.Text = "x"

				ElseIf operation = 4 Then

					If chiffre2b > chiffre1h Then

						c8.chiffre1.Text = chiffre2b
						c8.chiffre2.Text = chiffre1h
					Else
						c8.chiffre1.Text = chiffre1h
						c8.chiffre2.Text = chiffre2b

					End If
					c8.signe1.Text = ":"
				End If
				If trd3 = 1 Then
					If operation = 1 Then
						c8.chiffre3.Text = chiffre3d
						c8.chiffre4.Text = chiffre1g

						c8.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then

							c8.chiffre3.Text = chiffre3d
							c8.chiffre4.Text = chiffre1g
						Else
							c8.chiffre3.Text = chiffre1g
							c8.chiffre4.Text = chiffre3d
						End If
						c8.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()   ' met rnd a un valeur different
						mul = Int((2 * Rnd()) + 1)

						If mul = 1 Then
							c8.chiffre3.Text = chiffre3d
							c8.chiffre4.Text = chiffre1g
						Else
							c8.chiffre3.Text = chiffre1g
							c8.chiffre4.Text = chiffre3d
						End If
						c8.signe2.Text = "x"

					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then

							c8.chiffre3.Text = chiffre3d
							c8.chiffre4.Text = chiffre1g
						Else
							c8.chiffre3.Text = chiffre1g
							c8.chiffre4.Text = chiffre3d
						End If

						c8.signe2.Text = ":"

					End If
				End If
				If trh3 = 1 Then
					If operation = 1 Then
						c8.chiffre5.Text = chiffre4g
						c8.chiffre6.Text = chiffre1d

						c8.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4g > chiffre1d Then

							c8.chiffre5.Text = chiffre4g
							c8.chiffre6.Text = chiffre1d
						Else
							c8.chiffre5.Text = chiffre1d
							c8.chiffre6.Text = chiffre4g
						End If
						c8.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()   ' met rnd a un valeur different
						mul = Int((2 * Rnd()) + 1)

						If mul = 1 Then
							c8.chiffre5.Text = chiffre4g
							c8.chiffre6.Text = chiffre1d
						Else
							c8.chiffre5.Text = chiffre1d
							c8.chiffre6.Text = chiffre4g
						End If
						c8.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4g > chiffre1d Then

							c8.chiffre5.Text = chiffre4g
							c8.chiffre6.Text = chiffre1d
						Else
							c8.chiffre5.Text = chiffre1d
							c8.chiffre6.Text = chiffre4g
						End If

						c8.signe3.Text = ":"

					End If
				End If
				If trd3 = 0 Then
					c8.chiffre3.Text = "/"
					c8.chiffre4.Text = "/"
					c8.resultat2.Text = "/"
					c8.resultat2.Enabled = False
				End If
				If trh3 = 0 Then
					c8.chiffre5.Text = "/"
					c8.chiffre6.Text = "/"
					c8.resultat3.Text = "/"
					c8.resultat3.Enabled = False
				End If
				If trd3 = 0 And trh3 = 0 Then
					c8.total.Text = "/"
					c8.total.Enabled = False
				End If

				If chiffremultiple = 1 Then
					c8.m1.Text = nombrechiffre & " x"
					c8.m2.Text = nombrechiffre & " x"
					If trd3 = 1 Then
						c8.m3.Text = nombrechiffre & " x"
						c8.m4.Text = nombrechiffre & " x"

					End If

					If trh3 = 1 Then

						c8.m5.Text = nombrechiffre & " x"
						c8.m6.Text = nombrechiffre & " x"

					End If


				End If
			End If
		End If
		' Reached without a rejection and without any snap, so the piece simply returns to
		' triangle24_1's position.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle24_6.Top = triangle24_1.Top
			triangle24_6.Left = triangle24_1.Left
		End If
		' Only a snap that survived every check increments the counter; with Option Strict Off,
		' the number is converted implicitly for compteur.Text.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
	End Sub
End Class
