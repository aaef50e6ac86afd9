' Handles the mouse release on the draggable piece triangle5_1. A right release swaps it for
' triangle5_2; any other release tries to snap it next to an already placed triangle in Panel1.
' Three placement tries run in order: to the right of a neighbor, then to its left, then above it.
' Each try scans names triangleN_2/4/6 and accepts a spot only when the code read after
' couleur_triangle matches. Once the piece is placed, it looks for more placed neighbors, reads
' their values after chiffrage, and fills a new calculseul window with up to three rows chosen by
' operation. Shared class fields such as trg1 to trh3, chiffre*, couleur1 and chiffre carry data
' to and from these helpers, so couleur1 or chiffre is always set just before each call.
Option Strict Off
Option Explicit On

Imports AxTransPicture

Partial Public Class seul
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Every path that leaves through Exit Sub skips the counter update at the bottom. Only a
	''' release that reaches the end with trg1, trg2 or trg3 set counts as a placement.
	''' </summary>
	Private Sub triangle5_1_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_1.MouseUpEvent
		' The right button swaps in triangle5_2. The placement checks below do not run after a right
		' release.
		If eventArgs.button = 2 Then
			triangle5_1.Visible = False
			triangle5_2.Visible = True
			' BringToFront draws triangle5_2 above its sibling controls in Panel1, so the
			' swapped-in piece is not hidden behind ones it overlaps.
			triangle5_2.BringToFront()
			Exit Sub
		End If
		If eventArgs.button = 1 Then
			' Only a left release (button 1) clears _mouseDown; with any other button value the
			' flag keeps its earlier state.
			_mouseDown = False
		End If

		Dim o As calculseul

		' These nine flags are class fields, not locals, so they keep their values from the
		' previous release; zeroing them here stops one placement from leaking into the next. The
		' digit in each name follows the try that sets it: 1 for right, 2 for left, 3 for above.
		trg1 = 0
		trd1 = 0
		trh1 = 0

		trg2 = 0
		trd2 = 0
		trh2 = 0

		trg3 = 0
		trd3 = 0
		trh3 = 0

		'sous-décompositions verticales
		chiffre1g = 8
		' chiffre1d, chiffre1b and chiffre1g (just above) are reset to fixed values on every
		' release. They serve as the fixed second operand of calculation rows 1 to 3 below.
		chiffre1d = 6
		chiffre1b = 7

		' First try: scan the candidate names triangle1_2 to triangle61_6 (suffix 2, 4 or 6). For
		' each name, walk every control in Panel1 to find the one that carries it; names with no
		' matching control are simply passed over.
		For a = 1 To 61 Step 1
			For b = 2 To 6 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' Only disabled controls count, since this handler disables a piece once
						' it snaps into place. Their Top must also be above socle1.Top minus one
						' triangle height, so pieces at or below that line are ignored.
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
							' le triangle intéresse 
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()
							' Tolerance test of 10 pixels both ways. With the neighbor at Left
							' 100, Top 200, a drop at Left 135, Top 195 gives 135 - 130 = 5 and
							' 195 - 200 = -5, both in range, so the piece snaps to Left 130, Top
							' 200.
							If triangle5_1.Top - ctrl.Top <= 10 And triangle5_1.Top - ctrl.Top >= -10 And triangle5_1.Left - (ctrl.Left + 30) <= 10 And _
								triangle5_1.Left - (ctrl.Left + 30) >= -10 Then
								' triangle au bon endroit
								If couleur = 2 Or couleur = 4 Then
									' Only couleur 2 or 4 accepts this side. chiffre gets the same
									' key as couleur1 so chiffrage works on that neighbor, and
									' chiffred is read back as the first operand of row 1.
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									'calcul de la somme du nombre
									chiffrage()
									chiffre2d = chiffred
									' on place le triangle sur son emplacement 
									triangle5_1.Top = ctrl.Top
									triangle5_1.Left = ctrl.Left + 30
									' Disabling the piece marks it as placed, which is what the
									' scans below and later releases test with Enabled = False.
									' trg1 then selects this branch for the rest of the handler.
									triangle5_1.Enabled = False
									trg1 = 1
								Else
									' A neighbor in range but with another couleur sends the piece
									' back to where triangle5_2 sits and ends the handler, so no
									' later try and no counter update runs.
									triangle5_1.Top = triangle5_2.Top
									triangle5_1.Left = triangle5_2.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next

			Next
		Next

		' The piece is now at an exact spot, so the next two scans use exact equality instead of a
		' tolerance. A neighbor whose Left is exactly 30 more at the same Top adds row 2, and one
		' whose Top is exactly 53 more at the same Left adds row 3.
		If trg1 = 1 Then
			For c = 1 To 61 Step 1
				For d = 2 To 6 Step 2
					'2 à 6
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								' le triangle intéresse 
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								' The g code of the piece 30 pixels to the right is checked here,
								' with couleur 3 or 4 accepted. The chiffreg read after chiffrage
								' becomes the first operand of row 2.
								If triangle5_1.Left + 30 = ctrl2.Left And triangle5_1.Top = ctrl2.Top Then
									' triangle au bon endroit
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										'calcul de la somme du nombre
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										' A mismatched neighbor undoes the placement. The piece is
										' moved back and re-enabled so it can be dragged again,
										' and the handler ends before any window opens.
										triangle5_1.Top = triangle5_2.Top
										triangle5_1.Left = triangle5_2.Left
										triangle5_1.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If

					Next
				Next
			Next
		End If


		' vérifier si le triangle5_1 est sur un triangle horizontal
		If trg1 = 1 Then
			For f = 1 To 61 Step 1
				For g = 2 To 6 Step 2
					'2 à 6
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								' le triangle intéresse 
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								couleur_triangle()
								' Example: a piece at Top 200, Left 130 matches a placed triangle
								' at Top 253, Left 130, whose h code must then be 1 or 4.
								If triangle5_1.Top + 53 = ctrl3.Top And triangle5_1.Left = ctrl3.Left Then
									' triangle au bon endroit
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
										'calcul de la somme du nombre
										chiffrage()
										' chiffreh, read after chiffrage on the h key just built,
										' becomes the first operand of row 3.
										chiffre4h = chiffreh
										trh1 = 1
									Else
										triangle5_1.Top = triangle5_2.Top
										triangle5_1.Left = triangle5_2.Left
										triangle5_1.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If

					Next
				Next
			Next
		End If
		' Overlap guard: if the piece now sits exactly on a disabled triangle with an odd suffix
		' (1, 3 or 5), the placement is undone. The name test leaves out triangle5_1, which is
		' itself disabled at that exact spot after snapping and would otherwise always match.
		For h = 1 To 61 Step 1
			For i = 1 To 5 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							If triangle5_1.Top = ctrl4.Top And triangle5_1.Left = ctrl4.Left And ctrl4.Name <> "triangle5_1" Then
								triangle5_1.Enabled = True
								triangle5_1.Top = triangle5_2.Top
								triangle5_1.Left = triangle5_2.Left
								triangle5_1.Enabled = True
								Exit Sub
							End If
						End If
					End If

				Next
			Next
		Next

		' Only a successful first try opens the calculseul window, and each release that gets here
		' creates a new instance in the local o. Timer2 is started and valide shows "1" at the
		' same time.
		If trg1 = 1 Then
			' vérification que tous les triangles horizontaux et verticaux sont ok pour le calcul
			'----------------------------------------------------------------------
			o = New calculseul
			o.Show()
			Timer2.Enabled = True
			valide.Text = "1"
			'verticale 
			If operation = 1 Then
				' operation picks the sign for every row: 1 writes "+", 2 "-", 3 "x" and 4 ":".
				' Row 1 pairs chiffre2d from the neighbor with the fixed chiffre1g.
				o.chiffre1.Text = chiffre2d
				o.chiffre2.Text = chiffre1g
				o.signe1.Text = "+"
			ElseIf operation = 2 Then
				' For subtraction the value that compares greater is written first. For example,
				' chiffre2d 5 and chiffre1g 8 show as 8 - 5, so the row does not ask for a
				' negative result.
				If chiffre2d > chiffre1g Then
					o.chiffre1.Text = chiffre2d
					o.chiffre2.Text = chiffre1g
				Else
					o.chiffre1.Text = chiffre1g
					o.chiffre2.Text = chiffre2d
				End If
				o.signe1.Text = "-"
			ElseIf operation = 3 Then
				' Randomize reseeds from the system timer, and Rnd returns a value in [0, 1). So 2
				' * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2; for Rnd 0.7 the sum is 2.4, mul
				' is 2 and the operands are swapped. For multiplication only the display order
				' changes.
				Randomize()
				mul = Int(2 * Rnd() + 1)
				If mul = 1 Then
					o.chiffre1.Text = chiffre2d
					o.chiffre2.Text = chiffre1g
				Else
					o.chiffre1.Text = chiffre1g
					o.chiffre2.Text = chiffre2d
				End If
				o.signe1.Text = "x"
			ElseIf operation = 4 Then
				' Division also puts the value that compares greater first, so the dividend shown
				' is not the smaller of the two.
				If chiffre2d > chiffre1g Then
					o.chiffre1.Text = chiffre2d
					o.chiffre2.Text = chiffre1g
				Else
					o.chiffre1.Text = chiffre1g
					o.chiffre2.Text = chiffre2d
				End If
				o.signe1.Text = ":"
			End If

			' Rows 2 and 3 are filled only when their neighbor was found; otherwise the blocks
			' further down overwrite them with placeholders.
			If trd1 = 1 Then
				' horizontale
				If operation = 1 Then
					o.chiffre3.Text = chiffre3g
					o.chiffre4.Text = chiffre1d
					o.signe2.Text = "+"
				ElseIf operation = 2 Then
					If chiffre3g > chiffre1d Then
						o.chiffre3.Text = chiffre3g
						o.chiffre4.Text = chiffre1d
					Else
						o.chiffre3.Text = chiffre1d
						o.chiffre4.Text = chiffre3g
					End If
					o.signe2.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						o.chiffre3.Text = chiffre3g
						o.chiffre4.Text = chiffre1d
					Else
						o.chiffre3.Text = chiffre1d
						o.chiffre4.Text = chiffre3g
					End If
					o.signe2.Text = "x"
				ElseIf operation = 4 Then
					If chiffre3g > chiffre1d Then
						o.chiffre3.Text = chiffre3g
						o.chiffre4.Text = chiffre1d
					Else
						o.chiffre3.Text = chiffre1d
						o.chiffre4.Text = chiffre3g
					End If
					o.signe2.Text = ":"
				End If
			End If
			If trh1 = 1 Then
				'diagonale
				If operation = 1 Then
					' Row 3 pairs the h value from the piece below with the fixed chiffre1b, using
					' the same ordering rules per operation as row 1.
					o.chiffre5.Text = chiffre4h
					o.chiffre6.Text = chiffre1b
					o.signe3.Text = "+"
				ElseIf operation = 2 Then
					If chiffre4h > chiffre1b Then
						o.chiffre5.Text = chiffre4h
						o.chiffre6.Text = chiffre1b
					Else
						o.chiffre5.Text = chiffre1b
						o.chiffre6.Text = chiffre4h
					End If
					o.signe3.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						o.chiffre5.Text = chiffre4h
						o.chiffre6.Text = chiffre1b
					Else
						o.chiffre5.Text = chiffre1b
						o.chiffre6.Text = chiffre4h
					End If
					o.signe3.Text = "x"
				ElseIf operation = 4 Then
					If chiffre4h > chiffre1b Then
						o.chiffre5.Text = chiffre4h
						o.chiffre6.Text = chiffre1b
					Else
						o.chiffre5.Text = chiffre1b
						o.chiffre6.Text = chiffre4h

					End If
					o.signe3.Text = ":"
				End If
			End If

			If trd1 = 0 Then
				'on grise la ligne de calcul 2 si les triangles diagonaux ne sont pas activés
				o.chiffre3.Text = "/"
				o.chiffre4.Text = "/"
				o.resultat2.Text = "/"
				o.resultat2.Enabled = False

			End If
			If trh1 = 0 Then
				'on grise la ligne de calcul 3 si les triangles horizontaux ne sont pas activés
				o.chiffre5.Text = "/"
				o.chiffre6.Text = "/"
				o.resultat3.Text = "/"
				o.resultat3.Enabled = False

			End If
			If trd1 = 0 And trh1 = 0 Then
				'on grise la ligne de calcul summum/total si les triangles vert et bas ne sont pas activés
				o.total.Text = "/"
				o.total.Enabled = False

			End If
			'les multiplications dans les calculs sont ok
			If chiffremultiple = 1 Then
				' When chiffremultiple is 1, each operand of an active row gets a multiplier
				' label; nombrechiffre 3 gives "3 x". m3 to m6 stay untouched for rows left at
				' "/".
				o.m1.Text = nombrechiffre & " x"
				o.m2.Text = nombrechiffre & " x"
				If trd1 = 1 Then
					o.m3.Text = nombrechiffre & " x"
					o.m4.Text = nombrechiffre & " x"
				End If
				If trh1 = 1 Then
					o.m5.Text = nombrechiffre & " x"
					o.m6.Text = nombrechiffre & " x"
				End If

			End If

			'----------------------------------------------------------------------

		End If
		' Second try, reached only when the first did not place the piece. It runs the same scan,
		' now looking for a spot 30 pixels to the left of a placed triangle and checking that
		' triangle's g code (3 or 4).
		If trg1 = 0 Then

			For a = 1 To 61 Step 1
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								' le triangle intéresse 
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()
								' The target Left is ctrl.Left - 30. A neighbor at Left 100
								' accepts drops with Left from 60 to 80, and the piece snaps to
								' Left 70.
								If triangle5_1.Top - ctrl.Top <= 10 And triangle5_1.Top - ctrl.Top >= -10 And triangle5_1.Left - (ctrl.Left - 30) <= 10 And _
									triangle5_1.Left - (ctrl.Left - 30) >= -10 Then
									' triangle au bon endroit
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										'calcul de la somme du nombre
										chiffrage()
										chiffre2g = chiffreg
										' on place le triangle sur son emplacement 
										triangle5_1.Top = ctrl.Top
										triangle5_1.Left = ctrl.Left - 30
										triangle5_1.Enabled = False
										trg2 = 1
										gauche = 1
									Else
										triangle5_1.Top = triangle5_2.Top
										triangle5_1.Left = triangle5_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next

			' From the left position the lookups mirror the first try. A neighbor exactly 30
			' pixels further left supplies its d code and chiffred for row 2, and the piece 53
			' pixels below supplies row 3.
			If trg2 = 1 Then
				For c = 1 To 61 Step 1
					For d = 2 To 6 Step 2
						'2 à 6
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									' le triangle intéresse 
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle5_1.Left - 30 = ctrl2.Left And triangle5_1.Top = ctrl2.Top Then
										' triangle au bon endroit
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											'calcul de la somme du nombre
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle5_1.Top = triangle5_2.Top
											triangle5_1.Left = triangle5_2.Left
											triangle5_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If

						Next
					Next
				Next
			End If


			' vérifier si le triangle5_1 est sur un triangle horizontal
			If trg2 = 1 Then
				For f = 1 To 61 Step 1
					For g = 2 To 6 Step 2
						'2 à 6
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									' le triangle intéresse 
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
									couleur_triangle()
									If triangle5_1.Top + 53 = ctrl3.Top And triangle5_1.Left = ctrl3.Left Then
										' triangle au bon endroit
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
											'calcul de la somme du nombre
											chiffrage()
											chiffre4h = chiffreh
											trh2 = 1
										Else
											triangle5_1.Top = triangle5_2.Top
											triangle5_1.Left = triangle5_2.Left
											triangle5_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If

						Next
					Next
				Next
			End If
			' Same overlap guard as after the first try, here covering a piece placed by the
			' second.
			For h = 1 To 61 Step 1
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle5_1.Top = ctrl4.Top And triangle5_1.Left = ctrl4.Left And ctrl4.Name <> "triangle5_1" Then
									triangle5_1.Enabled = True
									triangle5_1.Top = triangle5_2.Top
									triangle5_1.Left = triangle5_2.Left
									triangle5_1.Enabled = True
									Exit Sub
								End If
							End If
						End If

					Next
				Next
			Next

			' Window setup matches the first try, but row 1 now pairs chiffre2g with chiffre1d and
			' row 2 pairs chiffre3d with chiffre1g.
			If trg2 = 1 Then
				' vérification que tous les triangles horizontaux et verticaux sont ok pour le calcul
				'----------------------------------------------------------------------
				o = New calculseul
				o.Show()
				Timer2.Enabled = True
				valide.Text = "1"
				'verticale 
				If operation = 1 Then
					o.chiffre1.Text = chiffre2g
					o.chiffre2.Text = chiffre1d
					o.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2g > chiffre1d Then
						o.chiffre1.Text = chiffre2g
						o.chiffre2.Text = chiffre1d
					Else
						o.chiffre1.Text = chiffre1d
						o.chiffre2.Text = chiffre2g
					End If
					o.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						o.chiffre1.Text = chiffre2g
						o.chiffre2.Text = chiffre1d
					Else
						o.chiffre1.Text = chiffre1d
						o.chiffre2.Text = chiffre2g
					End If
					o.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2g > chiffre1d Then
						o.chiffre1.Text = chiffre2g
						o.chiffre2.Text = chiffre1d
					Else
						o.chiffre1.Text = chiffre1d
						o.chiffre2.Text = chiffre2g
					End If
					o.signe1.Text = ":"
				End If

				If trd2 = 1 Then
					' horizontale
					If operation = 1 Then
						o.chiffre3.Text = chiffre3d
						o.chiffre4.Text = chiffre1g
						o.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							o.chiffre3.Text = chiffre3d
							o.chiffre4.Text = chiffre1g
						Else
							o.chiffre3.Text = chiffre1g
							o.chiffre4.Text = chiffre3d
						End If
						o.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							o.chiffre3.Text = chiffre3d
							o.chiffre4.Text = chiffre1g
						Else
							o.chiffre3.Text = chiffre1g
							o.chiffre4.Text = chiffre3d
						End If
						o.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							o.chiffre3.Text = chiffre3d
							o.chiffre4.Text = chiffre1g
						Else
							o.chiffre3.Text = chiffre1g
							o.chiffre4.Text = chiffre3d
						End If
						o.signe2.Text = ":"
					End If
				End If
				If trh2 = 1 Then
					'diagonale
					If operation = 1 Then
						o.chiffre5.Text = chiffre4h
						o.chiffre6.Text = chiffre1b
						o.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4h > chiffre1b Then
							o.chiffre5.Text = chiffre4h
							o.chiffre6.Text = chiffre1b
						Else
							o.chiffre5.Text = chiffre1b
							o.chiffre6.Text = chiffre4h
						End If
						o.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							o.chiffre5.Text = chiffre4h
							o.chiffre6.Text = chiffre1b
						Else
							o.chiffre5.Text = chiffre1b
							o.chiffre6.Text = chiffre4h
						End If
						o.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4h > chiffre1b Then
							o.chiffre5.Text = chiffre4h
							o.chiffre6.Text = chiffre1b
						Else
							o.chiffre5.Text = chiffre1b
							o.chiffre6.Text = chiffre4h

						End If
						o.signe3.Text = ":"
					End If
				End If
				If trd2 = 0 Then
					'on grise la ligne de calcul 2 si les triangles diagonaux ne sont pas activés
					o.chiffre3.Text = "/"
					o.chiffre4.Text = "/"
					o.resultat2.Text = "/"
					o.resultat2.Enabled = False

				End If
				If trh2 = 0 Then
					'on grise la ligne de calcul 3 si les triangles horizontaux ne sont pas activés
					o.chiffre5.Text = "/"
					o.chiffre6.Text = "/"
					o.resultat3.Text = "/"
					o.resultat3.Enabled = False

				End If
				If trd2 = 0 And trh2 = 0 Then
					'on grise la ligne de calcul summum/total si les triangles vert et bas ne sont pas activés
					o.total.Text = "/"
					o.total.Enabled = False

				End If
				'les multiplications dans les calculs sont ok
				If chiffremultiple = 1 Then
					o.m1.Text = nombrechiffre & " x"
					o.m2.Text = nombrechiffre & " x"
					If trd2 = 1 Then
						o.m3.Text = nombrechiffre & " x"
						o.m4.Text = nombrechiffre & " x"
					End If
					If trh2 = 1 Then
						o.m5.Text = nombrechiffre & " x"
						o.m6.Text = nombrechiffre & " x"
					End If

				End If

				'----------------------------------------------------------------------

			End If
		End If
		' Third try, run only when neither side matched. The piece must be dropped about 53 pixels
		' above a placed triangle, which is then judged by its h code (1 or 4).
		If trg1 = 0 And trg2 = 0 Then

			For a = 1 To 61 Step 1
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								' le triangle intéresse 
								couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
								couleur_triangle()
								' Adding 53 moves the target to ctrl.Top - 53. With the triangle
								' at Top 300, a drop at Top 240 gives 240 - 300 + 53 = -7, which
								' is accepted, and the piece snaps to Top 247 at the triangle's
								' Left.
								If triangle5_1.Top - ctrl.Top + 53 <= 10 And triangle5_1.Top - ctrl.Top + 53 >= -10 And triangle5_1.Left - ctrl.Left <= 10 _
									And triangle5_1.Left - ctrl.Left >= -10 Then
									' triangle au bon endroit
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "h"
										'calcul de la somme du nombre
										chiffrage()
										chiffre2h = chiffreh
										' on place le triangle sur son emplacement 
										triangle5_1.Top = ctrl.Top - 53
										triangle5_1.Left = ctrl.Left
										triangle5_1.Enabled = False
										trg3 = 1

									Else
										triangle5_1.Top = triangle5_2.Top
										triangle5_1.Left = triangle5_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next

			' After a placement above, both side neighbors are looked up. A d code 30 pixels to
			' the left fills chiffre3d, and a g code 30 pixels to the right fills chiffre3g;
			' either one sets trd3.
			If trg3 = 1 Then
				For c = 1 To 61 Step 1
					For d = 2 To 6 Step 2
						'2 à 6
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									' le triangle intéresse 
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle5_1.Left - 30 = ctrl2.Left And triangle5_1.Top = ctrl2.Top Then
										' triangle au bon endroit
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											'calcul de la somme du nombre
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle5_1.Top = triangle5_2.Top
											triangle5_1.Left = triangle5_2.Left
											triangle5_1.Enabled = True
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
						'2 à 6
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									' le triangle intéresse 
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()
									If triangle5_1.Left + 30 = ctrl3.Left And triangle5_1.Top = ctrl3.Top Then
										' triangle au bon endroit
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											'calcul de la somme du nombre
											chiffrage()
											chiffre3g = chiffreg
											trd3 = 1
										Else
											triangle5_1.Top = triangle5_2.Top
											triangle5_1.Left = triangle5_2.Left
											triangle5_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If

						Next
					Next
				Next
			End If
			' This copy of the overlap guard also runs when no try placed the piece. The piece is
			' then still enabled, and only a drop exactly on another placed odd-suffix triangle
			' sends it back early.
			For h = 1 To 61 Step 1
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle5_1.Top = ctrl4.Top And triangle5_1.Left = ctrl4.Left And ctrl4.Name <> "triangle5_1" Then
									triangle5_1.Enabled = True
									triangle5_1.Top = triangle5_2.Top
									triangle5_1.Left = triangle5_2.Left
									triangle5_1.Enabled = True
									Exit Sub
								End If
							End If
						End If

					Next
				Next
			Next

			' Row 1 of this window pairs chiffre2h with chiffre1b, row 2 pairs chiffre3d with
			' chiffre1g, and row 3 depends on trh3.
			If trg3 = 1 Then
				' vérification que tous les triangles horizontaux et verticaux sont ok pour le calcul
				'----------------------------------------------------------------------
				o = New calculseul
				o.Show()
				Timer2.Enabled = True
				valide.Text = "1"
				'verticale 
				If operation = 1 Then
					o.chiffre1.Text = chiffre2h
					o.chiffre2.Text = chiffre1b
					o.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2h > chiffre1b Then
						o.chiffre1.Text = chiffre2h
						o.chiffre2.Text = chiffre1b
					Else
						o.chiffre1.Text = chiffre1b
						o.chiffre2.Text = chiffre2h
					End If
					o.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						o.chiffre1.Text = chiffre2h
						o.chiffre2.Text = chiffre1b
					Else
						o.chiffre1.Text = chiffre1b
						o.chiffre2.Text = chiffre2h
					End If
					o.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2h > chiffre1b Then
						o.chiffre1.Text = chiffre2h
						o.chiffre2.Text = chiffre1b
					Else
						o.chiffre1.Text = chiffre1b
						o.chiffre2.Text = chiffre2h
					End If
					o.signe1.Text = ":"
				End If

				If trd3 = 1 Then
					' horizontale
					If operation = 1 Then
						o.chiffre3.Text = chiffre3d
						o.chiffre4.Text = chiffre1g
						o.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							o.chiffre3.Text = chiffre3d
							o.chiffre4.Text = chiffre1g
						Else
							o.chiffre3.Text = chiffre1g
							o.chiffre4.Text = chiffre3d
						End If
						o.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							o.chiffre3.Text = chiffre3d
							o.chiffre4.Text = chiffre1g
						Else
							o.chiffre3.Text = chiffre1g
							o.chiffre4.Text = chiffre3d
						End If
						o.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							o.chiffre3.Text = chiffre3d
							o.chiffre4.Text = chiffre1g
						Else
							o.chiffre3.Text = chiffre1g
							o.chiffre4.Text = chiffre3d
						End If
						o.signe2.Text = ":"
					End If
				End If
				If trh3 = 1 Then
					'diagonale
					If operation = 1 Then
						o.chiffre5.Text = chiffre4h
						o.chiffre6.Text = chiffre1b
						o.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4h > chiffre1b Then
							o.chiffre5.Text = chiffre4h
							o.chiffre6.Text = chiffre1b
						Else
							o.chiffre5.Text = chiffre1b
							o.chiffre6.Text = chiffre4h
						End If
						o.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							o.chiffre5.Text = chiffre4h
							o.chiffre6.Text = chiffre1b
						Else
							o.chiffre5.Text = chiffre1b
							o.chiffre6.Text = chiffre4h
						End If
						o.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4h > chiffre1b Then
							o.chiffre5.Text = chiffre4h
							o.chiffre6.Text = chiffre1b
						Else
							o.chiffre5.Text = chiffre1b
							o.chiffre6.Text = chiffre4h

						End If
						o.signe3.Text = ":"
					End If
				End If
				If trd3 = 0 Then
					'on grise la ligne de calcul 2 si les triangles diagonaux ne sont pas activés
					o.chiffre3.Text = "/"
					o.chiffre4.Text = "/"
					o.resultat2.Text = "/"
					o.resultat2.Enabled = False

				End If
				If trh3 = 0 Then
					'on grise la ligne de calcul 3 si les triangles horizontaux ne sont pas activés
					o.chiffre5.Text = "/"
					o.chiffre6.Text = "/"
					o.resultat3.Text = "/"
					o.resultat3.Enabled = False

				End If
				If trd3 = 0 And trh3 = 0 Then
					'on grise la ligne de calcul summum/total si les triangles vert et bas ne sont pas activés
					o.total.Text = "/"
					o.total.Enabled = False

				End If
				'les multiplications dans les calculs sont ok
				If chiffremultiple = 1 Then
					o.m1.Text = nombrechiffre & " x"
					o.m2.Text = nombrechiffre & " x"
					If trd3 = 1 Then
						o.m3.Text = nombrechiffre & " x"
						o.m4.Text = nombrechiffre & " x"
					End If
					If trh3 = 1 Then
						o.m5.Text = nombrechiffre & " x"
						o.m6.Text = nombrechiffre & " x"
					End If

				End If

				'----------------------------------------------------------------------

			End If
		End If
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			' si le triangle n'est pas bien placé par rapport au racines il revient à sa position initiale
			triangle5_1.Top = triangle5_2.Top
			triangle5_1.Left = triangle5_2.Left
		End If
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			' Each release that ends with a placement adds one to compteurtriangle and shows it in
			' compteur; 4 becomes 5. Rejected drops have already left the handler, and drops that
			' matched no spot leave the count unchanged.
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
	End Sub
End Class
