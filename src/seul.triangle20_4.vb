' Handles the release of the mouse over the triangle piece triangle20_4 on Panel1: a right click
' swaps it for triangle20_5, and any other release tries to snap it against a triangle already
' placed there. Three placements are tried in turn, each only when the one before it did not snap:
' to the right of a placed piece, to its left, then below it, each with a tolerance of 10 pixels
' around the drop point. After a snap, the piece's other two sides are checked against neighbours
' at exact offsets. The couleur value read after couleur_triangle must suit the touching side, and
' the digits read back after chiffrage are paired with this piece's own side digits on a new
' calculseul form. A colour mismatch, or an overlap with a placed piece whose name ends in 2, 4 or
' 6, sends the piece back to triangle20_1's position and ends the handler, while an accepted drop
' raises the count shown in compteur.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Public Class seul
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Every exit after the right-click branch runs through the fin label at the end, so each GoTo
	''' fin works as an early return that also skips the placement counter.
	''' </summary>
	Private Sub triangle20_4_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_4.MouseUpEvent

		' A right click swaps triangle20_4 for triangle20_5. The drop checks below do not run for
		' triangle20_4 afterwards.
		If eventArgs.button = 2 Then

			triangle20_4.Visible = False
			triangle20_5.Visible = True

			'passer au premier plan l'affichage de la feuille 2
			triangle20_5.BringToFront()
			' Leaving here means a right click neither clears _mouseDown nor resets the placement
			' flags below.
			Exit Sub
		End If

		If eventArgs.button = 1 Then
			' _mouseDown is cleared only on a left release; any other button that is not a right
			' click reaches the snap checks with _mouseDown unchanged.
			_mouseDown = False
		End If

		' The nine flags are class fields. For each attempt (1 right of an anchor, 2 left of it, 3
		' below it) they record whether the anchor side (trg), the second side (trd) and the third
		' side (trh) matched. They must be zeroed on every drop, or the previous drop's results
		' would carry over.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0


		'initialisation des chiffres de la table virtuelle
		chiffre1g = 7
		' Together with chiffre1g, these are the fixed digits of this piece's g, d and h sides;
		' each one is paired with the digit of the neighbour touching that side when the form is
		' filled.
		chiffre1d = 1
		chiffre1h = 7



		'regarder si un triangle est à l'emplacement de la table virtuelle à apprendre

		'recherche de tous les triangles gauches de 1 à 61
		For a = 1 To 61
			' Only names ending in 1, 3 or 5 are tried as anchors and neighbours; the suffixes 2,
			' 4 and 6 are used only by the overlap checks further down.
			For b = 1 To 5 Step 2

				triangle = "triangle" & a & "_" & b

				' Each built name is compared with every control on Panel1, so a name that has no
				' control simply matches nothing.
				For Each ctrl In Me.Panel1.Controls

					If ctrl.Name = triangle Then


						' A disabled control counts as an already placed piece. The drop must also
						' be higher than socle1's top minus triangle1_1's height; drops lower than
						' that never snap in this pass.
						If ctrl.Enabled = False And triangle20_4.Top < socle1.Top - triangle1_1.Height Then


							' Mid from position 9 drops the eight letters of "triangle", so
							' "triangle20_3" gives "coul20_3d". The d suffix asks for the anchor's
							' d side, which is the side this piece touches when it sits to the
							' anchor's right.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

							' couleur1 is set before the call and couleur is read after it; only 3
							' or 4 are accepted for the anchor's d side.
							couleur_triangle()

							' This tests the slot 30 pixels right of the anchor. With the anchor
							' at Top 100, Left 200 and a drop at Top 106, Left 224, the
							' differences are 6 and 224 - 230 = -6, both within 10, so the piece
							' snaps to Top 100, Left 230.
							If triangle20_4.Top - ctrl.Top <= 10 And triangle20_4.Top - ctrl.Top >= -10 And triangle20_4.Left - (ctrl.Left + 30) <= 10 And triangle20_4.Left - (ctrl.Left + 30) >= -10 Then

								' A position match with the wrong colour is final: the piece goes
								' back to triangle20_1's spot and GoTo fin skips both other
								' attempts and the counter.
								If couleur = 3 Or couleur = 4 Then


									chiffre = "coul" & Mid(triangle, 9, 12) & "d"

									' chiffrage is called with chiffre holding the same key, and
									' its result for the d side is read from chiffred straight
									' after.
									Call chiffrage()

									chiffre2d = chiffred


									triangle20_4.Top = ctrl.Top
									triangle20_4.Left = ctrl.Left + 30
									' Disabling the piece marks it as placed, which is exactly
									' what the anchor and neighbour scans test, so later drops can
									' snap against it.
									triangle20_4.Enabled = False

									' The scan does not stop after a snap; any remaining anchors
									' are compared with the new, snapped position.
									trg1 = 1




								Else

									triangle20_4.Top = triangle20_1.Top
									triangle20_4.Left = triangle20_1.Left

									GoTo fin

								End If
							End If
						End If
					End If
				Next ctrl

			Next b

		Next a

		'******************************************************************************************

		If trg1 = 1 Then

			'recherche de tous les triangles droits de 1 à 61
			For c = 1 To 61
				' The second side needs no tolerance: a placed piece must sit exactly 30 pixels
				' further right at the same Top. Its g side touches this piece's d side, so the
				' key ends in g and couleur 2 or 4 is accepted.
				For d = 1 To 5 Step 2

					triangle2 = "triangle" & c & "_" & d

					For Each ctrl2 In Me.Panel1.Controls

						If ctrl2.Name = triangle2 Then


							If ctrl2.Enabled = False Then

								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

								couleur_triangle()


								If triangle20_4.Left + 30 = ctrl2.Left And triangle20_4.Top = ctrl2.Top Then

									If couleur = 2 Or couleur = 4 Then


										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

										Call chiffrage()

										chiffre3g = chiffreg

										trd1 = 1

									Else

										' Enabled is restored here because the snap above already
										' disabled the piece; without it the piece would stay
										' marked as placed while sitting at triangle20_1's
										' position.
										triangle20_4.Top = triangle20_1.Top
										triangle20_4.Left = triangle20_1.Left
										triangle20_4.Enabled = True

										GoTo fin

									End If
								End If
							End If
						End If
					Next ctrl2

				Next d

			Next c

		End If

		'******************************************************************************************

		If trg1 = 1 Then

			'recherche de tous les triangles hauts de 1 à 61
			For f = 1 To 61
				' The third side looks for a placed piece exactly 53 pixels higher at the same
				' Left; its b side must give couleur 1 or 4, and its digit goes into chiffre4b.
				For g = 1 To 5 Step 2

					triangle3 = "triangle" & f & "_" & g

					For Each ctrl3 In Me.Panel1.Controls

						If ctrl3.Name = triangle3 Then

							If ctrl3.Enabled = False Then

								couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

								couleur_triangle()


								' With the piece snapped to Top 153, Left 230, only a placed piece
								' at Top 100, Left 230 passes this test.
								If triangle20_4.Top - 53 = ctrl3.Top And triangle20_4.Left = ctrl3.Left Then

									If couleur = 1 Or couleur = 4 Then


										chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

										Call chiffrage()

										chiffre4b = chiffreb

										trh1 = 1

									Else

										triangle20_4.Top = triangle20_1.Top
										triangle20_4.Left = triangle20_1.Left
										triangle20_4.Enabled = True

										GoTo fin


									End If
								End If
							End If
						End If
					Next ctrl3

				Next g

			Next f

		End If


		'affichage des chiffres sur la feuille 2

		'Appel au triangle gauche
		For h = 1 To 61
			' Overlap check: a disabled piece whose name ends in 2, 4 or 6 at exactly this
			' position means the slot is taken. The piece is then returned to triangle20_1's spot
			' and re-enabled, and the handler ends with no form and no count. This check runs
			' whether or not the first attempt snapped.
			For i = 2 To 6 Step 2

				triangle4 = "triangle" & h & "_" & i

				For Each ctrl4 In Me.Panel1.Controls

					If ctrl4.Name = triangle4 Then

						If ctrl4.Enabled = False Then


							' The name test keeps the piece from matching itself, since its own
							' suffix 4 is among the even suffixes scanned.
							If triangle20_4.Top = ctrl4.Top And triangle20_4.Left = ctrl4.Left And ctrl4.Name <> "triangle20_4" Then


								triangle20_4.Enabled = True
								triangle20_4.Top = triangle20_1.Top
								triangle20_4.Left = triangle20_1.Left
								triangle20_4.Enabled = True

								GoTo fin


							End If
						End If

					End If
				Next ctrl4

			Next i

		Next h


		'affichage des chiffres sur la table rouge feuille 2

		If trg1 = 1 Then

			' Each accepted drop opens a new calculseul form. One line is filled for each matched
			' side, and each line pairs a neighbour's digit with this piece's digit for that side.
			Dim calculseul1 As New calculseul

			calculseul1.Show()
			' Timer2 is started and valide is set to "1" every time a calculation form opens, in
			' all three attempts alike.
			Timer2.Enabled = True

			valide.Text = "1"

			' operation selects the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. For 2 and
			' 4 the larger digit goes first, so chiffre2d 3 against chiffre1g 7 shows 7 - 3.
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

				Randomize()
				' Rnd returns at least 0 and less than 1, so 2 * Rnd() + 1 lies from 1 up to but
				' not including 3, and Int yields 1 or 2 about evenly. Rnd 0.7 gives 2.4, so mul
				' is 2 and this piece's digit goes first.
				mul = VB.Int(2 * Rnd() + 1)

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

			' The second and third lines follow the same sign and ordering rules, pairing
			' chiffre3g with chiffre1d and chiffre4b with chiffre1h.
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
					mul = VB.Int(2 * Rnd() + 1)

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

			If trh1 = 1 Then

				If operation = 1 Then
					calculseul1.chiffre5.Text = chiffre4b
					calculseul1.chiffre6.Text = chiffre1h
					calculseul1.signe3.Text = "+"

				ElseIf operation = 2 Then

					If chiffre4b > chiffre1h Then
						calculseul1.chiffre5.Text = chiffre4b
						calculseul1.chiffre6.Text = chiffre1h
					Else

						calculseul1.chiffre5.Text = chiffre1h
						calculseul1.chiffre6.Text = chiffre4b

					End If
					calculseul1.signe3.Text = "-"

				ElseIf operation = 3 Then

					Randomize()
					mul = VB.Int(2 * Rnd() + 1)

					If mul = 1 Then
						calculseul1.chiffre5.Text = chiffre4b
						calculseul1.chiffre6.Text = chiffre1h
					Else
						calculseul1.chiffre5.Text = chiffre1h
						calculseul1.chiffre6.Text = chiffre4b

					End If

					calculseul1.signe3.Text = "x"

				ElseIf operation = 4 Then

					If chiffre4b > chiffre1h Then

						calculseul1.chiffre5.Text = chiffre4b
						calculseul1.chiffre6.Text = chiffre1h
					Else

						calculseul1.chiffre5.Text = chiffre1h
						calculseul1.chiffre6.Text = chiffre4b

					End If

					calculseul1.signe3.Text = ":"
				End If

			End If

			' A side with no matching neighbour shows "/" in its operands and its result, and its
			' result box is disabled.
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

			' total is disabled only when both extra sides are missing; with one extra line it
			' stays enabled.
			If trd1 = 0 And trh1 = 0 Then

				calculseul1.total.Text = "/"
				calculseul1.total.Enabled = False
			End If

			' When chiffremultiple is 1, each filled line gets nombrechiffre followed by " x" in
			' its m labels, so nombrechiffre 10 shows "10 x". Lines for missing sides keep their
			' labels unchanged.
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

		'Appel au triangle droit
		If trg1 = 0 Then

			'recherche de tous les triangles gauches de 1 à 61
			For a = 1 To 61
				For b = 1 To 5 Step 2

					triangle = "triangle" & a & "_" & b

					For Each ctrl In Me.Panel1.Controls

						If ctrl.Name = triangle Then

							If ctrl.Enabled = False And triangle20_4.Top < socle1.Top - triangle1_1.Height Then

								' This mirrors the first attempt: the piece sits 30 pixels left of
								' the anchor, so the anchor's g side is looked up and couleur 2 or
								' 4 passes. The same socle1 height rule applies.
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

								couleur_triangle()

								' With the anchor at Top 100, Left 200 and a drop at Top 95, Left
								' 176, the tests give 95 - 100 = -5 and 176 - 170 = 6, so the
								' piece snaps to Top 100, Left 170.
								If triangle20_4.Top - ctrl.Top <= 10 And triangle20_4.Top - ctrl.Top >= -10 And triangle20_4.Left - (ctrl.Left - 30) <= 10 And triangle20_4.Left - (ctrl.Left - 30) >= -10 Then

									If couleur = 2 Or couleur = 4 Then

										chiffre = "coul" & Mid(triangle, 9, 12) & "g"

										Call chiffrage()

										chiffre2g = chiffreg

										triangle20_4.Top = ctrl.Top
										triangle20_4.Left = ctrl.Left - 30
										triangle20_4.Enabled = False

										trg2 = 1
										gauche = 1

									Else

										triangle20_4.Top = triangle20_1.Top
										triangle20_4.Left = triangle20_1.Left

										' As in the first attempt, a wrong colour at a matching
										' spot ends the whole handler, so the placement below an
										' anchor is never tried.
										GoTo fin

									End If
								End If
							End If
						End If

					Next ctrl

				Next b

			Next a

			'************************************************

			If trg2 = 1 Then

				'recherche de tous les triangles droits de 1 à 61
				For c = 1 To 61
					' The second side now lies exactly 30 pixels to the left; its d side must give
					' couleur 3 or 4, and its digit goes into chiffre3d.
					For d = 1 To 5 Step 2

						triangle2 = "triangle" & c & "_" & d

						For Each ctrl2 In Me.Panel1.Controls

							If ctrl2.Name = triangle2 Then

								If ctrl2.Enabled = False Then

									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

									couleur_triangle()

									If triangle20_4.Left - 30 = ctrl2.Left And triangle20_4.Top = ctrl2.Top Then

										If couleur = 3 Or couleur = 4 Then

											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

											Call chiffrage()

											chiffre3d = chiffred

											trd2 = 1

										Else

											triangle20_4.Top = triangle20_1.Top
											triangle20_4.Left = triangle20_1.Left
											triangle20_4.Enabled = True

											GoTo fin

										End If
									End If
								End If
							End If

						Next ctrl2

					Next d

				Next c

			End If

			'*********************************************************************************************

			If trg2 = 1 Then

				'recherche de tous les triangles hauts de 1 à 61
				For f = 1 To 61
					' The third side is checked as in the first attempt, 53 pixels above at the
					' same Left, and reuses the chiffre4b field.
					For g = 1 To 5 Step 2

						triangle3 = "triangle" & f & "_" & g

						For Each ctrl3 In Me.Panel1.Controls

							If ctrl3.Name = triangle3 Then

								If ctrl3.Enabled = False Then

									couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

									couleur_triangle()

									If triangle20_4.Top - 53 = ctrl3.Top And triangle20_4.Left = ctrl3.Left Then

										If couleur = 1 Or couleur = 4 Then

											chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

											Call chiffrage()

											chiffre4b = chiffreb

											trh2 = 1

										Else

											triangle20_4.Top = triangle20_1.Top
											triangle20_4.Left = triangle20_1.Left
											triangle20_4.Enabled = True

											GoTo fin

										End If
									End If
								End If
							End If

						Next ctrl3

					Next g

				Next f

			End If

			'affichage des chiffres sur la feuille 2

			'Appel au triangle gauche
			For h = 1 To 61
				' The overlap check runs again here, because the left-hand snap may have moved the
				' piece onto an occupied slot.
				For i = 2 To 6 Step 2

					triangle4 = "triangle" & h & "_" & i

					For Each ctrl4 In Me.Panel1.Controls

						If ctrl4.Name = triangle4 Then

							If ctrl4.Enabled = False Then

								If triangle20_4.Top = ctrl4.Top And triangle20_4.Left = ctrl4.Left And ctrl4.Name <> "triangle20_4" Then

									triangle20_4.Enabled = True
									triangle20_4.Top = triangle20_1.Top
									triangle20_4.Left = triangle20_1.Left

									triangle20_4.Enabled = True

									GoTo fin

								End If
							End If
						End If

					Next ctrl4

				Next i
			Next h


			'affichage des chiffres sur la table rouge feuille 2
			If trg2 = 1 Then

				' This form pairs chiffre2g with chiffre1d, chiffre3d with chiffre1g and chiffre4b
				' with chiffre1h, under the same sign and ordering rules as the first form.
				Dim calculseul2 As New calculseul

				calculseul2.Show()
				Timer2.Enabled = True

				valide.Text = "1"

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
					' The operand order is drawn at random for x, just as in the first form.
					mul = VB.Int(2 * Rnd() + 1)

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
						mul = VB.Int(2 * Rnd() + 1)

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
						calculseul2.chiffre5.Text = chiffre4b
						calculseul2.chiffre6.Text = chiffre1h
						calculseul2.signe3.Text = "+"

					ElseIf operation = 2 Then

						If chiffre4b > chiffre1h Then
							calculseul2.chiffre5.Text = chiffre4b
							calculseul2.chiffre6.Text = chiffre1h

						Else
							calculseul2.chiffre5.Text = chiffre1h
							calculseul2.chiffre6.Text = chiffre4b
						End If
						calculseul2.signe3.Text = "-"

					ElseIf operation = 3 Then

						Randomize()
						mul = VB.Int(2 * Rnd() + 1)

						If mul = 1 Then
							calculseul2.chiffre5.Text = chiffre4b
							calculseul2.chiffre6.Text = chiffre1h
						Else
							calculseul2.chiffre5.Text = chiffre1h
							calculseul2.chiffre6.Text = chiffre4b
						End If

						calculseul2.signe3.Text = "x"

					ElseIf operation = 4 Then

						If chiffre4b > chiffre1h Then
							calculseul2.chiffre5.Text = chiffre4b
							calculseul2.chiffre6.Text = chiffre1h
						Else
							calculseul2.chiffre5.Text = chiffre1h
							calculseul2.chiffre6.Text = chiffre4b
						End If

						calculseul2.signe3.Text = ":"
					End If

				End If

				' Missing sides get "/" and disabled result boxes, exactly as in the first form.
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

		'chiffre du bas
		If trg1 = 0 And trg2 = 0 Then

			'recherche de tous les triangles gauches de 1 à 61

			For a = 1 To 61
				For b = 1 To 5 Step 2

					triangle = "triangle" & a & "_" & b

					For Each ctrl In Me.Panel1.Controls


						If ctrl.Name = triangle Then

							' Third attempt, reached only when neither side placement snapped. The
							' piece must sit about 53 pixels below an anchor at the same Left, and
							' the anchor's b side must give couleur 1 or 4.
							If ctrl.Enabled = False And triangle20_4.Top < socle1.Top - triangle1_1.Height Then

								couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

								couleur_triangle()

								' With the anchor at Top 100, Left 200 and a drop at Top 160, Left
								' 204, the tests give 160 - 100 - 53 = 7 and 204 - 200 = 4, so the
								' piece snaps to Top 153, Left 200.
								If triangle20_4.Top - ctrl.Top - 53 <= 10 And triangle20_4.Top - ctrl.Top - 53 >= -10 And triangle20_4.Left - ctrl.Left <= 10 And triangle20_4.Left - ctrl.Left >= -10 Then

									If couleur = 1 Or couleur = 4 Then

										chiffre = "coul" & Mid(triangle, 9, 12) & "b"

										Call chiffrage()

										chiffre2b = chiffreb


										triangle20_4.Top = ctrl.Top + 53
										triangle20_4.Left = ctrl.Left
										triangle20_4.Enabled = False

										trg3 = 1

									Else

										triangle20_4.Top = triangle20_1.Top
										triangle20_4.Left = triangle20_1.Left

										GoTo fin

									End If
								End If
							End If
						End If

					Next ctrl

				Next b

			Next a

			If trg3 = 1 Then

				'recherche de tous les triangles droits de 1 à 61
				For c = 1 To 61
					' In this position the second side is matched exactly 30 pixels to the left
					' through that neighbour's d side (chiffre3d), and the third side exactly 30
					' pixels to the right through its g side (chiffre4g). Neither uses a height
					' offset.
					For d = 1 To 5 Step 2

						triangle2 = "triangle" & c & "_" & d

						For Each ctrl2 In Me.Panel1.Controls

							If ctrl2.Name = triangle2 Then

								If ctrl2.Enabled = False Then

									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

									couleur_triangle()

									If triangle20_4.Left - 30 = ctrl2.Left And triangle20_4.Top = ctrl2.Top Then

										If couleur = 3 Or couleur = 4 Then

											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

											Call chiffrage()

											chiffre3d = chiffred

											trd3 = 1

										Else

											triangle20_4.Top = triangle20_1.Top
											triangle20_4.Left = triangle20_1.Left
											triangle20_4.Enabled = True

											GoTo fin

										End If
									End If
								End If
							End If

						Next ctrl2

					Next d

				Next c

			End If

			If trg3 = 1 Then

				'recherche de tous les triangles hauts de 1 à 61
				For f = 1 To 61
					For g = 1 To 5 Step 2

						triangle3 = "triangle" & f & "_" & g

						For Each ctrl3 In Me.Panel1.Controls

							If ctrl3.Name = triangle3 Then

								If ctrl3.Enabled = False Then

									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

									couleur_triangle()

									If triangle20_4.Left + 30 = ctrl3.Left And triangle20_4.Top = ctrl3.Top Then

										' couleur 2 or 4 on the g side is required here; a
										' mismatch resets and re-enables the piece and ends the
										' handler, like the other neighbour checks.
										If couleur = 2 Or couleur = 4 Then

											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

											Call chiffrage()

											chiffre4g = chiffreg
											trh3 = 1
										Else

											triangle20_4.Top = triangle20_1.Top
											triangle20_4.Left = triangle20_1.Left
											triangle20_4.Enabled = True

											GoTo fin

										End If
									End If
								End If
							End If

						Next ctrl3

					Next g

				Next f

			End If

			' The overlap check runs a third time, now on the position snapped below the anchor.
			For h = 1 To 61
				For i = 2 To 6 Step 2

					triangle4 = "triangle" & h & "_" & i

					For Each ctrl4 In Me.Panel1.Controls

						If ctrl4.Name = triangle4 Then

							If ctrl4.Enabled = False Then

								If triangle20_4.Top = ctrl4.Top And triangle20_4.Left = ctrl4.Left And ctrl4.Name <> "triangle20_4" Then

									triangle20_4.Enabled = True
									triangle20_4.Top = triangle20_1.Top
									triangle20_4.Left = triangle20_1.Left

									triangle20_4.Enabled = True

									GoTo fin

								End If
							End If
						End If

					Next ctrl4

				Next i
			Next h

			If trg3 = 1 Then

				' This form pairs chiffre2b with chiffre1h, chiffre3d with chiffre1g and chiffre4g
				' with chiffre1d.
				Dim calculseul3 As New calculseul

				calculseul3.Show()
				Timer2.Enabled = True
				valide.Text = "1"

				If operation = 1 Then

					calculseul3.chiffre1.Text = chiffre2b
					calculseul3.chiffre2.Text = chiffre1h
					calculseul3.signe1.Text = "+"

				ElseIf operation = 2 Then

					If chiffre2b > chiffre1h Then
						calculseul3.chiffre1.Text = chiffre2b
						calculseul3.chiffre2.Text = chiffre1h

					Else
						calculseul3.chiffre1.Text = chiffre1h
						calculseul3.chiffre2.Text = chiffre2b

					End If

					calculseul3.signe1.Text = "-"

				ElseIf operation = 3 Then

					Randomize()
					mul = VB.Int(2 * Rnd() + 1)

					If mul = 1 Then

						calculseul3.chiffre1.Text = chiffre2b
						calculseul3.chiffre2.Text = chiffre1h

					Else
						calculseul3.chiffre1.Text = chiffre1h
						calculseul3.chiffre2.Text = chiffre2b

					End If

					calculseul3.signe1.Text = "x"

				ElseIf operation = 4 Then

					If chiffre2b > chiffre1h Then

						calculseul3.chiffre1.Text = chiffre2b
						calculseul3.chiffre2.Text = chiffre1h

					Else
						calculseul3.chiffre1.Text = chiffre1h
						calculseul3.chiffre2.Text = chiffre2b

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
						mul = VB.Int(2 * Rnd() + 1)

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
						calculseul3.chiffre5.Text = chiffre4g
						calculseul3.chiffre6.Text = chiffre1d
						calculseul3.signe3.Text = "+"

					ElseIf operation = 2 Then

						If chiffre4g > chiffre1d Then
							calculseul3.chiffre5.Text = chiffre4g
							calculseul3.chiffre6.Text = chiffre1d
						Else
							calculseul3.chiffre5.Text = chiffre1d
							calculseul3.chiffre6.Text = chiffre4g
						End If

						calculseul3.signe3.Text = "-"

					ElseIf operation = 3 Then

						Randomize()
						mul = VB.Int(2 * Rnd() + 1)

						If mul = 1 Then
							calculseul3.chiffre5.Text = chiffre4g
							calculseul3.chiffre6.Text = chiffre1d
						Else
							calculseul3.chiffre5.Text = chiffre1d
							calculseul3.chiffre6.Text = chiffre4g
						End If

						calculseul3.signe3.Text = "x"

					ElseIf operation = 4 Then

						If chiffre4g > chiffre1d Then

							calculseul3.chiffre5.Text = chiffre4g
							calculseul3.chiffre6.Text = chiffre1d
						Else
							calculseul3.chiffre5.Text = chiffre1d
							calculseul3.chiffre6.Text = chiffre4g
						End If

						calculseul3.signe3.Text = ":"
					End If

				End If

				' The "/" filling and disabling follow the same rules as the other two forms.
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

				' The m labels follow the same rule as in the other forms, covering only the lines
				' that were filled.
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

		' When no attempt snapped, the piece returns to triangle20_1's position. Enabled is left
		' alone because nothing in this call disabled it.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

			triangle20_4.Top = triangle20_1.Top
			triangle20_4.Left = triangle20_1.Left

			GoTo fin


		End If

		' Only a drop that gets this far is counted, because every GoTo fin above skips this step;
		' compteurtriangle grows by one per accepted drop and compteur shows the new total.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If

' Every rejection jumps to this single exit point.
fin:

	End Sub
End Class
