Option Strict Off
Option Explicit On

Partial Public Class jeua3
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Right-click hides this tile and brings triangle14_6 to the front in its place. The rest of
	''' the handler does not run.
	''' </summary>
	Private Sub triangle14_5_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle14_5.MouseUpEvent
		If eventArgs.button = 2 Then
			triangle14_5.Visible = False
			triangle14_6.Visible = True
			triangle14_6.BringToFront()
			Exit Sub
		End If

		' The placement checks below run for any button but the right one.
		If eventArgs.button = 1 Then
			_mouseDown = False
		End If


		'trg1 pour valider que triangle14_5 est en position de triangle1, cest à dire qu'il a pu partir de 1 et il a été accepté.
		trg1 = 0
		' The flags are reset on every release because they still hold the result of the
		' previous drop. Each trg flag records acceptance by one placement case, and the trd
		' and trh flags turn on the second and third exercise rows.
		trd1 = 0
		trh1 = 0

		trg2 = 0
		trd2 = 0
		trh2 = 0

		trg3 = 0
		trd3 = 0
		trh3 = 0

		'on récupère les chiffres en haut à droite et haut à gauche
		chiffre1g = 6
		' chiffre1g, chiffre1d and chiffre1b are this tile's fixed numbers. Each exercise
		' pairs one of them with the number read from the matching neighbour edge.
		chiffre1d = 9
		chiffre1b = 6
		'triangle symétriquement par rapport à triangle1
		For a = 1 To 61
			' b takes 2, 4 and 6, so only even-suffixed tiles are candidate neighbours, and
			' triangle14_5 itself never matches here. Each of the 61 x 3 = 183 names is
			' compared with every control in Panel1.
			For b = 2 To 6 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls
					' Only tiles that are disabled and sit higher than socle1.Top minus one
					' tile height count. This handler disables a tile when it places it, so
					' tiles still down in the tray are skipped.
					If ctrl.Name = triangle Then
						'triangle au dessus des autres donc enabled = false and triangle14_5.top<triangle1_1.top-triangle1_1.height
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
							' Mid from position 9 strips the 8-character "triangle" prefix:
							' triangle3_4 gives "3_4", so couleur1 becomes "coul3_4d". The
							' length 12 only caps the copy.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'on recup le chiffre du triangle qui est à droite de triangle_2
							' couleur is read right after this call, so couleur1 must be set
							' first.
							couleur_triangle() 'on lance la substring couleur triangle
							'ce triangle doit avoir la ^meme couleur que triangle14_5 et avoir le bon chiffre donc couleur + chiffre 3
							If triangle14_5.Top - ctrl.Top <= 10 And triangle14_5.Top - ctrl.Top >= -10 And triangle14_5.Left - (ctrl.Left + 30) <= 10 And triangle14_5.Left - (ctrl.Left + 30) >= -10 Then 'attention se délie directement si triangle14_2<>couleur2

								'Chiffre associé à la couleur gauche=couleur3
								If couleur = 3 Or couleur = 4 Then 'on appelle la substring chiffrage si couleur 2 ou 4
									' Reached when the drop is within 10 px on both axes of
									' the cell 30 px right of ctrl. With ctrl at Left 100, Top
									' 200, any Left from 120 to 140 and Top from 190 to 210 is
									' accepted. An in-range neighbour with a colour other than
									' 3 or 4 sends the tile back to triangle14_2's position
									' and ends the handler, so no calculator opens and the
									' counter stays unchanged.
									chiffre = "coul" & Mid(triangle, 9, 12) & "d" 'on recup le chiffre du triangle qui est à droite de triangle_2

									' chiffre is set just before so that chiffrage works on
									' the same cell; its result is taken from chiffred on the
									' next line.
									chiffrage()

									chiffre2d = chiffred 'on récupère le chiffre qui est à gauche du triangle quil faudra donc supprimer
									' si triangle 1 accepme chiffre d de triangle 1 puis centrage de triangle 14, triangle14_5.left+30 et triangle14-5.top=triangle14_2.top
									triangle14_5.Top = ctrl.Top : triangle14_5.Left = ctrl.Left + 30 'on centre le triangle sur la cellule
									' Snapping onto the cell lets the later passes use exact
									' position equality. Disabling marks the tile as placed,
									' which is what the placed-tile tests in this handler look
									' for.
									triangle14_5.Enabled = False 'on remet triangle14_5 où il était au départ = activé

									' A later in-range tile in the same scan overwrites
									' chiffre2d and snaps the tile again.
									trg1 = 1		'validation du triangle14_5 à gauche sur une case partant de triangle1.

								Else : triangle14_5.Top = triangle14_2.Top : triangle14_5.Left = triangle14_2.Left : Exit Sub 'si triangle14_2.color=! couleur3 ou 4 alors triangle14_2.top et left ïnitial
								End If


							End If
						End If
					End If
				Next ctrl

			Next b
		Next a
		' Runs only after a snap, so the tile sits exactly on the grid. The neighbour to the
		' right must then be exactly 30 px over at the same Top.
		If trg1 = 1 Then 'suite des trois opérations si triangle14_5 a le droit à un déplacement
			'on part de triangle14_5 validé en position par rapport à triangle1 et on recherch la cellule triangle1_2 pour valider la dim 3
			For c = 1 To 61
				For d = 2 To 6 Step 2
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then

							If ctrl2.Enabled = False Then
								' The neighbour on the right is read on its "g" edge and needs
								' colour 2 or 4. A mismatch undoes the placement: the tile
								' goes back to triangle14_2's position, is enabled again and
								' the handler ends. So every touching edge must match, not
								' only the first one.
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'on recup le chiffre du triangle qui est à gauche de triangle2
								couleur_triangle() 'on lance la substring couleur triangle
								If triangle14_5.Left + 30 = ctrl2.Left And triangle14_5.Top = ctrl2.Top Then
									'appel substring chiffrage pour être sur d'avoir le bon chiffre dans chiffre g triangle14_5
									If couleur = 2 Or couleur = 4 Then
										'on appelle la substring chiffrage si couleur 2 ou 4
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g" 'on recup le chiffre du triangle qui est à gauche de triangle2


										chiffrage()

										'on récupère le chiffre du triangle2
										chiffre3g = chiffreg
										' trd1 turns on the second exercise row, pairing
										' chiffre3g with chiffre1d.
										trd1 = 1
									Else : triangle14_5.Top = triangle14_2.Top : triangle14_5.Left = triangle14_2.Left : triangle14_5.Enabled = True : Exit Sub 'si triangle14_2.color=! case3 ou 4 alors triangle14_2.top et left initial et triangle14_5 activé
									End If
								End If
							End If
						End If
					Next ctrl2
				Next d
			Next c
		End If

		' Same as above for the tile exactly 53 px below at the same Left. Its "h" edge must
		' show colour 1 or 4, and chiffre4h feeds the third row with chiffre1b.
		If trg1 = 1 Then 'suite à trg1=1 on vérifie que sous triangle14_5 à gauche et à droite nous n'avons pas de triangle
			For f = 1 To 61
				For g = 2 To 6 Step 2
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then

							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" 'on recup le chiffre du triangle qui est à gauche de triangle2
								couleur_triangle() 'on lance la substring couleur triangle
								If triangle14_5.Top + 53 = ctrl3.Top And triangle14_5.Left = ctrl3.Left Then
									'appel substring chiffrage pour être sur d'avoir le bon chiffre dans chiffre g triangle14_5
									If couleur = 1 Or couleur = 4 Then
										'on appelle la substring chiffrage si couleur 2 ou 4
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h" 'on recup le chiffre du triangle qui est à gauche de triangle2

										chiffrage()


										chiffre4h = chiffreh
										trh1 = 1
									Else : triangle14_5.Top = triangle14_2.Top : triangle14_5.Left = triangle14_2.Left : triangle14_5.Enabled = True : Exit Sub 'si triangle14_2.color=! case3 ou 4 alors triangle14_2.top et left initial et triangle14_5 activé
									End If
								End If
							End If
						End If
					Next ctrl3
				Next g
			Next f
		End If

		'on enlève triangle14_5 s'il roule sur un triangle activé
		For h = 1 To 61
			' i takes 1, 3 and 5, so this scan includes triangle14_5 itself, and the name test
			' below excludes it. Any other placed odd-suffixed tile at exactly the same Top
			' and Left means the cell is taken: the tile goes back, is enabled, and no
			' exercise opens and nothing is counted.
			For i = 1 To 5 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then

						If ctrl4.Enabled = False Then
							If triangle14_5.Top = ctrl4.Top And triangle14_5.Left = ctrl4.Left And ctrl4.Name <> "triangle14_5" Then 'on enlève triangle14_5 dès qu'il touche un triangle activé

								triangle14_5.Enabled = True
								triangle14_5.Top = triangle14_2.Top : triangle14_5.Left = triangle14_2.Left
								triangle14_5.Enabled = True : Exit Sub 'et tout le form activé
							End If
						End If
					End If
				Next ctrl4
			Next i
		Next h

		' Reached only when every touching neighbour matched. A new calculseul opens on each
		' accepted drop and is shown before its fields are filled.
		If trg1 = 1 Then 'on active les 3 calculettes
			Dim calcul As calculseul
			calcul = New calculseul
			calcul.Show()
			' operation 1 to 4 selects +, -, x and :. For subtraction and division the larger
			' number goes on top, so 6 and 9 give 9 - 6 and 9 : 6. Equal values take the Else
			' branch, which shows the same thing.
			If operation = 1 Then
				calcul.chiffre1.Text = CStr(chiffre2d)
				calcul.chiffre2.Text = CStr(chiffre1g)
				calcul.signe1.Text = "+"
			ElseIf operation = 2 Then 'on écrit la plus grande en haut pour la soustraction
				If chiffre2d > chiffre1g Then
					calcul.chiffre1.Text = CStr(chiffre2d)
					calcul.chiffre2.Text = CStr(chiffre1g)
				Else
					calcul.chiffre1.Text = CStr(chiffre1g)
					calcul.chiffre2.Text = CStr(chiffre2d)
				End If
				calcul.signe1.Text = "-"
			ElseIf operation = 3 Then 'on écrit aléatoirement les " facteurs en haut et en bas en multiplication
				Randomize()
				' Rnd is in [0, 1), so 2 * Rnd + 1 is in [1, 3), and Int gives 1 or 2 with
				' equal odds to choose which factor goes on top. Randomize reseeds from the
				' system timer.
				mul = Int((2 * Rnd()) + 1)
				If mul = 1 Then
					calcul.chiffre1.Text = CStr(chiffre2d)
					calcul.chiffre2.Text = CStr(chiffre1g)
				Else
					calcul.chiffre1.Text = CStr(chiffre1g)
					calcul.chiffre2.Text = CStr(chiffre2d)
				End If
				calcul.signe1.Text = "x"
			ElseIf operation = 4 Then ' on écrit le plus grand en haut pour la division
				If chiffre2d > chiffre1g Then
					calcul.chiffre1.Text = CStr(chiffre2d)
					calcul.chiffre2.Text = CStr(chiffre1g)
				Else
					calcul.chiffre1.Text = CStr(chiffre1g)
					calcul.chiffre2.Text = CStr(chiffre2d)
				End If
				calcul.signe1.Text = ":"
			End If
			If trd1 = 1 Then
				If operation = 1 Then
					calcul.chiffre3.Text = CStr(chiffre3g)
					calcul.chiffre4.Text = CStr(chiffre1d)
					calcul.signe2.Text = "+"
				ElseIf operation = 2 Then 'on écrit la plus grande en haut pour la soustraction
					If chiffre3g > chiffre1d Then
						calcul.chiffre3.Text = CStr(chiffre3g)
						calcul.chiffre4.Text = CStr(chiffre1d)
					Else
						calcul.chiffre3.Text = CStr(chiffre1d)
						calcul.chiffre4.Text = CStr(chiffre3g)
					End If
					calcul.signe2.Text = "-"
				ElseIf operation = 3 Then 'on écrit aléatoirement les " facteurs en haut et en bas en multiplication
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calcul.chiffre3.Text = CStr(chiffre3g)
						calcul.chiffre4.Text = CStr(chiffre1d)
					Else
						calcul.chiffre3.Text = CStr(chiffre1d)
						calcul.chiffre4.Text = CStr(chiffre3g)
					End If
					calcul.signe2.Text = "x"
				ElseIf operation = 4 Then ' on écrit le plus grand en haut pour la division
					If chiffre3g > chiffre1d Then
						calcul.chiffre3.Text = CStr(chiffre3g)
						calcul.chiffre4.Text = CStr(chiffre1d)
					Else
						calcul.chiffre3.Text = CStr(chiffre1d)
						calcul.chiffre4.Text = CStr(chiffre3g)
					End If
					calcul.signe2.Text = ":"
				End If
			End If
			If trh1 = 1 Then
				If operation = 1 Then
					calcul.chiffre5.Text = CStr(chiffre4h)
					calcul.chiffre6.Text = CStr(chiffre1b)
					calcul.signe3.Text = "+"
				ElseIf operation = 2 Then 'on écrit la plus grande en haut pour la soustraction
					If chiffre4h > chiffre1b Then
						calcul.chiffre5.Text = CStr(chiffre4h)
						calcul.chiffre6.Text = CStr(chiffre1b)
					Else
						calcul.chiffre5.Text = CStr(chiffre1b)
						calcul.chiffre6.Text = CStr(chiffre4h)
					End If
					calcul.signe3.Text = "-"
				ElseIf operation = 3 Then 'on écrit aléatoirement les " facteurs en haut et en bas en multiplication
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calcul.chiffre5.Text = CStr(chiffre4h)
						calcul.chiffre6.Text = CStr(chiffre1b)
					Else
						calcul.chiffre5.Text = CStr(chiffre1b)
						calcul.chiffre6.Text = CStr(chiffre4h)
					End If
					calcul.signe3.Text = "x"
				ElseIf operation = 4 Then ' on écrit le plus grand en haut pour la division
					If chiffre4h > chiffre1b Then
						calcul.chiffre5.Text = CStr(chiffre4h)
						calcul.chiffre6.Text = CStr(chiffre1b)
					Else
						calcul.chiffre5.Text = CStr(chiffre1b)
						calcul.chiffre6.Text = CStr(chiffre4h)
					End If
					calcul.signe3.Text = ":"
				End If
			End If
			' A missing neighbour fills its row with "/" and disables its answer box, so that
			' row cannot be answered.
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
			' total is disabled only when neither extra row is filled, leaving the first
			' exercise alone.
			If trd1 = 0 And trh1 = 0 Then
				calcul.total.Text = "/"
				calcul.total.Enabled = False
			End If
			' When chiffremultiple is 1, the m labels show nombrechiffre followed by " x"
			' beside each filled row. Rows blanked above get no label.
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

		' Reached only when the first pass found no in-range tile, since any in-range mismatch
		' there has already left the handler. This case places the tile 30 px left of a
		' neighbour and reads that neighbour's "g" edge, which needs colour 2 or 4. Row 1 then
		' pairs chiffre2g with chiffre1d.
		If trg1 = 0 Then 'triangle à droite sans triangle à gauche ou triangle14_5 au centre (on ne doit pas arriver ici car le compteur de triangle doit
			'verification que sous triangle14_5 à gauche et à droite nous n'avons pas de triangle pour accepter trg2, puis à droite pour accpeter trd2 puis enfin au dessous pour accepter trh2
			'verif trh2
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then

							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'on recup le chiffre du triangle qui est à droite de triangle_2

								couleur_triangle() 'on lance la substring couleur triangle
								'ce triangle doit avoir la ^meme couleur que triangle14_5 et avoir le bon chiffre donc couleur + chiffre 2
								If triangle14_5.Top - ctrl.Top <= 10 And triangle14_5.Top - ctrl.Top >= -10 And triangle14_5.Left - (ctrl.Left - 30) <= 10 And triangle14_5.Left - (ctrl.Left - 30) >= -10 Then 'attention se délie directement si triangle14_2<>couleur2
									'Chiffre associé à la couleur de gauche=couleur2
									If couleur = 2 Or couleur = 4 Then 'on appelle la substring chiffrage si couleur 2 ou 4
										chiffre = "coul" & Mid(triangle, 9, 12) & "g" 'on recup le chiffre du triangle qui est à droite de triangle_2

										chiffrage()

										chiffre2g = chiffreg 'on récupère le chiffre qui est à gauche du triangle quil faudra donc supprimer
										' si triangle 1 accepte chiffre 2 droit de triangle 1 puis centrage de triangle 14, triangle14_5.left-30 et triangle14-5.top=triangle14_2.top
										triangle14_5.Top = ctrl.Top : triangle14_5.Left = ctrl.Left - 30 'on centre le triangle sur la cellule
										triangle14_5.Enabled = False 'on remet triangle14_5 où il était au départ = activé

										trg2 = 1		'validation du triangle14_5 à gauche sur une case partant de triangle1.
										' gauche is set to 1 only in this placement case.
										gauche = 1

									Else : triangle14_5.Top = triangle14_2.Top : triangle14_5.Left = triangle14_2.Left : Exit Sub 'si triangle14_2.color=! couleur3 ou 4 alors triangle14_2.top et left ïnitial
									End If


								End If
							End If
						End If
					Next ctrl

				Next b
			Next a

			' Mirror of the right-hand pass. After the snap, a tile exactly 30 px left at the
			' same Top must show colour 3 or 4 on its "d" edge, and chiffre3d then pairs with
			' chiffre1g in row 2.
			If trg2 = 1 Then 'suite des trois opérations si triangle14_5 a le droit à un déplacement à gauche
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then

								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'on recup le chiffre du triangle qui est à gauche de triangle2
									couleur_triangle() 'on lance la substring couleur triangle
									If triangle14_5.Left - 30 = ctrl2.Left And triangle14_5.Top = ctrl2.Top Then
										'appel substring chiffrage pour être sur d'avoir le bon chiffre dans chiffre g triangle14_5
										If couleur = 3 Or couleur = 4 Then
											'on appelle la substring chiffrage si couleur 2 ou 4
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'on recup le chiffre du triangle qui est à gauche de triangle2

											chiffrage()


											'on récupère le chiffre du triangle2
											chiffre3d = chiffred
											trd2 = 1
										Else : triangle14_5.Top = triangle14_2.Top : triangle14_5.Left = triangle14_2.Left : triangle14_5.Enabled = True : Exit Sub 'si triangle14_2.color=! case3 ou 4 alors triangle14_2.top et left initial et triangle14_5 activé
										End If
									End If
								End If
							End If
						Next ctrl2
					Next d
				Next c
			End If

			' Same check below as in the first case, filling trh2 and chiffre4h.
			If trg2 = 1 Then 'suite à trg2=1 on vérifie que sous triangle14_5 à gauche et à droite nous n'avons pas de triangle
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then

								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" 'on recup le chiffre du triangle qui est à gauche de triangle2
									couleur_triangle() 'on lance la substring couleur triangle
									If triangle14_5.Top + 53 = ctrl3.Top And triangle14_5.Left = ctrl3.Left Then
										'appel substring chiffrage pour être sur d'avoir le bon chiffre dans chiffre g triangle14_5
										If couleur = 1 Or couleur = 4 Then
											'on appelle la substring chiffrage si couleur 2 ou 4
											chiffre = "coul" & Mid(triangle3, 9, 12) & "h" 'on recup le chiffre du triangle qui est à gauche de triangle2

											chiffrage()

											'on récupère le chiffre du triangle2
											chiffre4h = chiffreh
											trh2 = 1

										Else : triangle14_5.Top = triangle14_2.Top : triangle14_5.Left = triangle14_2.Left : triangle14_5.Enabled = True : Exit Sub 'si triangle14_2.color=! case3 ou 4 alors triangle14_2.top et left initial et triangle14_5 activé
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If

			'on enlève triangle14_5 s'il roule sur un triangle activé
			For h = 1 To 61
				' The overlap scan is repeated here because this case snaps the tile to a
				' different cell.
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then

							If ctrl4.Enabled = False Then
								If triangle14_5.Top = ctrl4.Top And triangle14_5.Left = ctrl4.Left And ctrl4.Name <> "triangle14_5" Then 'on enlève triangle14_5 dès qu'il touche un triangle activé

									triangle14_5.Enabled = True
									triangle14_5.Top = triangle14_2.Top : triangle14_5.Left = triangle14_2.Left
									triangle14_5.Enabled = True : Exit Sub 'et tout le form activé
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h

			' Same layout as the first calculator: row 1 uses chiffre2g and chiffre1d, and row
			' 2 uses chiffre3d and chiffre1g.
			If trg2 = 1 Then 'on active les 3 calculettes
				Dim calcul As calculseul
				calcul = New calculseul
				calcul.Show()
				If operation = 1 Then
					calcul.chiffre1.Text = CStr(chiffre2g)
					calcul.chiffre2.Text = CStr(chiffre1d)
					calcul.signe1.Text = "+"
				ElseIf operation = 2 Then 'on écrit la plus grande en haut pour la soustraction
					If chiffre2g > chiffre1d Then
						calcul.chiffre1.Text = CStr(chiffre2g)
						calcul.chiffre2.Text = CStr(chiffre1d)
					Else
						calcul.chiffre1.Text = CStr(chiffre1d)
						calcul.chiffre2.Text = CStr(chiffre2g)
					End If
					calcul.signe1.Text = "-"
				ElseIf operation = 3 Then 'on écrit aléatoirement les " facteurs en haut et en bas en multiplication
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calcul.chiffre1.Text = CStr(chiffre2g)
						calcul.chiffre2.Text = CStr(chiffre1d)
					Else
						calcul.chiffre1.Text = CStr(chiffre1d)
						calcul.chiffre2.Text = CStr(chiffre2g)
					End If
					calcul.signe1.Text = "x"
				ElseIf operation = 4 Then ' on écrit le plus grand en haut pour la division
					If chiffre2g > chiffre1d Then
						calcul.chiffre1.Text = CStr(chiffre2g)
						calcul.chiffre2.Text = CStr(chiffre1d)
					Else
						calcul.chiffre1.Text = CStr(chiffre1d)
						calcul.chiffre2.Text = CStr(chiffre2g)
					End If
					calcul.signe1.Text = ":"
				End If
				If trd2 = 1 Then
					If operation = 1 Then
						calcul.chiffre3.Text = CStr(chiffre3d)
						calcul.chiffre4.Text = CStr(chiffre1g)
						calcul.signe2.Text = "+"
					ElseIf operation = 2 Then 'on écrit la plus grande en haut pour la soustraction
						If chiffre3d > chiffre1g Then
							calcul.chiffre3.Text = CStr(chiffre3d)
							calcul.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul.chiffre3.Text = CStr(chiffre1g)
							calcul.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul.signe2.Text = "-"
					ElseIf operation = 3 Then 'on écrit aléatoirement les " facteurs en haut et en bas en multiplication
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calcul.chiffre3.Text = CStr(chiffre3d)
							calcul.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul.chiffre3.Text = CStr(chiffre1g)
							calcul.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul.signe2.Text = "x"
					ElseIf operation = 4 Then ' on écrit le plus grand en haut pour la division
						If chiffre3d > chiffre1g Then
							calcul.chiffre3.Text = CStr(chiffre3d)
							calcul.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul.chiffre3.Text = CStr(chiffre1g)
							calcul.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul.signe2.Text = ":"
					End If
				End If
				If trh2 = 1 Then
					If operation = 1 Then
						calcul.chiffre5.Text = CStr(chiffre4h)
						calcul.chiffre6.Text = CStr(chiffre1b)
						calcul.signe3.Text = "+"
					ElseIf operation = 2 Then 'on écrit la plus grande en haut pour la soustraction
						If chiffre4h > chiffre1b Then
							calcul.chiffre5.Text = CStr(chiffre4h)
							calcul.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul.chiffre5.Text = CStr(chiffre1b)
							calcul.chiffre6.Text = CStr(chiffre4h)
						End If
						calcul.signe3.Text = "-"
					ElseIf operation = 3 Then 'on écrit aléatoirement les " facteurs en haut et en bas en multiplication
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calcul.chiffre5.Text = CStr(chiffre4h)
							calcul.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul.chiffre5.Text = CStr(chiffre1b)
							calcul.chiffre6.Text = CStr(chiffre4h)
						End If
						calcul.signe3.Text = "x"
					ElseIf operation = 4 Then ' on écrit le plus grand en haut pour la division
						If chiffre4h > chiffre1b Then
							calcul.chiffre5.Text = CStr(chiffre4h)
							calcul.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul.chiffre5.Text = CStr(chiffre1b)
							calcul.chiffre6.Text = CStr(chiffre4h)
						End If
						calcul.signe3.Text = ":"
					End If
				End If
				If trd2 = 0 Then
					calcul.chiffre3.Text = "/"
					calcul.chiffre4.Text = "/"
					calcul.resultat2.Text = "/"
					calcul.resultat2.Enabled = False
				End If
				If trh2 = 0 Then
					calcul.chiffre5.Text = "/"
					calcul.chiffre6.Text = "/"
					calcul.resultat3.Text = "/"
					calcul.resultat3.Enabled = False
				End If
				If trd2 = 0 And trh2 = 0 Then
					calcul.total.Text = "/"
					calcul.total.Enabled = False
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

		' This case is tried only when neither side case placed the tile, and it looks for the
		' neighbour one row below. The drop is accepted when Top is within 10 px of ctrl.Top -
		' 53 and Left is within 10 px of ctrl.Left. With ctrl at Top 253, Left 100, a Top from
		' 190 to 210 and a Left from 90 to 110 are accepted, and the tile snaps to 200, 100.
		' The neighbour's "h" edge must show colour 1 or 4, and chiffre2h pairs with chiffre1b
		' in row 1.
		If trg1 = 0 And trg2 = 0 Then 'triangle14_5 triangle14_2 = couleur1 (ou 4, cad couleur2 ou couleur3) on active triangle12_5 (ou triangle 14_4 à la place abandonnée de calculer le total en
			'verification que sous triangle14_5 à gauche et à droite nous n'avons pas de triangle pour accepter trg3, puis à droite pour accpeter trd3 puis enfin au dessous pour accepter trh3

			'verification que sous triangle14_5 à gauche et à droite nous n'avons pas de triangle ou triangle14_5 au centre pour accepter trg2, puis à droite ou triangle14_5 au centre pour accpeter trd2 puis enfin au dessous ou triangle14_5 au centre pour accepter trh3
			'verification que sous triangle14_5 à gauche et à droite nous n'avons pas de triangle ou triangle14_5 au centre pour accepter trg3, puis à droite ou triangle14_5 au centre pour accpeter trd3 puis enfin au dessous ou triangle14_5 au centre pour accepter trh3
			'verif trh3 on utilise comme pour trh2 couleur 1
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then

							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "h" 'on recup le chiffre du triangle qui est à droite de triangle_2

								couleur_triangle() 'on lance la substring couleur triangle
								'ce triangle doit avoir la ^meme couleur que triangle14_5 et avoir le bon chiffre donc couleur + chiffre 3
								If triangle14_5.Top - ctrl.Top + 53 <= 10 And triangle14_5.Top - ctrl.Top + 53 >= -10 And triangle14_5.Left - ctrl.Left <= 10 And triangle14_5.Left - ctrl.Left >= -10 Then 'attention se délie directement si triangle14_2<>couleur2
									'Chiffre associé à la couleur haut = couleur 1 inférieur ou  4 si couleur triangle14_2 = couleur 4
									If couleur = 1 Or couleur = 4 Then 'on appelle la substring chiffrage si couleur 2 ou 4
										chiffre = "coul" & Mid(triangle, 9, 12) & "h" 'on recup le chiffre du triangle qui est à droite de triangle_2

										chiffrage()

										chiffre2h = chiffreh 'on récupère le chiffre qui est à gauche du triangle quil faudra donc supprimer
										' si triangle 1 accepte chiffre 2 inférieur puis centrage de triangle 14, triangle14_5.left et triangle14-5.top=triangle14_2.top-53
										triangle14_5.Top = ctrl.Top - 53 : triangle14_5.Left = ctrl.Left 'on centre le triangle sur la cellule
										triangle14_5.Enabled = False 'on remet triangle14_5 où il était au départ = activé

										trg3 = 1		'validation du triangle14_5 à gauche sur une case partant de triangle1.

									Else : triangle14_5.Top = triangle14_2.Top : triangle14_5.Left = triangle14_2.Left : Exit Sub 'si triangle14_2.color=! couleur3 ou 4 alors triangle14_2.top et left ïnitial
									End If


								End If
							End If
						End If
					Next ctrl

				Next b
			Next a

			' After the snap, a tile exactly 30 px left with colour 3 or 4 on its "d" edge
			' sets trd3 and chiffre3d.
			If trg3 = 1 Then 'suite des trois opérations si triangle14_5 a le droit à un déplacement à gauche
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then

								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'on recup le chiffre du triangle qui est à gauche de triangle2
									couleur_triangle() 'on lance la substring couleur triangle
									If triangle14_5.Left - 30 = ctrl2.Left And triangle14_5.Top = ctrl2.Top Then
										'appel substring chiffrage pour être sur d'avoir le bon chiffre dans chiffre g triangle14_5
										If couleur = 3 Or couleur = 4 Then
											'on appelle la substring chiffrage si couleur 2 ou 4
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'on recup le chiffre du triangle qui est à gauche de triangle2

											chiffrage()

											'on récupère le chiffre du triangle2
											chiffre3d = chiffred
											trd3 = 1
										Else : triangle14_5.Top = triangle14_2.Top : triangle14_5.Left = triangle14_2.Left : triangle14_5.Enabled = True : Exit Sub 'si triangle14_2.color=! case3 ou 4 alors triangle14_2.top et left initial et triangle14_5 activé
										End If
									End If
								End If
							End If
						Next ctrl2
					Next d
				Next c
			End If

			' A tile exactly 30 px right needs colour 2 or 4 on its "g" edge. A match sets
			' trd3 and stores chiffre3g.
			If trg3 = 1 Then 'suite à trg3=1 on vérifie que sous triangle14_5 à gauche et à droite nous n'avons pas de triangle
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then

								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" 'on recup le chiffre du triangle qui est à gauche de triangle2
									couleur_triangle() 'on lance la substring couleur triangle
									If triangle14_5.Left + 30 = ctrl3.Left And triangle14_5.Top = ctrl3.Top Then
										'appel substring chiffrage pour être sur d'avoir le bon chiffre dans chiffre g triangle14_5
										If couleur = 2 Or couleur = 4 Then
											'on appelle la substring chiffrage si couleur 2 ou 4
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g" 'on recup le chiffre du triangle qui est à gauche de triangle2

											chiffrage()

											'on récupère le chiffre du triangle2
											chiffre3g = chiffreg
											trd3 = 1
										Else : triangle14_5.Top = triangle14_2.Top : triangle14_5.Left = triangle14_2.Left : triangle14_5.Enabled = True : Exit Sub 'si triangle14_2.color=! case3 ou 4 alors triangle14_2.top et left initial et triangle14_5 activé
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If

			'on enlève triangle14_5 s'il roule sur un triangle activé
			For h = 1 To 61
				' Same overlap scan, run against the cell this case snapped to.
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then

							If ctrl4.Enabled = False Then
								If triangle14_5.Top = ctrl4.Top And triangle14_5.Left = ctrl4.Left And ctrl4.Name <> "triangle14_5" Then 'on enlève triangle14_5 dès qu'il touche un triangle activé

									triangle14_5.Enabled = True
									triangle14_5.Top = triangle14_2.Top : triangle14_5.Left = triangle14_2.Left
									triangle14_5.Enabled = True : Exit Sub 'et tout le form activé
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h

			' Row 1 uses chiffre2h and chiffre1b, and row 2 uses chiffre3d and chiffre1g.
			If trg3 = 1 Then 'on active les 3 calculettes
				Dim calcul As calculseul
				calcul = New calculseul
				calcul.Show()
				If operation = 1 Then
					calcul.chiffre1.Text = CStr(chiffre2h)
					calcul.chiffre2.Text = CStr(chiffre1b)
					calcul.signe1.Text = "+"
				ElseIf operation = 2 Then 'on écrit la plus grande en haut pour la soustraction
					If chiffre2h > chiffre1b Then
						calcul.chiffre1.Text = CStr(chiffre2h)
						calcul.chiffre2.Text = CStr(chiffre1b)
					Else
						calcul.chiffre1.Text = CStr(chiffre1b)
						calcul.chiffre2.Text = CStr(chiffre2h)
					End If
					calcul.signe1.Text = "-"
				ElseIf operation = 3 Then 'on écrit aléatoirement les " facteurs en haut et en bas en multiplication
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calcul.chiffre1.Text = CStr(chiffre2h)
						calcul.chiffre2.Text = CStr(chiffre1b)
					Else
						calcul.chiffre1.Text = CStr(chiffre1b)
						calcul.chiffre2.Text = CStr(chiffre2h)
					End If
					calcul.signe1.Text = "x"
				ElseIf operation = 4 Then ' on écrit le plus grand en haut pour la division
					If chiffre2h > chiffre1b Then
						calcul.chiffre1.Text = CStr(chiffre2h)
						calcul.chiffre2.Text = CStr(chiffre1b)
					Else
						calcul.chiffre1.Text = CStr(chiffre1b)
						calcul.chiffre2.Text = CStr(chiffre2h)
					End If
					calcul.signe1.Text = ":"
				End If
				If trd3 = 1 Then
					If operation = 1 Then
						calcul.chiffre3.Text = CStr(chiffre3d)
						calcul.chiffre4.Text = CStr(chiffre1g)
						calcul.signe2.Text = "+"
					ElseIf operation = 2 Then 'on écrit la plus grande en haut pour la soustraction
						If chiffre3d > chiffre1g Then
							calcul.chiffre3.Text = CStr(chiffre3d)
							calcul.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul.chiffre3.Text = CStr(chiffre1g)
							calcul.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul.signe2.Text = "-"
					ElseIf operation = 3 Then 'on écrit aléatoirement les " facteurs en haut et en bas en multiplication
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calcul.chiffre3.Text = CStr(chiffre3d)
							calcul.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul.chiffre3.Text = CStr(chiffre1g)
							calcul.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul.signe2.Text = "x"
					ElseIf operation = 4 Then ' on écrit le plus grand en haut pour la division
						If chiffre3d > chiffre1g Then
							calcul.chiffre3.Text = CStr(chiffre3d)
							calcul.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul.chiffre3.Text = CStr(chiffre1g)
							calcul.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul.signe2.Text = ":"
					End If
				End If
				If trh3 = 1 Then
					If operation = 1 Then
						calcul.chiffre5.Text = CStr(chiffre4h)
						calcul.chiffre6.Text = CStr(chiffre1b)
						calcul.signe3.Text = "+"
					ElseIf operation = 2 Then 'on écrit la plus grande en haut pour la soustraction
						If chiffre4h > chiffre1b Then
							calcul.chiffre5.Text = CStr(chiffre4h)
							calcul.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul.chiffre5.Text = CStr(chiffre1b)
							calcul.chiffre6.Text = CStr(chiffre4h)
						End If
						calcul.signe3.Text = "-"
					ElseIf operation = 3 Then 'on écrit aléatoirement les " facteurs en haut et en bas en multiplication
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calcul.chiffre5.Text = CStr(chiffre4h)
							calcul.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul.chiffre5.Text = CStr(chiffre1b)
							calcul.chiffre6.Text = CStr(chiffre4h)
						End If
						calcul.signe3.Text = "x"
					ElseIf operation = 4 Then ' on écrit le plus grand en haut pour la division
						If chiffre4h > chiffre1b Then
							calcul.chiffre5.Text = CStr(chiffre4h)
							calcul.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul.chiffre5.Text = CStr(chiffre1b)
							calcul.chiffre6.Text = CStr(chiffre4h)
						End If
						calcul.signe3.Text = ":"
					End If
				End If
				If trd3 = 0 Then
					calcul.chiffre3.Text = "/"
					calcul.chiffre4.Text = "/"
					calcul.resultat2.Text = "/"
					calcul.resultat2.Enabled = False
				End If
				If trh3 = 0 Then
					calcul.chiffre5.Text = "/"
					calcul.chiffre6.Text = "/"
					calcul.resultat3.Text = "/"
					calcul.resultat3.Enabled = False
				End If
				If trd3 = 0 And trh3 = 0 Then
					calcul.total.Text = "/"
					calcul.total.Enabled = False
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

		' The counter rises by one per accepted drop, whichever case placed the tile. Rejected
		' drops have already left the handler and never get here.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = CStr(compteurtriangle)
		End If


		'on désactive si un triangle14_5 ne peux pas venir en position de travail et reprise du top et left initial
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			' No case placed the tile, so it returns to triangle14_2's position. Enabled is
			' left as it is because no pass disabled the tile during this call.
			triangle14_5.Top = triangle14_2.Top : triangle14_5.Left = triangle14_2.Left
		End If
	End Sub
End Class
