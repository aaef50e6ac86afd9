' Handles the release of the draggable piece triangle41_4 on Panel1. It first tries to snap the
' piece next to a piece that is already fixed and has a compatible side value. It then checks the
' other neighbours of that spot and opens a calculseul form asking the player to apply the
' operation chosen by operation to each pair of touching values. Three placements are tried in
' turn: to the right of a fixed piece, to its left, then below it, and each one runs only when the
' earlier ones found no anchor. Side values come from the shared helpers couleur_triangle and
' chiffrage, which read a name stored in couleur1 or chiffre and leave their answers in couleur or
' in chiffreg, chiffred and chiffreb. A rejected drop returns the piece to triangle41_1's
' position, an accepted one raises compteurtriangle, and Option Strict Off allows the late-bound
' reads of Name and the number-to-Text assignments.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Public Class seul
	Inherits System.Windows.Forms.Form

	Private Sub triangle41_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_4.MouseUpEvent
		' At most one of these three forms is created per release, because the second and third
		' placements run only when the earlier ones found no anchor.
		Dim calcul, calcul2, calcul3 As calculseul
		' The right button hides this piece and brings triangle41_5 to the front in its place. The
		' snap checks below do not run for triangle41_4.
		If e.button = 2 Then
			triangle41_4.Visible = False
			triangle41_5.Visible = True
			triangle41_5.BringToFront()
			Exit Sub
		End If

		' Only a left-button release clears _mouseDown; a middle-button release still runs the
		' snap checks below with it unchanged.
		If e.button = 1 Then
			_mouseDown = False
		End If
		' These nine flags are shared with the form and keep their values from the previous
		' release, so they must be cleared before any scan reads them. Each group of three
		' records, for one placement, whether the anchor and the two extra neighbours were found.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		' These are the fixed values on this piece's own sides. Every row of the calculation form
		' pairs one of them with a neighbour's value; for example, 5 here is set against the value
		' read from the anchor in the first placement.
		chiffre1g = 5
		chiffre1d = 1
		chiffre1h = 1


		' Builds each name triangle1_1 to triangle61_5 with an odd second index, 183 names in all,
		' and looks each one up among Panel1's controls. Names with no matching control are simply
		' skipped.
		For a = 1 To 61
			For b = 1 To 5 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' A disabled control is a piece already fixed in place. A first contact
						' also requires the dropped piece's top to be more than one piece height
						' above socle1, so a drop lower down never snaps in this scan.
						If ctrl.Enabled = False And triangle41_4.Top < socle1.Top - triangle1_1.Height Then
							' Mid from character 9 removes the eight-letter "triangle" prefix, so
							' triangle12_3 gives couleur1 = "coul12_3d". couleur_triangle must be
							' called after this assignment because it reads couleur1 and sets
							' couleur.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()
							' Accepts a drop within 10 pixels either way of the slot 30 pixels to
							' the right of the fixed piece. With that piece at Left 100 and Top
							' 200, the drop is accepted for Left 120 to 140 and Top 190 to 210,
							' bounds included.
							If triangle41_4.Top - ctrl.Top <= 10 And triangle41_4.Top - ctrl.Top >= -10 And triangle41_4.Left - (ctrl.Left + 30) <= 10 And triangle41_4.Left - (ctrl.Left + 30) >= -10 Then
								' Only the values 2 and 4 are accepted here. Any other value sends
								' the piece back to triangle41_1's place and ends the handler with
								' nothing counted.
								If couleur = 2 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									' chiffrage reads the name in chiffre and sets chiffred, which
									' is copied at once because the next chiffrage call overwrites
									' it.
									chiffrage()
									chiffre2d = chiffred
									' Snaps the piece exactly onto the slot and disables it, which
									' is the same mark of a fixed piece that this handler tests on
									' other controls.
									triangle41_4.Top = ctrl.Top
									triangle41_4.Left = ctrl.Left + 30
									triangle41_4.Enabled = False
									trg1 = 1

								Else
									triangle41_4.Top = triangle41_1.Top
									triangle41_4.Left = triangle41_1.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next
			Next
		Next
		' The neighbour scans compare coordinates exactly, with no tolerance, which works because
		' the piece now sits exactly on the slot it snapped to.
		If trg1 = 1 Then
			For c = 1 To 61
				For d = 1 To 5 Step 2


					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								' The control exactly 30 pixels to the right is read with the "g"
								' suffix; any value from 1 to 4 pairs it with chiffre1d in the
								' second row.
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								If triangle41_4.Left + 30 = ctrl2.Left And triangle41_4.Top = ctrl2.Top Then
									If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else

										' Because the piece was disabled when it snapped, this
										' rejection must enable it again along with moving it
										' back.
										triangle41_4.Top = triangle41_1.Top
										triangle41_4.Left = triangle41_1.Left
										triangle41_4.Enabled = True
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
								' The control 53 pixels higher at the same Left is read with the
								' "b" suffix, and only the values 1 and 4 let it pair with
								' chiffre1h.
								If triangle41_4.Top - 53 = ctrl3.Top And triangle41_4.Left = ctrl3.Left Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
										chiffrage()
										chiffre4b = chiffreb
										trh1 = 1
									Else
										triangle41_4.Top = triangle41_1.Top
										triangle41_4.Left = triangle41_1.Left
										triangle41_4.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next
		End If
		' Fixed pieces with an even second index (2, 4, 6) that sit at exactly this spot mean the
		' place is taken, and the drop is rejected. The name test stops the piece matching itself.
		For h = 1 To 61
			For i = 2 To 6 Step 2

				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							If triangle41_4.Top = ctrl4.Top And triangle41_4.Left = ctrl4.Left And ctrl4.Name <> "triangle41_4" Then

								triangle41_4.Enabled = True
								triangle41_4.Top = triangle41_1.Top
								triangle41_4.Left = triangle41_1.Left
								triangle41_4.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next
			Next
		Next
		' The calculation form opens only when the first placement found its anchor; the three
		' rows are then filled from the values collected above.
		If trg1 = 1 Then
			calcul = New calculseul
			calcul.Show()
			Timer2.Enabled = True
			valide.Text = "1"
			' operation selects the row's sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives
			' ":". Any other value leaves the first row's operands and sign as calculseul sets
			' them.
			If operation = 1 Then
				calcul.chiffre1.Text = chiffre2d
				calcul.chiffre2.Text = chiffre1g

				calcul.signe1.Text = "+"
			ElseIf operation = 2 Then
				' The larger operand is shown first, so the difference is never negative:
				' chiffre2d = 3 against 5 gives "5 - 3". On a tie the Else branch puts chiffre1g
				' first, which shows the same numbers.
				If chiffre2d > chiffre1g Then
					calcul.chiffre1.Text = chiffre2d
					calcul.chiffre2.Text = chiffre1g
				Else
					calcul.chiffre1.Text = chiffre1g
					calcul.chiffre2.Text = chiffre2d
				End If

				calcul.signe1.Text = "-"
			ElseIf operation = 3 Then
				' Randomize reseeds from the system timer. Because Rnd is in [0, 1), Int(2 * Rnd()
				' + 1) is 1 or 2; for example, Rnd = 0.7 gives Int(2.4) = 2, which puts chiffre1g
				' first.
				Randomize()
				mul = Int((2 * Rnd()) + 1)
				If mul = 1 Then
					calcul.chiffre1.Text = chiffre2d
					calcul.chiffre2.Text = chiffre1g
				Else
					calcul.chiffre1.Text = chiffre1g
					calcul.chiffre2.Text = chiffre2d
				End If

				calcul.signe1.Text = "x"
			ElseIf operation = 4 Then
				' Division uses the same larger-first order, so 2 and 6 are shown as "6 : 2".
				If chiffre2d > chiffre1g Then
					calcul.chiffre1.Text = chiffre2d
					calcul.chiffre2.Text = chiffre1g
				Else
					calcul.chiffre1.Text = chiffre1g
					calcul.chiffre2.Text = chiffre2d
				End If
				calcul.signe1.Text = ":"
			End If

			' The second row, filled only when a right-hand neighbour was found, pairs that
			' neighbour's value with chiffre1d.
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
					mul = Int((2 * Rnd()) + 1)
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
			' The third row, filled only when a neighbour above was found, pairs its value with
			' chiffre1h.
			If trh1 = 1 Then
				If operation = 1 Then
					calcul.chiffre5.Text = chiffre4b
					calcul.chiffre6.Text = chiffre1h
					calcul.signe3.Text = "+"
				ElseIf operation = 2 Then
					If chiffre4b > chiffre1h Then
						calcul.chiffre5.Text = chiffre4b
						calcul.chiffre6.Text = chiffre1h
					Else
						calcul.chiffre5.Text = chiffre1h
						calcul.chiffre6.Text = chiffre4b
					End If

					calcul.signe3.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calcul.chiffre5.Text = chiffre4b
						calcul.chiffre6.Text = chiffre1h
					Else
						calcul.chiffre5.Text = chiffre1h
						calcul.chiffre6.Text = chiffre4b
					End If

					calcul.signe3.Text = "x"
				ElseIf operation = 4 Then
					If chiffre4b > chiffre1h Then
						calcul.chiffre5.Text = chiffre4b
						calcul.chiffre6.Text = chiffre1h
					Else
						calcul.chiffre5.Text = chiffre1h
						calcul.chiffre6.Text = chiffre4b
					End If

					calcul.signe3.Text = ":"
				End If

			End If

			' A row with no neighbour shows "/" and its result box is disabled. When both extra
			' rows are missing, the total box is disabled as well, leaving only the first row to
			' answer.
			If trd1 = 0 Then
				calcul.chiffre3.Text = "/"
				calcul.chiffre4.Text = "/"
				calcul.resultat2.Text = "/"
				calcul.resultat2.Enabled = False
			End If
			If trh1 = 0 Then
				calcul.chiffre5.Text = "/"
				calcul.chiffre6.Text = "/"
				calcul.resultat3.Text = "/"
				calcul.resultat3.Enabled = False
			End If
			If trd1 = 0 And trh1 = 0 Then
				calcul.total.Text = "/"
				calcul.total.Enabled = False
			End If

			' When chiffremultiple is 1, each operand in use gets a "nombrechiffre x" label. The
			' labels m1 and m2 are always set; the others are set only for rows that have a
			' neighbour.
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
		' The second placement runs only when no anchor was found on the left. The piece goes 30
		' pixels to the left of a fixed piece, whose "g" value is read and accepted for any value
		' from 1 to 4; this is the only place in the handler that sets gauche.
		If trg1 = 0 Then
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b

					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And triangle41_4.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()
								' With the fixed piece at Left 100, this window accepts drops at
								' Left 60 to 80, with the same 10-pixel band on Top.
								If triangle41_4.Top - ctrl.Top <= 10 And triangle41_4.Top - ctrl.Top >= -10 And triangle41_4.Left - (ctrl.Left - 30) <= 10 And triangle41_4.Left - (ctrl.Left - 30) >= -10 Then
									If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										chiffre2g = chiffreg
										triangle41_4.Top = ctrl.Top
										triangle41_4.Left = ctrl.Left - 30
										triangle41_4.Enabled = False
										trg2 = 1
										gauche = 1
									Else
										triangle41_4.Top = triangle41_1.Top
										triangle41_4.Left = triangle41_1.Left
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
									' The control exactly 30 pixels to the left is read with the
									' "d" suffix, and only the values 2 and 4 let it pair with
									' chiffre1g.
									If triangle41_4.Left - 30 = ctrl2.Left And triangle41_4.Top = ctrl2.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle41_4.Top = triangle41_1.Top
											triangle41_4.Left = triangle41_1.Left
											triangle41_4.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next
					Next
				Next
			End If

			' The check above the piece is the same as in the first placement, requiring "b"
			' values 1 or 4 at 53 pixels higher.
			If trg2 = 1 Then
				For f = 1 To 61
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & f & "_" & g

						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
									couleur_triangle()
									If triangle41_4.Top - 53 = ctrl3.Top And triangle41_4.Left = ctrl3.Left Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
											chiffrage()
											chiffre4b = chiffreb
											trh2 = 1
										Else
											triangle41_4.Top = triangle41_1.Top
											triangle41_4.Left = triangle41_1.Left
											triangle41_4.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next
					Next
				Next
			End If
			' This is the same occupied-spot test as before, repeated for the second placement's
			' position.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i

					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then

								If triangle41_4.Top = ctrl4.Top And triangle41_4.Left = ctrl4.Left And ctrl4.Name <> "triangle41_4" Then

									triangle41_4.Enabled = True
									triangle41_4.Top = triangle41_1.Top
									triangle41_4.Left = triangle41_1.Left
									triangle41_4.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next
				Next
			Next
			' The rows pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4b with
			' chiffre1h.
			If trg2 = 1 Then
				calcul2 = New calculseul
				calcul2.Show()
				Timer2.Enabled = True
				valide.Text = "1"
				If operation = 1 Then
					calcul2.chiffre1.Text = chiffre2g
					calcul2.chiffre2.Text = chiffre1d

					calcul2.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2g > chiffre1d Then
						calcul2.chiffre1.Text = chiffre2g
						calcul2.chiffre2.Text = chiffre1d
					Else
						calcul2.chiffre1.Text = chiffre1d
						calcul2.chiffre2.Text = chiffre2g
					End If

					calcul2.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calcul2.chiffre1.Text = chiffre2g
						calcul2.chiffre2.Text = chiffre1d
					Else
						calcul2.chiffre1.Text = chiffre1d
						calcul2.chiffre2.Text = chiffre2g
					End If

					calcul2.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2g > chiffre1d Then
						calcul2.chiffre1.Text = chiffre2g
						calcul2.chiffre2.Text = chiffre1d
					Else
						calcul2.chiffre1.Text = chiffre1d
						calcul2.chiffre2.Text = chiffre2g
					End If
					calcul2.signe1.Text = ":"
				End If

				If trd2 = 1 Then
					If operation = 1 Then
						calcul2.chiffre3.Text = chiffre3d
						calcul2.chiffre4.Text = chiffre1g
						calcul2.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							calcul2.chiffre3.Text = chiffre3d
							calcul2.chiffre4.Text = chiffre1g
						Else
							calcul2.chiffre3.Text = chiffre1g
							calcul2.chiffre4.Text = chiffre3d
						End If

						calcul2.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calcul2.chiffre3.Text = chiffre3d
							calcul2.chiffre4.Text = chiffre1g
						Else
							calcul2.chiffre3.Text = chiffre1g
							calcul2.chiffre4.Text = chiffre3d
						End If

						calcul2.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							calcul2.chiffre3.Text = chiffre3d
							calcul2.chiffre4.Text = chiffre1g
						Else
							calcul2.chiffre3.Text = chiffre1g
							calcul2.chiffre4.Text = chiffre3d
						End If

						calcul2.signe2.Text = ":"
					End If
				End If
				If trh2 = 1 Then
					If operation = 1 Then
						calcul2.chiffre5.Text = chiffre4b
						calcul2.chiffre6.Text = chiffre1h
						calcul2.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4b > chiffre1h Then
							calcul2.chiffre5.Text = chiffre4b
							calcul2.chiffre6.Text = chiffre1h
						Else
							calcul2.chiffre5.Text = chiffre1h
							calcul2.chiffre6.Text = chiffre4b
						End If

						calcul2.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calcul2.chiffre5.Text = chiffre4b
							calcul2.chiffre6.Text = chiffre1h
						Else
							calcul2.chiffre5.Text = chiffre1h
							calcul2.chiffre6.Text = chiffre4b
						End If

						calcul2.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4b > chiffre1h Then
							calcul2.chiffre5.Text = chiffre4b
							calcul2.chiffre6.Text = chiffre1h
						Else
							calcul2.chiffre5.Text = chiffre1h
							calcul2.chiffre6.Text = chiffre4b


						End If

						calcul2.signe3.Text = ":"
					End If

				End If

				If trd2 = 0 Then
					calcul2.chiffre3.Text = "/"
					calcul2.chiffre4.Text = "/"
					calcul2.resultat2.Text = "/"
					calcul2.resultat2.Enabled = False
				End If
				If trh2 = 0 Then
					calcul2.chiffre5.Text = "/"
					calcul2.chiffre6.Text = "/"
					calcul2.resultat3.Text = "/"
					calcul2.resultat3.Enabled = False
				End If
				If trd2 = 0 And trh2 = 0 Then
					calcul2.total.Text = "/"
					calcul2.total.Enabled = False
				End If

				If chiffremultiple = 1 Then
					calcul2.m1.Text = nombrechiffre & " x"
					calcul2.m2.Text = nombrechiffre & " x"
					If trd2 = 1 Then
						calcul2.m3.Text = nombrechiffre & " x"
						calcul2.m4.Text = nombrechiffre & " x"
					End If
					If trh2 = 1 Then
						calcul2.m5.Text = nombrechiffre & " x"
						calcul2.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If

		End If
		' The third placement runs only when neither side placement found an anchor. The piece
		' goes 53 pixels below a fixed piece whose "b" value is 1 or 4.
		If trg1 = 0 And trg2 = 0 Then
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And triangle41_4.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
								couleur_triangle()
								' With the fixed piece at Top 200, this window accepts a drop at
								' Top 243 to 263, and the Left must be within 10 pixels of the
								' fixed piece's Left.
								If triangle41_4.Top - ctrl.Top - 53 <= 10 And triangle41_4.Top - ctrl.Top - 53 >= -10 And triangle41_4.Left - ctrl.Left <= 10 And triangle41_4.Left - ctrl.Left >= -10 Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "b"
										chiffrage()
										chiffre2b = chiffreb
										triangle41_4.Top = ctrl.Top + 53
										triangle41_4.Left = ctrl.Left
										triangle41_4.Enabled = False
										trg3 = 1
									Else
										triangle41_4.Top = triangle41_1.Top
										triangle41_4.Left = triangle41_1.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next
			' Because the anchor is above the piece, the only extra neighbours checked are the one
			' on the left ("d", giving chiffre3d) and the one on the right ("g", giving
			' chiffre4g).
			If trg3 = 1 Then
				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle41_4.Left - 30 = ctrl2.Left And triangle41_4.Top = ctrl2.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle41_4.Top = triangle41_1.Top
											triangle41_4.Left = triangle41_1.Left
											triangle41_4.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next
					Next
				Next
			End If
			' The right-hand neighbour accepts any "g" value from 1 to 4, the same as in the first
			' placement.
			If trg3 = 1 Then
				For f = 1 To 61
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()
									If triangle41_4.Left + 30 = ctrl3.Left And triangle41_4.Top = ctrl3.Top Then
										If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											chiffrage()
											chiffre4g = chiffreg
											trh3 = 1
										Else
											triangle41_4.Top = triangle41_1.Top
											triangle41_4.Left = triangle41_1.Left
											triangle41_4.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next
					Next
				Next
			End If
			' This is the occupied-spot test for the position below the anchor.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle41_4.Top = ctrl4.Top And triangle41_4.Left = ctrl4.Left And ctrl4.Name <> "triangle41_4" Then
									triangle41_4.Enabled = True
									triangle41_4.Top = triangle41_1.Top
									triangle41_4.Left = triangle41_1.Left
									triangle41_4.Enabled = True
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
				calcul3 = New calculseul
				calcul3.Show()
				Timer2.Enabled = True
				valide.Text = "1"
				If operation = 1 Then
					calcul3.chiffre1.Text = chiffre2b
					calcul3.chiffre2.Text = chiffre1h
					calcul3.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2b > chiffre1h Then
						calcul3.chiffre1.Text = chiffre2b
						calcul3.chiffre2.Text = chiffre1h
					Else
						calcul3.chiffre1.Text = chiffre1h
						calcul3.chiffre2.Text = chiffre2b
					End If

					calcul3.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calcul3.chiffre1.Text = chiffre2b
						calcul3.chiffre2.Text = chiffre1h
					Else
						calcul3.chiffre1.Text = chiffre1h
						calcul3.chiffre2.Text = chiffre2b
					End If

					calcul3.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2b > chiffre1h Then
						calcul3.chiffre1.Text = chiffre2b
						calcul3.chiffre2.Text = chiffre1h
					Else
						calcul3.chiffre1.Text = chiffre1h
						calcul3.chiffre2.Text = chiffre2b
					End If

					calcul3.signe1.Text = ":"
				End If
				If trd3 = 1 Then
					If operation = 1 Then
						calcul3.chiffre3.Text = chiffre3d
						calcul3.chiffre4.Text = chiffre1g
						calcul3.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							calcul3.chiffre3.Text = chiffre3d
							calcul3.chiffre4.Text = chiffre1g
						Else
							calcul3.chiffre3.Text = chiffre1g
							calcul3.chiffre4.Text = chiffre3d
						End If

						calcul3.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calcul3.chiffre3.Text = chiffre3d
							calcul3.chiffre4.Text = chiffre1g
						Else
							calcul3.chiffre3.Text = chiffre1g
							calcul3.chiffre4.Text = chiffre3d
						End If

						calcul3.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							calcul3.chiffre3.Text = chiffre3d
							calcul3.chiffre4.Text = chiffre1g
						Else
							calcul3.chiffre3.Text = chiffre1g
							calcul3.chiffre4.Text = chiffre3d
						End If

						calcul3.signe2.Text = ":"
					End If

				End If
				If trh3 = 1 Then
					If operation = 1 Then
						calcul3.chiffre5.Text = chiffre4g
						calcul3.chiffre6.Text = chiffre1d
						calcul3.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4g > chiffre1d Then
							calcul3.chiffre5.Text = chiffre4g
							calcul3.chiffre6.Text = chiffre1d
						Else
							calcul3.chiffre5.Text = chiffre1d
							calcul3.chiffre6.Text = chiffre4g
						End If

						calcul3.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calcul3.chiffre5.Text = chiffre4g
							calcul3.chiffre6.Text = chiffre1d
						Else
							calcul3.chiffre5.Text = chiffre1d
							calcul3.chiffre6.Text = chiffre4g
						End If

						calcul3.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4g > chiffre1d Then
							calcul3.chiffre5.Text = chiffre4g
							calcul3.chiffre6.Text = chiffre1d
						Else
							calcul3.chiffre5.Text = chiffre1d
							calcul3.chiffre6.Text = chiffre4g
						End If

						calcul3.signe3.Text = ":"
					End If
				End If

				If trd3 = 0 Then
					calcul3.chiffre3.Text = "/"
					calcul3.chiffre4.Text = "/"
					calcul3.resultat2.Text = "/"
					calcul3.resultat2.Enabled = False
				End If
				If trh3 = 0 Then
					calcul3.chiffre5.Text = "/"
					calcul3.chiffre6.Text = "/"
					calcul3.resultat3.Text = "/"
					calcul3.resultat3.Enabled = False
				End If
				If trd3 = 0 And trh3 = 0 Then
					calcul3.total.Text = "/"
					calcul3.total.Enabled = False
				End If

				If chiffremultiple = 1 Then
					calcul3.m1.Text = nombrechiffre & " x"
					calcul3.m2.Text = nombrechiffre & " x"
					If trd3 = 1 Then
						calcul3.m3.Text = nombrechiffre & " x"
						calcul3.m4.Text = nombrechiffre & " x"
					End If
					If trh3 = 1 Then
						calcul3.m5.Text = nombrechiffre & " x"
						calcul3.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If

		End If
		' When no placement found an anchor, the piece returns to triangle41_1's position and
		' stays enabled.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle41_4.Top = triangle41_1.Top
			triangle41_4.Left = triangle41_1.Left
		End If
		' A successful placement adds exactly one to the counter per release, whichever placement
		' succeeded, and compteur shows the new total.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
	End Sub
End Class
