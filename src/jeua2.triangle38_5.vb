Option Strict Off
Option Explicit On
Partial Public Class jeua2
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Drop handler for triangle38_5. It tries three snap spots in turn: right of a placed tile,
	''' left of one, then above one. The first spot that fits fixes the tile, checks its other edges
	''' against exact neighbours and opens one calculseul window. If no spot fits, the tile goes
	''' back to where triangle38_2 sits.
	''' </summary>
	Private Sub triangle38_5_MouseUpEvent(eventSender As System.Object, eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_5.MouseUpEvent
		' Button 1 is the left button and 2 the right. The placement logic below does not run after
		' a right release.
		Dim Button As Short = eventArgs.button
		If Button = 2 Then
			triangle38_5.Visible = False
			triangle38_6.Visible = True
			triangle38_6.BringToFront()
			Exit Sub
		End If
		If Button = 1 Then
			_mouseDown = False
		End If
		trg1 = 0 'triangle booléen gauche
		trd1 = 0 'triangle booléen droite
		trh1 = 0 'triangle booléen haut
		trg2 = 0 'triangle booléen gauche
		trd2 = 0 'triangle booléen droite
		trh2 = 0 'triangle booléen haut
		trg3 = 0 'triangle booléen gauche
		trd3 = 0 'triangle booléen droite
		trh3 = 0 'triangle booléen haut
		' These are the numbers on this tile's own edges. chiffre1g faces a neighbour's "d" edge,
		' chiffre1d a "g" edge and chiffre1b an "h" edge.
		chiffre1g = 4
		chiffre1d = 8
		chiffre1b = 9
		Dim calcul1 As calculseul
		Dim calcul2 As calculseul
		Dim calcul3 As calculseul
		'original triangle gauche et / ou droite (couples)
		For a = 1 To 61
			For b = 2 To 6 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' Enabled = False is what marks a tile as placed, and every search in this
						' handler only looks at disabled tiles. The Top test keeps tiles still on
						' the stand (socle1) out of the snap targets.
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
							'determination de la couleur
							couleur1 = ("coul" & Mid(triangle, 9, 12) & "d")
							Call couleur_triangle()
							'triangle proche ? si le statut est "déjà collé" ou non
							If (triangle38_5.Top - ctrl.Top <= 10 And triangle38_5.Top - ctrl.Top >= -10 And triangle38_5.Left - (ctrl.Left + 30) <= 10 And triangle38_5.Left - (ctrl.Left + 30) >= -10) Then
								'si le triangle déplacé est prêt du triangle stop
								If couleur = 3 Or couleur = 4 Then
									'déterminer le chiffre du triangle déplacé
									chiffre = ("coul" & Mid(triangle, 9, 12) & "d")
									Call chiffrage()
									chiffre2d = chiffred
									'coller au triangle stop
									triangle38_5.Top = ctrl.Top
									triangle38_5.Left = ctrl.Left + 30
									'rendre le triangle déplacé non déplacable
									triangle38_5.Enabled = False
									trg1 = 1 'triangle booléen en mélange droite Or gauche
								Else
									' On rejection the tile returns to triangle38_2's position.
									' Enabled is left alone because the tile has not been fixed
									' yet, and no counter or window changes.
									triangle38_5.Top = triangle38_2.Top
									triangle38_5.Left = triangle38_2.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next ctrl
			Next b
		Next a
		'si une colonne simple à droite est choisie 
		If trg1 = 1 Then
			'original triangle gauche et / ou droite (suivants)
			For c = 1 To 61
				For d = 2 To 6 Step 2
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								'determination de la couleur
								couleur1 = ("coul" & Mid(triangle2, 9, 12) & "g")
								Call couleur_triangle()
								'triangle proche ? si le statut est "déjà collé" ou non
								If (triangle38_5.Left + 30 = ctrl2.Left And triangle38_5.Top = ctrl2.Top) Then
									'si le triangle déplacé est prêt du triangle stop
									If couleur = 2 Or couleur = 4 Then
										'déterminer le chiffre du triangle déplacé
										chiffre = ("coul" & Mid(triangle2, 9, 12) & "g")
										Call chiffrage()
										chiffre3g = chiffreg
										trd1 = 1 'triangle en mélange
									Else
										' The snap disabled the tile, so it must be enabled again
										' here or it could no longer be dragged.
										triangle38_5.Top = triangle38_2.Top
										triangle38_5.Left = triangle38_2.Left
										triangle38_5.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl2
				Next d
			Next c
		End If
		If trg1 = 1 Then
			'original triangle gauche et / ou droite (suivants)
			For f = 1 To 61
				For g = 2 To 6 Step 2
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								'determination de la couleur
								couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
								Call couleur_triangle()
								'triangle proche ? si le statut est "déjà collé" ou non
								If (triangle38_5.Top + 53 = ctrl3.Top And triangle38_5.Left = ctrl3.Left) Then
									'si le triangle déplacé est prêt du triangle stop
									If couleur = 1 Or couleur = 4 Then
										'déterminer le chiffre du triangle déplacé
										chiffre = ("coul" & Mid(triangle3, 9, 12) & "h")
										Call chiffrage()
										chiffre4h = chiffreh
										trh1 = 1 'triangle en mélange
									Else
										triangle38_5.Top = triangle38_2.Top
										triangle38_5.Left = triangle38_2.Left
										triangle38_5.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl3
				Next g
			Next f
		End If
		'tout les triangles sont bien positionnés ("enabled") sauf
		For h = 1 To 61 'colonne ; 1 rangee
			For i = 1 To 5 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						'identification du triangle à déplacer
						If ctrl4.Enabled = False Then
							If triangle38_5.Top = ctrl4.Top And triangle38_5.Left = ctrl4.Left And (ctrl4.Name) <> "triangle38_5" Then
								'délocalisation du triangle à déplacer (stop)
								triangle38_5.Enabled = True
								triangle38_5.Top = triangle38_2.Top
								triangle38_5.Left = triangle38_2.Left
								triangle38_5.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next ctrl4
			Next i
		Next h
		'si une colonne simple à gauche est choisie 
		If trg1 = 1 Then
			' One new calculseul window is opened per accepted drop. Row 1 always holds the
			' snapped pair; rows 2 and 3 hold the side and lower neighbours when found.
			calcul1 = New calculseul
			calcul1.Show()
			If operation = 1 Then
				calcul1.chiffre1.Text = CStr(chiffre2d)
				calcul1.chiffre2.Text = CStr(chiffre1g)
				calcul1.signe1.Text = "+"
			ElseIf operation = 2 Then
				' The larger number goes first so the subtraction never goes below zero, e.g. 3
				' against 4 is shown as "4 - 3". On a tie the order makes no difference.
				If chiffre2d > chiffre1g Then
					calcul1.chiffre1.Text = CStr(chiffre2d)
					calcul1.chiffre2.Text = CStr(chiffre1g)
				Else
					calcul1.chiffre1.Text = CStr(chiffre1g)
					calcul1.chiffre2.Text = CStr(chiffre2d)
				End If
				calcul1.signe1.Text = "-"
			ElseIf operation = 3 Then
				' Int(2 * Rnd() + 1) is 1 or 2 because Rnd is in [0, 1). It only picks which
				' factor is written first. Randomize reseeds from the system timer on each call.
				Randomize()
				mul = Int((2 * Rnd()) + 1)
				If mul = 1 Then
					calcul1.chiffre1.Text = CStr(chiffre2d)
					calcul1.chiffre2.Text = CStr(chiffre1g)
				Else
					calcul1.chiffre1.Text = CStr(chiffre1g)
					calcul1.chiffre2.Text = CStr(chiffre2d)
				End If
				calcul1.signe1.Text = "x"
			ElseIf operation = 4 Then
				' Division also writes the larger number first, e.g. 8 and 4 give "8 : 4".
				If chiffre2d > chiffre1g Then
					calcul1.chiffre1.Text = CStr(chiffre2d)
					calcul1.chiffre2.Text = CStr(chiffre1g)
				Else
					calcul1.chiffre1.Text = CStr(chiffre1g)
					calcul1.chiffre2.Text = CStr(chiffre2d)
				End If
				calcul1.signe1.Text = ":"
			End If
			
			If trd1 = 1 Then
				If operation = 1 Then
					calcul1.chiffre3.Text = CStr(chiffre3g)
					calcul1.chiffre4.Text = CStr(chiffre1d)
					calcul1.signe2.Text = "+"
				ElseIf operation = 2 Then
					If chiffre3g > chiffre1d Then
						calcul1.chiffre3.Text = CStr(chiffre3g)
						calcul1.chiffre4.Text = CStr(chiffre1d)
					Else
						calcul1.chiffre3.Text = CStr(chiffre1d)
						calcul1.chiffre4.Text = CStr(chiffre3g)
					End If
					calcul1.signe2.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calcul1.chiffre3.Text = CStr(chiffre3g)
						calcul1.chiffre4.Text = CStr(chiffre1d)
					Else
						calcul1.chiffre3.Text = CStr(chiffre1d)
						calcul1.chiffre4.Text = CStr(chiffre3g)
					End If
					calcul1.signe2.Text = "x"
				ElseIf operation = 4 Then
					If chiffre3g > chiffre1d Then
						calcul1.chiffre3.Text = CStr(chiffre3g)
						calcul1.chiffre4.Text = CStr(chiffre1d)
					Else
						calcul1.chiffre3.Text = CStr(chiffre1d)
						calcul1.chiffre4.Text = CStr(chiffre3g)
					End If
					calcul1.signe2.Text = ":"
				End If
			End If
			
			If trh1 = 1 Then
				If operation = 1 Then
					calcul1.chiffre5.Text = CStr(chiffre4h)
					calcul1.chiffre6.Text = CStr(chiffre1b)
					calcul1.signe3.Text = "+"
				ElseIf operation = 2 Then
					If chiffre4h > chiffre1b Then
						calcul1.chiffre5.Text = CStr(chiffre4h)
						calcul1.chiffre6.Text = CStr(chiffre1b)
					Else
						calcul1.chiffre5.Text = CStr(chiffre1b)
						calcul1.chiffre6.Text = CStr(chiffre4h)
					End If
					calcul1.signe3.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calcul1.chiffre5.Text = CStr(chiffre4h)
						calcul1.chiffre6.Text = CStr(chiffre1b)
					Else
						calcul1.chiffre5.Text = CStr(chiffre1b)
						calcul1.chiffre6.Text = CStr(chiffre4h)
					End If
					calcul1.signe3.Text = "x"
				ElseIf operation = 4 Then
					If chiffre4h > chiffre1b Then
						calcul1.chiffre5.Text = CStr(chiffre4h)
						calcul1.chiffre6.Text = CStr(chiffre1b)
					Else
						calcul1.chiffre5.Text = CStr(chiffre1b)
						calcul1.chiffre6.Text = CStr(chiffre4h)
					End If
					calcul1.signe3.Text = ":"
				End If
			End If
			' Rows with no matched neighbour show "/" and have their answer box disabled. The
			' total is only usable when at least one more row besides row 1 is filled.
			If trd1 = 0 Then
				calcul1.chiffre3.Text = "/"
				calcul1.chiffre4.Text = "/"
				calcul1.resultat2.Text = "/"
				calcul1.resultat2.Enabled = False
			End If
			If trh1 = 0 Then
				calcul1.chiffre5.Text = "/"
				calcul1.chiffre6.Text = "/"
				calcul1.resultat3.Text = "/"
				calcul1.resultat3.Enabled = False
			End If
			If trd1 = 0 And trh1 = 0 Then
				calcul1.total.Text = "/"
				calcul1.total.Enabled = False
			End If
			' With chiffremultiple = 1 each filled operand gets nombrechiffre & " x" as a prefix,
			' e.g. 3 gives "3 x".
			If chiffremultiple = 1 Then
				calcul1.m1.Text = CStr(nombrechiffre) & " x"
				calcul1.m2.Text = CStr(nombrechiffre) & " x"
				If trd1 = 1 Then
					calcul1.m3.Text = CStr(nombrechiffre) & " x"
					calcul1.m4.Text = CStr(nombrechiffre) & " x"
				End If
				If trh1 = 1 Then
					calcul1.m5.Text = CStr(nombrechiffre) & " x"
					calcul1.m6.Text = CStr(nombrechiffre) & " x"
				End If
			End If
		End If
		
		'si une colonne simple à droite est choisie 
		If trg1 = 0 Then
			' This is reached only when no right-of snap happened. It is the same test mirrored:
			' the spot 30 pixels to the left of a placed tile, reading that tile's "g" edge.
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								'determination de la couleur
								couleur1 = ("coul" & Mid(triangle, 9, 12) & "g")
								Call couleur_triangle()
								'triangle proche ? si le statut est "déjà collé" ou non
								If (triangle38_5.Top - ctrl.Top <= 10 And triangle38_5.Top - ctrl.Top >= -10 And triangle38_5.Left - (ctrl.Left - 30) <= 10 And triangle38_5.Left - (ctrl.Left - 30) >= -10) Then
									'si le triangle déplacé est prêt du triangle stop
									If couleur = 2 Or couleur = 4 Then
										'déterminer le chiffre du triangle déplacé
										chiffre = ("coul" & Mid(triangle, 9, 12) & "g")
										Call chiffrage()
										chiffre2g = chiffreg
										'coller au triangle stop
										triangle38_5.Top = ctrl.Top
										triangle38_5.Left = ctrl.Left - 30
										'rendre le triangle déplacé non déplacable
										triangle38_5.Enabled = False
										trg2 = 1 'triangle booléen en mélange droite Or gauche
										' gauche is set only by this left-of snap and is not
										' cleared at the top of this handler.
										gauche = 1
									Else
										triangle38_5.Top = triangle38_2.Top
										triangle38_5.Left = triangle38_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			'si une colonne simple à gauche est choisie 
			If trg2 = 1 Then
				'original triangle gauche et / ou droite (suivants)
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								' The exact neighbour here is 30 pixels to the left, and its "d"
								' edge is paired with chiffre1g.
								If ctrl2.Enabled = False Then
									'determination de la couleur
									couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
									Call couleur_triangle()
									'triangle proche ? si le statut est "déjà collé" ou non
									If (triangle38_5.Left - 30 = ctrl2.Left And triangle38_5.Top = ctrl2.Top) Then
										'si le triangle déplacé est prêt du triangle stop
										If couleur = 3 Or couleur = 4 Then
											'déterminer le chiffre du triangle déplacé
											chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
											Call chiffrage()
											chiffre3d = chiffred
											trd2 = 1 'triangle en mélange
										Else
											triangle38_5.Top = triangle38_2.Top
											triangle38_5.Left = triangle38_2.Left
											triangle38_5.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl2
					Next d
				Next c
			End If
			If trg2 = 1 Then
				'original triangle gauche et / ou droite (suivants)
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									'determination de la couleur
									couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
									Call couleur_triangle()
									'triangle proche ? si le statut est "déjà collé" ou non
									If (triangle38_5.Top + 53 = ctrl3.Top And triangle38_5.Left = ctrl3.Left) Then
										'si le triangle déplacé est prêt du triangle stop
										If couleur = 1 Or couleur = 4 Then
											'déterminer le chiffre du triangle déplacé
											chiffre = ("coul" & Mid(triangle3, 9, 12) & "h")
											Call chiffrage()
											chiffre4h = chiffreh
											trh2 = 1 'triangle en mélange
										Else
											triangle38_5.Top = triangle38_2.Top
											triangle38_5.Left = triangle38_2.Left
											triangle38_5.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If
			'tout les triangles sont bien positionnés ("enabled") sauf
			For h = 1 To 61 'colonne ; 
				For i = 1 To 5 Step 2 'rangee
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							'identification du triangle à déplacer
							If ctrl4.Enabled = False Then
								If triangle38_5.Top = ctrl4.Top And triangle38_5.Left = ctrl4.Left And (ctrl4.Name) <> "triangle38_5" Then
									'délocalisation du triangle à déplacer (stop)
									triangle38_5.Enabled = True
									triangle38_5.Top = triangle38_2.Top
									triangle38_5.Left = triangle38_2.Left
									triangle38_5.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h
			'si une colonne simple à gauche est choisie 
			If trg2 = 1 Then
				calcul2 = New calculseul
				calcul2.Show()
				If operation = 1 Then
					calcul2.chiffre1.Text = CStr(chiffre2g)
					calcul2.chiffre2.Text = CStr(chiffre1d)
					calcul2.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2g > chiffre1d Then
						calcul2.chiffre1.Text = CStr(chiffre2g)
						calcul2.chiffre2.Text = CStr(chiffre1d)
					Else
						calcul2.chiffre1.Text = CStr(chiffre1d)
						calcul2.chiffre2.Text = CStr(chiffre2g)
					End If
					calcul2.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calcul2.chiffre1.Text = CStr(chiffre2g)
						calcul2.chiffre2.Text = CStr(chiffre1d)
					Else
						calcul2.chiffre1.Text = CStr(chiffre1d)
						calcul2.chiffre2.Text = CStr(chiffre2g)
					End If
					calcul2.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2g > chiffre1d Then
						calcul2.chiffre1.Text = CStr(chiffre2g)
						calcul2.chiffre2.Text = CStr(chiffre1d)
					Else
						calcul2.chiffre1.Text = CStr(chiffre1d)
						calcul2.chiffre2.Text = CStr(chiffre2g)
					End If
					calcul2.signe1.Text = ":"
				End If
				
				If trd2 = 1 Then
					If operation = 1 Then
						calcul2.chiffre3.Text = CStr(chiffre3d)
						calcul2.chiffre4.Text = CStr(chiffre1g)
						calcul2.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							calcul2.chiffre3.Text = CStr(chiffre3d)
							calcul2.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul2.chiffre3.Text = CStr(chiffre1g)
							calcul2.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul2.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calcul2.chiffre3.Text = CStr(chiffre3d)
							calcul2.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul2.chiffre3.Text = CStr(chiffre1g)
							calcul2.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul2.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							calcul2.chiffre3.Text = CStr(chiffre3d)
							calcul2.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul2.chiffre3.Text = CStr(chiffre1g)
							calcul2.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul2.signe2.Text = ":"
					End If
				End If
				
				If trh2 = 1 Then
					If operation = 1 Then
						calcul2.chiffre5.Text = CStr(chiffre4h)
						calcul2.chiffre6.Text = CStr(chiffre1b)
						calcul2.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4h > chiffre1b Then
							calcul2.chiffre5.Text = CStr(chiffre4h)
							calcul2.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul2.chiffre5.Text = CStr(chiffre1b)
							calcul2.chiffre6.Text = CStr(chiffre4h)
						End If
						calcul2.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calcul2.chiffre5.Text = CStr(chiffre4h)
							calcul2.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul2.chiffre5.Text = CStr(chiffre1b)
							calcul2.chiffre6.Text = CStr(chiffre4h)
						End If
						calcul2.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4h > chiffre1b Then
							calcul2.chiffre5.Text = CStr(chiffre4h)
							calcul2.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul2.chiffre5.Text = CStr(chiffre1b)
							calcul2.chiffre6.Text = CStr(chiffre4h)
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
					calcul2.m1.Text = CStr(nombrechiffre) & " x"
					calcul2.m2.Text = CStr(nombrechiffre) & " x"
					If trd2 = 1 Then
						calcul2.m3.Text = CStr(nombrechiffre) & " x"
						calcul2.m4.Text = CStr(nombrechiffre) & " x"
					End If
					If trh2 = 1 Then
						calcul2.m5.Text = CStr(nombrechiffre) & " x"
						calcul2.m6.Text = CStr(nombrechiffre) & " x"
					End If
				End If
			End If
			
		End If
		' This last option is tried only when neither side snap fitted. It places the tile above a
		' placed one, within ±10 pixels of the spot 53 pixels higher on the same Left. That tile's
		' "h" edge is paired with chiffre1b.
		If trg1 = 0 And trg2 = 0 Then
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								'determination de la couleur
								couleur1 = ("coul" & Mid(triangle, 9, 12) & "h")
								Call couleur_triangle()
								'triangle proche ? si le statut est "déjà collé" ou non
								If (triangle38_5.Top - ctrl.Top + 53 <= 10 And triangle38_5.Top - ctrl.Top + 53 >= -10 And triangle38_5.Left - ctrl.Left <= 10 And triangle38_5.Left - ctrl.Left >= -10) Then
									'si le triangle déplacé est prêt du triangle stop
									If couleur = 1 Or couleur = 4 Then
										'déterminer le chiffre du triangle déplacé
										chiffre = ("coul" & Mid(triangle, 9, 12) & "h")
										Call chiffrage()
										chiffre2h = chiffreh
										'coller au triangle stop
										triangle38_5.Top = ctrl.Top - 53
										triangle38_5.Left = ctrl.Left
										'rendre le triangle déplacé non déplacable
										triangle38_5.Enabled = False
										trg3 = 1 'triangle booléen en mélange droite Or gauche
									Else
										triangle38_5.Top = triangle38_2.Top
										triangle38_5.Left = triangle38_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			'si une colonne simple au milieu est choisie 
			If trg3 = 1 Then
				'original triangle gauche et / ou droite (suivants)
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									'determination de la couleur
									couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
									Call couleur_triangle()
									'triangle proche ? si le statut est "déjà collé" ou non
									If (triangle38_5.Left - 30 = ctrl2.Left And triangle38_5.Top = ctrl2.Top) Then
										'si le triangle déplacé est prêt du triangle stop
										If couleur = 3 Or couleur = 4 Then
											'déterminer le chiffre du triangle déplacé
											chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
											Call chiffrage()
											chiffre3d = chiffred
											trd3 = 1 'triangle en mélange
										Else
											triangle38_5.Top = triangle38_2.Top
											triangle38_5.Left = triangle38_2.Left
											triangle38_5.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl2
					Next d
				Next c
			End If
			If trg3 = 1 Then
				'original triangle gauche et / ou droite (suivants)
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									'determination de la couleur
									couleur1 = ("coul" & Mid(triangle3, 9, 12) & "g")
									Call couleur_triangle()
									'triangle proche ? si le statut est "déjà collé" ou non
									If (triangle38_5.Left + 30 = ctrl3.Left And triangle38_5.Top = ctrl3.Top) Then
										'si le triangle déplacé est prêt du triangle stop
										If couleur = 2 Or couleur = 4 Then
											'déterminer le chiffre du triangle déplacé
											chiffre = ("coul" & Mid(triangle3, 9, 12) & "g")
											Call chiffrage()
											chiffre3g = chiffreg
											trd3 = 1 'triangle en mélange
										Else
											triangle38_5.Top = triangle38_2.Top
											triangle38_5.Left = triangle38_2.Left
											triangle38_5.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If
			'tout les triangles sont bien positionnés ("enabled") sauf
			For h = 1 To 61 'colonne ; 1 rangee
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							'identification du triangle à déplacer
							If ctrl4.Enabled = False Then
								If triangle38_5.Top = ctrl4.Top And triangle38_5.Left = ctrl4.Left And (ctrl4.Name) <> "triangle38_5" Then
									'délocalisation du triangle à déplacer (stop)
									triangle38_5.Enabled = True
									triangle38_5.Top = triangle38_2.Top
									triangle38_5.Left = triangle38_2.Left
									triangle38_5.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h
			'si une colonne simple à gauche est choisie 
			If trg3 = 1 Then
				calcul3 = New calculseul
				calcul3.Show()
				If operation = 1 Then
					calcul3.chiffre1.Text = CStr(chiffre2h)
					calcul3.chiffre2.Text = CStr(chiffre1b)
					calcul3.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2h > chiffre1b Then
						calcul3.chiffre1.Text = CStr(chiffre2h)
						calcul3.chiffre2.Text = CStr(chiffre1b)
					Else
						calcul3.chiffre1.Text = CStr(chiffre1b)
						calcul3.chiffre2.Text = CStr(chiffre2h)
					End If
					calcul3.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calcul3.chiffre1.Text = CStr(chiffre2h)
						calcul3.chiffre2.Text = CStr(chiffre1b)
					Else
						calcul3.chiffre1.Text = CStr(chiffre1b)
						calcul3.chiffre2.Text = CStr(chiffre2h)
					End If
					calcul3.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2h > chiffre1b Then
						calcul3.chiffre1.Text = CStr(chiffre2h)
						calcul3.chiffre2.Text = CStr(chiffre1b)
					Else
						calcul3.chiffre1.Text = CStr(chiffre1b)
						calcul3.chiffre2.Text = CStr(chiffre2h)
					End If
					calcul3.signe1.Text = ":"
				End If
				
				If trd3 = 1 Then
					If operation = 1 Then
						calcul3.chiffre3.Text = CStr(chiffre3d)
						calcul3.chiffre4.Text = CStr(chiffre1g)
						calcul3.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							calcul3.chiffre3.Text = CStr(chiffre3d)
							calcul3.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul3.chiffre3.Text = CStr(chiffre1g)
							calcul3.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul3.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calcul3.chiffre3.Text = CStr(chiffre3d)
							calcul3.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul3.chiffre3.Text = CStr(chiffre1g)
							calcul3.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul3.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							calcul3.chiffre3.Text = CStr(chiffre3d)
							calcul3.chiffre4.Text = CStr(chiffre1g)
						Else
							calcul3.chiffre3.Text = CStr(chiffre1g)
							calcul3.chiffre4.Text = CStr(chiffre3d)
						End If
						calcul3.signe2.Text = ":"
					End If
				End If
				
				If trh3 = 1 Then
					If operation = 1 Then
						calcul3.chiffre5.Text = CStr(chiffre4h)
						calcul3.chiffre6.Text = CStr(chiffre1b)
						calcul3.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4h > chiffre1b Then
							calcul3.chiffre5.Text = CStr(chiffre4h)
							calcul3.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul3.chiffre5.Text = CStr(chiffre1b)
							calcul3.chiffre6.Text = CStr(chiffre4h)
						End If
						calcul3.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calcul3.chiffre5.Text = CStr(chiffre4h)
							calcul3.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul3.chiffre5.Text = CStr(chiffre1b)
							calcul3.chiffre6.Text = CStr(chiffre4h)
						End If
						calcul3.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4h > chiffre1b Then
							calcul3.chiffre5.Text = CStr(chiffre4h)
							calcul3.chiffre6.Text = CStr(chiffre1b)
						Else
							calcul3.chiffre5.Text = CStr(chiffre1b)
							calcul3.chiffre6.Text = CStr(chiffre4h)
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
					calcul3.m1.Text = CStr(nombrechiffre) & " x"
					calcul3.m2.Text = CStr(nombrechiffre) & " x"
					If trd3 = 1 Then
						calcul3.m3.Text = CStr(nombrechiffre) & " x"
						calcul3.m4.Text = CStr(nombrechiffre) & " x"
					End If
					If trh3 = 1 Then
						calcul3.m5.Text = CStr(nombrechiffre) & " x"
						calcul3.m6.Text = CStr(nombrechiffre) & " x"
					End If
				End If
			End If
			
		End If
		' The counter only moves when a snap held through every check. Each Exit Sub above leaves
		' it unchanged.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = CStr(compteurtriangle)
		End If
		' With no snap at all, the tile goes back to triangle38_2's position. It stays draggable
		' because Enabled was never cleared on this path.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle38_5.Top = triangle38_2.Top
			triangle38_5.Left = triangle38_2.Left
		End If
	End Sub
End Class
