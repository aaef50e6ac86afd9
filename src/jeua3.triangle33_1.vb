' Handles the mouse release on the piece triangle33_1 inside Panel1: a right click swaps it for
' triangle33_2, and any other release tries to snap it against a piece already placed (disabled)
' among the even-numbered triangle controls. Three anchors are tried in turn: to the right of a
' placed piece, to its left, then above it. Each later anchor runs only if none before it snapped,
' and each snap then looks for further neighbours on the other sides. A neighbour counts only when
' the couleur value read after couleur_triangle matches its side, and the matching chiffred,
' chiffreg or chiffreh read after chiffrage becomes an operand. A colour mismatch, or an
' odd-numbered placed piece on the same spot, sends triangle33_1 back to triangle33_2's position;
' a snap opens a calculseul window with up to three operations and bumps compteurtriangle.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Public Class jeua3
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Every tr* flag and chiffre field used here is shared state outside this method, so each
	''' release starts by resetting the flags; the calculseul window reads only the values copied
	''' into its controls before this handler returns.
	''' </summary>
	Private Sub triangle33_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_1.MouseUpEvent

		' The right button hides this piece and shows triangle33_2 on top. The handler leaves here,
		' so the drop checks below do not run for triangle33_1.
		If e.button = 2 Then
			triangle33_1.Visible = False
			triangle33_2.Visible = True
			triangle33_2.BringToFront()
			Exit Sub
		End If

		' Only a left release clears _mouseDown; a release with any other button besides the right
		' one still runs all the drop checks below.
		If e.button = 1 Then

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
		' Fixed operands of this piece: chiffre1g is paired with chiffre2d or chiffre3g, chiffre1d
		' with chiffre2g or chiffre3d, and chiffre1b with chiffre2h or chiffre4h in the window
		' rows.
		chiffre1g = 9
		chiffre1d = 6
		chiffre1b = 9

		' Scans names triangle1_2 through triangle61_6 with even suffixes only, visiting every
		' control in Panel1 for each name, so a match does not stop the scan and later candidates
		' are compared with the already snapped position.
		For a = 1 To 61
			For b = 2 To 6 Step 2

				triangle = "triangle" & a & "_" & b

				For Each ctrl In Panel1.Controls


					If ctrl.Name = triangle Then

						' A candidate anchor must be placed (disabled) and sit higher than
						' socle1's top minus one piece height, so pieces resting near socle1 are
						' not used as anchors.
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
							' Mid from position 9 drops the 8-character "triangle" prefix, so
							' "triangle12_4" gives "12_4" and couleur1 becomes "coul12_4d".
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()

							' The drop snaps when triangle33_1 is within 10 pixels of the spot 30
							' pixels right of the anchor; with the anchor at Left 100, Top 200 and
							' the piece at Left 135, Top 195, the offsets are 5 and -5, so it
							' snaps to Left 130, Top 200.
							If triangle33_1.Top - ctrl.Top <= 10 And triangle33_1.Top - ctrl.Top >= -10 And triangle33_1.Left - (ctrl.Left + 30) <= 10 And triangle33_1.Left - (ctrl.Left + 30) >= -10 Then

								' couleur is never assigned in this handler; the test relies on
								' the value left after couleur_triangle runs with couleur1, and 4
								' is accepted on every side.
								If couleur = 1 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									chiffrage()
									chiffre2d = chiffred
									triangle33_1.Top = ctrl.Top
									triangle33_1.Left = ctrl.Left + 30
									' Disabling marks triangle33_1 as placed; the name test in the
									' overlap scans keeps it from matching itself.
									triangle33_1.Enabled = False
									trg1 = 1
								Else
									' A colour mismatch returns the piece to triangle33_2's
									' position and ends the handler without opening any window or
									' touching the counter.
									triangle33_1.Top = triangle33_2.Top
									triangle33_1.Left = triangle33_2.Left
									Exit Sub
								End If
							End If
						End If


					End If
				Next ctrl
			Next b
		Next a

		' After snapping, the neighbour 30 pixels further right is matched by exact coordinates,
		' with no tolerance, since triangle33_1 now sits on the grid.
		If trg1 = 1 Then


			For c = 1 To 61
				For d = 2 To 6 Step 2

					triangle2 = "triangle" & c & "_" & d

					For Each ctrl2 In Panel1.Controls


						If ctrl2.Name = triangle2 Then

							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()

								If triangle33_1.Left + 30 = ctrl2.Left And triangle33_1.Top = ctrl2.Top Then

									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										' Rejecting here also re-enables triangle33_1, because the
										' first block had already disabled it when it snapped.
										triangle33_1.Top = triangle33_2.Top
										triangle33_1.Left = triangle33_2.Left
										triangle33_1.Enabled = True

										Exit Sub

									End If

								End If

							End If
						End If
					Next ctrl2
				Next d
			Next c

		End If


		' The neighbour directly below must sit exactly 53 pixels lower at the same Left; unlike
		' the anchor scan, no socle1 height limit applies.
		If trg1 = 1 Then
			For f = 1 To 61
				For g = 2 To 6 Step 2

					triangle3 = "triangle" & f & "_" & g

					For Each ctrl3 In Panel1.Controls


						If ctrl3.Name = triangle3 Then

							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								couleur_triangle()

								If triangle33_1.Top + 53 = ctrl3.Top And triangle33_1.Left = ctrl3.Left Then

									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
										chiffrage()
										chiffre4h = chiffreh
										trh1 = 1
									Else
										triangle33_1.Top = triangle33_2.Top
										triangle33_1.Left = triangle33_2.Left
										triangle33_1.Enabled = True

										Exit Sub

									End If

								End If

							End If
						End If
					Next ctrl3
				Next g
			Next f

		End If


		' Odd-suffixed pieces (1, 3, 5) placed exactly on the same Top and Left mean the spot is
		' taken, so the piece is sent back before any window opens; this check also runs when
		' nothing snapped.
		For h = 1 To 61
			For i = 1 To 5 Step 2

				triangle4 = "triangle" & h & "_" & i

				For Each ctrl4 In Panel1.Controls


					If ctrl4.Name = triangle4 Then

						If ctrl4.Enabled = False Then

							If triangle33_1.Top = ctrl4.Top And triangle33_1.Left = ctrl4.Left And ctrl4.Name <> "triangle33_1" Then
								triangle33_1.Enabled = True
								triangle33_1.Top = triangle33_2.Top
								triangle33_1.Left = triangle33_2.Left
								triangle33_1.Enabled = True
								Exit Sub
							End If


						End If
					End If
				Next ctrl4
			Next i
		Next h


		If trg1 = 1 Then
			' A new calculseul window is created per successful drop and shown before its fields
			' are filled.
			Dim fenetre73 As New calculseul

			'&nbsp;ouverture de la nouvelle page



			fenetre73.Show()

			' operation picks the row format: 1 addition, 2 subtraction, 3 multiplication, 4
			' division; any other value leaves the first row's operands and sign unset.
			If operation = 1 Then
				fenetre73.chiffre1.Text = chiffre2d
				fenetre73.chiffre2.Text = chiffre1g
				fenetre73.signe1.Text = "+"
			ElseIf operation = 2 Then
				' For subtraction the larger value goes first, so with chiffre2d 4 and chiffre1g 9
				' the row reads 9 - 4; equal values take the Else branch, which gives the same
				' text.
				If chiffre2d > chiffre1g Then
					fenetre73.chiffre1.Text = chiffre2d
					fenetre73.chiffre2.Text = chiffre1g
				Else
					fenetre73.chiffre1.Text = chiffre1g
					fenetre73.chiffre2.Text = chiffre2d
				End If
				fenetre73.signe1.Text = "-"

			ElseIf operation = 3 Then
				Randomize()
				' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
				' or 2, choosing at random which operand is shown first.
				mul = Int((2 * Rnd()) + 1)

				If mul = 1 Then
					fenetre73.chiffre1.Text = chiffre2d
					fenetre73.chiffre2.Text = chiffre1g
				Else
					fenetre73.chiffre1.Text = chiffre1g
					fenetre73.chiffre2.Text = chiffre2d
				End If
				fenetre73.signe1.Text = "x"


			ElseIf operation = 4 Then
				' Division orders operands like subtraction, with the larger value first.
				If chiffre2d > chiffre1g Then
					fenetre73.chiffre1.Text = chiffre2d
					fenetre73.chiffre2.Text = chiffre1g
				Else
					fenetre73.chiffre1.Text = chiffre1g
					fenetre73.chiffre2.Text = chiffre2d
				End If
				fenetre73.signe1.Text = ":"


			End If

			' The second row is filled only when the neighbour beside the snapped piece was found.
			If trd1 = 1 Then

				If operation = 1 Then

					fenetre73.chiffre3.Text = chiffre3g
					fenetre73.chiffre4.Text = chiffre1d
					fenetre73.signe2.Text = "+"
				ElseIf operation = 2 Then
					If chiffre3g > chiffre1d Then
						fenetre73.chiffre3.Text = chiffre3g
						fenetre73.chiffre4.Text = chiffre1d
					Else
						fenetre73.chiffre3.Text = chiffre1d
						fenetre73.chiffre4.Text = chiffre3g
					End If

					fenetre73.signe2.Text = "-"

				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)

					If mul = 1 Then
						fenetre73.chiffre3.Text = chiffre3g
						fenetre73.chiffre4.Text = chiffre1d
					Else
						fenetre73.chiffre3.Text = chiffre1d
						fenetre73.chiffre4.Text = chiffre3g
					End If
					fenetre73.signe2.Text = "x"
				ElseIf operation = 4 Then
					If chiffre3g > chiffre1d Then
						fenetre73.chiffre3.Text = chiffre3g
						fenetre73.chiffre4.Text = chiffre1d
					Else
						fenetre73.chiffre3.Text = chiffre1d
						fenetre73.chiffre4.Text = chiffre3g
					End If
					fenetre73.signe2.Text = ":"

				End If

			End If


			' The third row is filled only when the piece below was found, always pairing
			' chiffre4h with chiffre1b.
			If trh1 = 1 Then

				If operation = 1 Then
					fenetre73.chiffre5.Text = chiffre4h
					fenetre73.chiffre6.Text = chiffre1b
					fenetre73.signe3.Text = "+"
				ElseIf operation = 2 Then
					If chiffre4h > chiffre1b Then
						fenetre73.chiffre5.Text = chiffre4h
						fenetre73.chiffre6.Text = chiffre1b
					Else
						fenetre73.chiffre5.Text = chiffre1b
						fenetre73.chiffre6.Text = chiffre4h
					End If
					fenetre73.signe3.Text = "-"

				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)

					If mul = 1 Then
						fenetre73.chiffre5.Text = chiffre4h
						fenetre73.chiffre6.Text = chiffre1b
					Else
						fenetre73.chiffre5.Text = chiffre1b
						fenetre73.chiffre6.Text = chiffre4h
					End If

					fenetre73.signe3.Text = "x"

				ElseIf operation = 4 Then
					If chiffre4h > chiffre1b Then
						fenetre73.chiffre5.Text = chiffre4h
						fenetre73.chiffre6.Text = chiffre1b
					Else
						fenetre73.chiffre5.Text = chiffre1b
						fenetre73.chiffre6.Text = chiffre4h
					End If

					fenetre73.signe3.Text = ":"

				End If

			End If


			' Missing rows show "/" and have their result box disabled, so only rows backed by a
			' real neighbour can be answered.
			If trd1 = 0 Then
				fenetre73.chiffre3.Text = "/"
				fenetre73.chiffre4.Text = "/"
				fenetre73.resultat2.Text = "/"
				fenetre73.resultat2.Enabled = False
			End If


			If trh1 = 0 Then
				fenetre73.chiffre5.Text = "/"
				fenetre73.chiffre6.Text = "/"
				fenetre73.resultat3.Text = "/"
				fenetre73.resultat3.Enabled = False
			End If
			' The total box is disabled only when the snap found no extra neighbour, leaving a
			' single operation.
			If trd1 = 0 And trh1 = 0 Then
				fenetre73.total.Text = "/"
				fenetre73.total.Enabled = False
			End If

			' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
			' its m labels; rows left as "/" get none.
			If chiffremultiple = 1 Then
				fenetre73.m1.Text = nombrechiffre & " x"
				fenetre73.m2.Text = nombrechiffre & " x"
				If trd1 = 1 Then
					fenetre73.m3.Text = nombrechiffre & " x"
					fenetre73.m4.Text = nombrechiffre & " x"
				End If
				If trh1 = 1 Then
					fenetre73.m5.Text = nombrechiffre & " x"
					fenetre73.m6.Text = nombrechiffre & " x"
				End If
			End If
		End If


		' Second anchor, tried only if the right-side snap did not happen: triangle33_1 is placed
		' 30 pixels left of a placed piece, using that piece's "g" colour and value.
		If trg1 = 0 Then
			For a = 1 To 61
				For b = 2 To 6 Step 2

					triangle = "triangle" & a & "_" & b

					For Each ctrl In Panel1.Controls


						If ctrl.Name = triangle Then

							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()

								' With the anchor at Left 200 and the piece dropped at Left 165,
								' the offset to 170 is -5, inside the 10-pixel window, so the
								' piece snaps to Left 170.
								If triangle33_1.Top - ctrl.Top <= 10 And triangle33_1.Top - ctrl.Top >= -10 And triangle33_1.Left - (ctrl.Left - 30) <= 10 And triangle33_1.Left - (ctrl.Left - 30) >= -10 Then

									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										chiffre2g = chiffreg
										triangle33_1.Top = ctrl.Top
										triangle33_1.Left = ctrl.Left - 30
										triangle33_1.Enabled = False
										trg2 = 1
										' gauche is set only on this path; this handler does not
										' read it.
										gauche = 1
									Else
										triangle33_1.Top = triangle33_2.Top
										triangle33_1.Left = triangle33_2.Left
										Exit Sub
									End If
								End If
							End If


						End If
					Next ctrl
				Next b
			Next a

			' Here the side neighbour is sought 30 pixels further left and must pass the "d"
			' colour test (1 or 4).
			If trg2 = 1 Then


				For c = 1 To 61
					For d = 2 To 6 Step 2

						triangle2 = "triangle" & c & "_" & d

						For Each ctrl2 In Panel1.Controls


							If ctrl2.Name = triangle2 Then

								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()

									If triangle33_1.Left - 30 = ctrl2.Left And triangle33_1.Top = ctrl2.Top Then

										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle33_1.Top = triangle33_2.Top
											triangle33_1.Left = triangle33_2.Left
											triangle33_1.Enabled = True

											Exit Sub

										End If

									End If

								End If
							End If
						Next ctrl2
					Next d
				Next c

			End If


			' The piece below is checked the same way as after the first anchor and fills
			' chiffre4h and trh2.
			If trg2 = 1 Then
				For f = 1 To 61
					For g = 2 To 6 Step 2

						triangle3 = "triangle" & f & "_" & g

						For Each ctrl3 In Panel1.Controls


							If ctrl3.Name = triangle3 Then

								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
									couleur_triangle()

									If triangle33_1.Top + 53 = ctrl3.Top And triangle33_1.Left = ctrl3.Left Then

										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
											chiffrage()
											chiffre4h = chiffreh
											trh2 = 1
										Else
											triangle33_1.Top = triangle33_2.Top
											triangle33_1.Left = triangle33_2.Left
											triangle33_1.Enabled = True

											Exit Sub

										End If

									End If

								End If
							End If
						Next ctrl3
					Next g
				Next f

			End If


			' Same overlap check as after the first anchor, now against the left-side snap
			' position.
			For h = 1 To 61
				For i = 1 To 5 Step 2

					triangle4 = "triangle" & h & "_" & i

					For Each ctrl4 In Panel1.Controls


						If ctrl4.Name = triangle4 Then

							If ctrl4.Enabled = False Then

								If triangle33_1.Top = ctrl4.Top And triangle33_1.Left = ctrl4.Left And ctrl4.Name <> "triangle33_1" Then
									triangle33_1.Enabled = True
									triangle33_1.Top = triangle33_2.Top
									triangle33_1.Left = triangle33_2.Left
									triangle33_1.Enabled = True
									Exit Sub
								End If


							End If
						End If
					Next ctrl4
				Next i
			Next h

			' Row one pairs chiffre2g with this piece's fixed chiffre1d, and row two pairs
			' chiffre3d with chiffre1g, mirroring the first anchor's layout.
			If trg2 = 1 Then
				Dim fenetre73 As New calculseul

				'&nbsp;ouverture de la nouvelle page

				'chargement


				fenetre73.Show()

				If operation = 1 Then
					fenetre73.chiffre1.Text = chiffre2g
					fenetre73.chiffre2.Text = chiffre1d
					fenetre73.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2g > chiffre1d Then
						fenetre73.chiffre1.Text = chiffre2g
						fenetre73.chiffre2.Text = chiffre1d
					Else
						fenetre73.chiffre1.Text = chiffre1d
						fenetre73.chiffre2.Text = chiffre2g
					End If
					fenetre73.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)

					If mul = 1 Then
						fenetre73.chiffre1.Text = chiffre2g
						fenetre73.chiffre2.Text = chiffre1d
					Else
						fenetre73.chiffre1.Text = chiffre1d
						fenetre73.chiffre2.Text = chiffre2g
					End If
					fenetre73.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2g > chiffre1d Then
						fenetre73.chiffre1.Text = chiffre2g
						fenetre73.chiffre2.Text = chiffre1d
					Else
						fenetre73.chiffre1.Text = chiffre1d
						fenetre73.chiffre2.Text = chiffre2g
					End If
					fenetre73.signe1.Text = ":"
				End If

				If trd2 = 1 Then

					If operation = 1 Then

						fenetre73.chiffre3.Text = chiffre3d
						fenetre73.chiffre4.Text = chiffre1g
						fenetre73.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							fenetre73.chiffre3.Text = chiffre3d
							fenetre73.chiffre4.Text = chiffre1g
						Else
							fenetre73.chiffre3.Text = chiffre1g
							fenetre73.chiffre4.Text = chiffre3d
						End If

						fenetre73.signe2.Text = "-"

					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)

						If mul = 1 Then
							fenetre73.chiffre3.Text = chiffre3d
							fenetre73.chiffre4.Text = chiffre1g
						Else
							fenetre73.chiffre3.Text = chiffre1g
							fenetre73.chiffre4.Text = chiffre3d
						End If
						fenetre73.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							fenetre73.chiffre3.Text = chiffre3d
							fenetre73.chiffre4.Text = chiffre1g
						Else
							fenetre73.chiffre3.Text = chiffre1g
							fenetre73.chiffre4.Text = chiffre3d

						End If
						fenetre73.signe2.Text = ":"

					End If

				End If

				If trh2 = 1 Then

					If operation = 1 Then

						fenetre73.chiffre5.Text = chiffre4h
						fenetre73.chiffre6.Text = chiffre1b
						fenetre73.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4h > chiffre1b Then
							fenetre73.chiffre5.Text = chiffre4h
							fenetre73.chiffre6.Text = chiffre1b
						Else
							fenetre73.chiffre5.Text = chiffre1b
							fenetre73.chiffre6.Text = chiffre4h
						End If
						fenetre73.signe3.Text = "-"

					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)

						If mul = 1 Then
							fenetre73.chiffre5.Text = chiffre4h
							fenetre73.chiffre6.Text = chiffre1b
						Else
							fenetre73.chiffre5.Text = chiffre1b
							fenetre73.chiffre6.Text = chiffre4h
						End If

						fenetre73.signe3.Text = "x"

					ElseIf operation = 4 Then
						If chiffre4h > chiffre1b Then
							fenetre73.chiffre5.Text = chiffre4h
							fenetre73.chiffre6.Text = chiffre1b
						Else
							fenetre73.chiffre5.Text = chiffre1b
							fenetre73.chiffre6.Text = chiffre4h
						End If

						fenetre73.signe3.Text = ":"

					End If

				End If


				If trd2 = 0 Then
					fenetre73.chiffre3.Text = "/"
					fenetre73.chiffre4.Text = "/"
					fenetre73.resultat2.Text = "/"
					fenetre73.resultat2.Enabled = False
				End If

				If trh2 = 0 Then
					fenetre73.chiffre5.Text = "/"
					fenetre73.chiffre6.Text = "/"
					fenetre73.resultat3.Text = "/"
					fenetre73.resultat3.Enabled = False
				End If
				If trd2 = 0 And trh2 = 0 Then
					fenetre73.total.Text = "/"
					fenetre73.total.Enabled = False
				End If

				If chiffremultiple = 1 Then
					fenetre73.m1.Text = nombrechiffre & " x"
					fenetre73.m2.Text = nombrechiffre & " x"

					If trd2 = 1 Then
						fenetre73.m3.Text = nombrechiffre & " x"
						fenetre73.m4.Text = nombrechiffre & " x"
					End If

					If trh2 = 1 Then
						fenetre73.m5.Text = nombrechiffre & " x"
						fenetre73.m6.Text = nombrechiffre & " x"
					End If

				End If
			End If
		End If
		' Third anchor, tried only when neither side snap happened: triangle33_1 is placed 53
		' pixels above a placed piece, using that piece's "h" colour and value.
		If trg1 = 0 And trg2 = 0 Then
			For a = 1 To 61
				For b = 2 To 6 Step 2

					triangle = "triangle" & a & "_" & b

					For Each ctrl In Panel1.Controls


						If ctrl.Name = triangle Then

							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
								couleur_triangle()

								' With the anchor at Top 300 and the piece dropped at Top 250, 250
								' - 300 + 53 gives 3, inside the window, so the piece snaps to Top
								' 247 at the anchor's Left.
								If triangle33_1.Top - ctrl.Top + 53 <= 10 And triangle33_1.Top - ctrl.Top + 53 >= -10 And triangle33_1.Left - ctrl.Left <= 10 And triangle33_1.Left - ctrl.Left >= -10 Then

									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "h"
										chiffrage()
										chiffre2h = chiffreh
										triangle33_1.Top = ctrl.Top - 53
										triangle33_1.Left = ctrl.Left
										triangle33_1.Enabled = False
										trg3 = 1

									Else
										triangle33_1.Top = triangle33_2.Top
										triangle33_1.Left = triangle33_2.Left
										Exit Sub
									End If
								End If
							End If


						End If
					Next ctrl
				Next b
			Next a

			' After the vertical snap, the neighbour 30 pixels to the left is matched exactly and
			' must pass the "d" colour test.
			If trg3 = 1 Then


				For c = 1 To 61
					For d = 2 To 6 Step 2

						triangle2 = "triangle" & c & "_" & d

						For Each ctrl2 In Panel1.Controls


							If ctrl2.Name = triangle2 Then

								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()

									If triangle33_1.Left - 30 = ctrl2.Left And triangle33_1.Top = ctrl2.Top Then

										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle33_1.Top = triangle33_2.Top
											triangle33_1.Left = triangle33_2.Left
											triangle33_1.Enabled = True

											Exit Sub

										End If

									End If
								End If

							End If
						Next ctrl2
					Next d
				Next c

			End If


			' The neighbour 30 pixels to the right is matched exactly against the "g" colour test
			' (3 or 4) and also sets trd3.
			If trg3 = 1 Then
				For f = 1 To 61
					For g = 2 To 6 Step 2

						triangle3 = "triangle" & f & "_" & g

						For Each ctrl3 In Panel1.Controls


							If ctrl3.Name = triangle3 Then

								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()

									If triangle33_1.Left + 30 = ctrl3.Left And triangle33_1.Top = ctrl3.Top Then

										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
											chiffrage()
											chiffre3g = chiffreg
											trd3 = 1
										Else
											triangle33_1.Top = triangle33_2.Top
											triangle33_1.Left = triangle33_2.Left
											triangle33_1.Enabled = True

											Exit Sub

										End If

									End If
								End If

							End If
						Next ctrl3
					Next g
				Next f

			End If

			' Same overlap check as the other anchors, applied at the position above the anchor.
			For h = 1 To 61
				For i = 1 To 5 Step 2

					triangle4 = "triangle" & h & "_" & i

					For Each ctrl4 In Panel1.Controls


						If ctrl4.Name = triangle4 Then

							If ctrl4.Enabled = False Then

								If triangle33_1.Top = ctrl4.Top And triangle33_1.Left = ctrl4.Left And ctrl4.Name <> "triangle33_1" Then
									triangle33_1.Enabled = True
									triangle33_1.Top = triangle33_2.Top
									triangle33_1.Left = triangle33_2.Left
									triangle33_1.Enabled = True
									Exit Sub
								End If


							End If
						End If
					Next ctrl4
				Next i
			Next h

			' Row one pairs chiffre2h with chiffre1b, and row two uses chiffre3d with chiffre1g
			' when trd3 is set.
			If trg3 = 1 Then
				Dim fenetre73 As New calculseul

				'&nbsp;ouverture de la nouvelle page

				'chargement


				fenetre73.Show()

				If operation = 1 Then
					fenetre73.chiffre1.Text = chiffre2h
					fenetre73.chiffre2.Text = chiffre1b
					fenetre73.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2h > chiffre1b Then
						fenetre73.chiffre1.Text = chiffre2h
						fenetre73.chiffre2.Text = chiffre1b
					Else
						fenetre73.chiffre1.Text = chiffre1b
						fenetre73.chiffre2.Text = chiffre2h
					End If
					fenetre73.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)

					If mul = 1 Then
						fenetre73.chiffre1.Text = chiffre2h
						fenetre73.chiffre2.Text = chiffre1b
					Else
						fenetre73.chiffre1.Text = chiffre1b
						fenetre73.chiffre2.Text = chiffre2h
					End If
					fenetre73.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2h > chiffre1b Then
						fenetre73.chiffre1.Text = chiffre2h
						fenetre73.chiffre2.Text = chiffre1b
					Else
						fenetre73.chiffre1.Text = chiffre1b
						fenetre73.chiffre2.Text = chiffre2h
					End If
					fenetre73.signe1.Text = ":"
				End If

				If trd3 = 1 Then

					If operation = 1 Then

						fenetre73.chiffre3.Text = chiffre3d
						fenetre73.chiffre4.Text = chiffre1g
						fenetre73.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							fenetre73.chiffre3.Text = chiffre3d
							fenetre73.chiffre4.Text = chiffre1g
						Else
							fenetre73.chiffre3.Text = chiffre1g
							fenetre73.chiffre4.Text = chiffre3d
						End If

						fenetre73.signe2.Text = "-"

					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)

						If mul = 1 Then
							fenetre73.chiffre3.Text = chiffre3d
							fenetre73.chiffre4.Text = chiffre1g
						Else
							fenetre73.chiffre3.Text = chiffre1g
							fenetre73.chiffre4.Text = chiffre3d
						End If
						fenetre73.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							fenetre73.chiffre3.Text = chiffre3d
							fenetre73.chiffre4.Text = chiffre1g
						Else
							fenetre73.chiffre3.Text = chiffre1g
							fenetre73.chiffre4.Text = chiffre3d

						End If
						fenetre73.signe2.Text = ":"

					End If

				End If

				If trh3 = 1 Then

					If operation = 1 Then

						fenetre73.chiffre5.Text = chiffre4h
						fenetre73.chiffre6.Text = chiffre1b
						fenetre73.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4h > chiffre1b Then
							fenetre73.chiffre5.Text = chiffre4h
							fenetre73.chiffre6.Text = chiffre1b
						Else
							fenetre73.chiffre5.Text = chiffre1b
							fenetre73.chiffre6.Text = chiffre4h
						End If
						fenetre73.signe3.Text = "-"

					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)

						If mul = 1 Then
							fenetre73.chiffre5.Text = chiffre4h
							fenetre73.chiffre6.Text = chiffre1b
						Else
							fenetre73.chiffre5.Text = chiffre1b
							fenetre73.chiffre6.Text = chiffre4h
						End If
						fenetre73.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4h > chiffre1b Then
							fenetre73.chiffre5.Text = chiffre4h
							fenetre73.chiffre6.Text = chiffre1b
						Else
							fenetre73.chiffre5.Text = chiffre1b
							fenetre73.chiffre6.Text = chiffre4h

						End If
						fenetre73.signe3.Text = ":"

					End If

				End If


				If trd3 = 0 Then
					fenetre73.chiffre3.Text = "/"
					fenetre73.chiffre4.Text = "/"
					fenetre73.resultat2.Text = "/"
					fenetre73.resultat2.Enabled = False
				End If

				If trh3 = 0 Then
					fenetre73.chiffre5.Text = "/"
					fenetre73.chiffre6.Text = "/"
					fenetre73.resultat3.Text = "/"
					fenetre73.resultat3.Enabled = False
				End If
				If trd3 = 0 And trh3 = 0 Then
					fenetre73.total.Text = "/"
					fenetre73.total.Enabled = False
				End If

				If chiffremultiple = 1 Then
					fenetre73.m1.Text = nombrechiffre & " x"
					fenetre73.m2.Text = nombrechiffre & " x"

					If trd3 = 1 Then
						fenetre73.m3.Text = nombrechiffre & " x"
						fenetre73.m4.Text = nombrechiffre & " x"
					End If

					If trh3 = 1 Then
						fenetre73.m5.Text = nombrechiffre & " x"
						fenetre73.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If

		' The counter rises by one per drop that snapped on any anchor; rejected drops have
		' already left through Exit Sub.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If

		' A release that found no anchor sends triangle33_1 back to triangle33_2's position; its
		' Enabled state is left as it was.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

			triangle33_1.Top = triangle33_2.Top
			triangle33_1.Left = triangle33_2.Left
		End If

	End Sub

End Class
