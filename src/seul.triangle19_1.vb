' Lets a drag-and-drop puzzle piece snap onto pieces already placed in Panel1, then opens a
' calculseul form filled with the arithmetic drills for that placement. On mouse release the
' handler tries three placements in turn: to the right of a placed piece, to its left, then above
' it. Each placement checks side colours through couleur_triangle and reads numbers through
' chiffrage. State passes through shared fields (couleur1/couleur,
' chiffre/chiffred/chiffreg/chiffreh, the tr* flags and operation). triangle19_2 serves as the
' home position that the piece returns to whenever a placement is refused.
Option Strict Off
Option Explicit On
Partial Public Class seul
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Runs after a drag ends. A successful snap disables triangle19_1, fills one new calculseul
	''' form and increments the placed-piece counter. Any refused check sends the piece back to
	''' triangle19_2's Top/Left and leaves through Exit Sub, so no form is opened and the counter
	''' does not change.
	''' </summary>
	Private Sub triangle19_1_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle19_1.MouseUpEvent
		' At most one of these three is used per release, because the second and third placement
		' passes run only when the earlier ones set no tr*g flag.
		Dim recopie1 As calculseul
		Dim recopie2 As calculseul
		Dim recopie3 As calculseul
		
		' The right button swaps this piece for triangle19_2. The snap logic below does not run
		' after a right release.
		If eventArgs.button = 2 Then
			' The piece is hidden rather than moved, and its position is left as it was.
			triangle19_1.Visible = False
			triangle19_2.Visible = True
			triangle19_2.BringToFront()
			Exit Sub
		End If
		
		' Only the left button clears the drag flag; releases of other buttons still go through
		' the snap tests below.
		If eventArgs.button = 1 Then
			_mouseDown = False
		End If
		
		'On ramène l'aire à 0
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		
		'Pour trouver le tas où est posé le triangle
		'On cherche le triangle du socle qui se trouve en dessous du triangle manipulé sans que le triangle manipulé touche de socle (test sur la valeur 10 sur le côté gauche du socle pour tous les triangles petits ou grands)
		
		chiffre1g = 9
		' chiffre1g, chiffre1d and chiffre1b are the fixed second operands paired with the numbers
		' read from the neighbours. chiffre1g goes with a d side, chiffre1d with a g side, and
		' chiffre1b with an h side.
		chiffre1d = 2
		chiffre1b = 2
		
		' Builds every candidate name from 61 numbers and the even suffixes 2, 4 and 6, giving 183
		' names. Each name is compared with every control in Panel1, so the cost grows with 183
		' times the control count. Names that match no control are skipped.
		For a = 1 To 61 'Triangles supérieurs (petits)
			For b = 2 To 6 Step 2 'Triangles inférieurs (grands)
				' Mid(triangle, 9, 12) takes everything after the 8-character "triangle" prefix.
				' For "triangle19_2" it yields "19_2", so couleur1 becomes "coul19_2d".
				triangle = "triangle" & a & "_" & b
				'Parcours de la collection
				For	Each ctrl In Panel1.Controls
					'Si le nom du triangle cliqué est : "triangle(a)_(b)"
					If ctrl.Name = triangle Then
						
						'Si le triangle n'est pas disponible et qu'il est au dessus du socle
						If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
							'Récupération de sa couleur et exploitation de son numéro
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							' The code reads the outcome from couleur once this call returns. Here
							' couleur = 2 or 4 accepts the candidate's d side. Any other value
							' rejects the drop, but only when the piece also lies inside the
							' tolerance window below.
							couleur_triangle()
							
							'Si le triangle manipulé est à + ou - 10 pixels du triangle disponible
							If triangle19_1.Top - ctrl.Top <= 10 And triangle19_1.Top - ctrl.Top >= -10 And triangle19_1.Left - (ctrl.Left + 30) <= 10 And triangle19_1.Left - (ctrl.Left + 30) >= -10 Then
								
								'Si la couleur renvoyée est celle de la couleur du triangle on déchiffre, on le confirme, on signale, on bloque, on sort
								If couleur = 2 Or couleur = 4 Then
									' chiffre names the same d side that was colour-checked. The
									' number that chiffrage produces is read back from chiffred.
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									chiffrage()
									chiffre2d = chiffred
									' Snaps exactly onto the slot 30 px right of the candidate.
									' For example, with ctrl at Top 100 and Left 200 and the piece
									' released at Top 105 and Left 236, both offsets (5 and 6)
									' fall within ±10, so the piece lands at Top 100 and Left 230.
									triangle19_1.Top = ctrl.Top
									triangle19_1.Left = ctrl.Left + 30
									triangle19_1.Enabled = False
									trg1 = 1
								Else
									' A wrong colour sends the piece home immediately. The loops
									' are left through Exit Sub, so no other candidate is tried.
									triangle19_1.Top = triangle19_2.Top
									triangle19_1.Left = triangle19_2.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next ctrl
			Next b
		Next a
		' Runs only after a right-hand snap. Any disabled piece lying exactly 30 px further right
		' must show a g colour of 3 or 4. Equality is exact here because the piece has already
		' been snapped onto the grid.
		If trg1 = 1 Then
			For c = 1 To 61
				For d = 2 To 6 Step 2
					triangle2 = "triangle" & c & "_" & d
					For	Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							' Unlike the first search, this one has no height limit relative to
							' socle1.
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								
								' If no disabled piece sits in this slot, trd1 stays 0 and the
								' second drill row is blanked later.
								If triangle19_1.Left + 30 = ctrl2.Left And triangle19_1.Top = ctrl2.Top Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										' Rejecting a neighbour has to undo the Enabled = False
										' set during the snap, or the piece would stay locked at
										' home.
										triangle19_1.Top = triangle19_2.Top
										triangle19_1.Left = triangle19_2.Left
										triangle19_1.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl2
				Next d
			Next c
		End If
		' This checks the slot 53 px directly below the snapped piece. A piece there must show an
		' h colour of 1 or 4, and its number is stored in chiffre4h.
		If trg1 = 1 Then
			For f = 1 To 61
				For g = 2 To 6 Step 2
					triangle3 = "triangle" & f & "_" & g
					For	Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								couleur_triangle()
								
								' The value 53 is the vertical spacing used by every placement.
								' The third pass moves the piece to ctrl.Top - 53.
								If triangle19_1.Top + 53 = ctrl3.Top And triangle19_1.Left = ctrl3.Left Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
										chiffrage()
										chiffre4h = chiffreh
										trh1 = 1
									Else
										triangle19_1.Top = triangle19_2.Top
										triangle19_1.Left = triangle19_2.Left
										triangle19_1.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl3
				Next g
			Next f
		End If
		
		' Uses the odd suffixes 1, 3 and 5, so it checks overlap with the other family of pieces.
		' If the snap landed exactly on a disabled one, other than triangle19_1 itself, the piece
		' is re-enabled and sent home.
		For h = 1 To 61
			For i = 1 To 5 Step 2
				triangle4 = "triangle" & h & "_" & i
				For	Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							' This test compares exact coordinates, so it only catches a piece
							' that the snap above moved onto an occupied grid slot.
							If triangle19_1.Top = ctrl4.Top And triangle19_1.Left = ctrl4.Left And ctrl4.Name <> "triangle19_1" Then
								triangle19_1.Enabled = True
								triangle19_1.Top = triangle19_2.Top
								triangle19_1.Left = triangle19_2.Left
								triangle19_1.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next ctrl4
			Next i
		Next h
		
		' Each drill form gets up to three rows. Row 1 always pairs the snapped side with its
		' fixed operand. Rows 2 and 3 come from the right and bottom neighbours.
		If trg1 = 1 Then
			recopie1 = New calculseul
			recopie1.Show()
			' Timer2 and valide.Text = "1" are set before the form's fields are filled. What they
			' trigger is handled elsewhere in the class.
			Timer2.Enabled = True
			
			valide.Text = "1"
			' The value of operation picks the operator shown on the form: 1 gives "+", 2 gives
			' "-", 3 gives "x" and 4 gives ":".
			If operation = 1 Then 'Addition
				recopie1.chiffre1.Text = chiffre2d
				recopie1.chiffre2.Text = chiffre1g
				recopie1.signe1.Text = "+"
			ElseIf operation = 2 Then 'Soustraction
				' For subtraction and division the larger value is written first. For example,
				' with chiffre2d = 5 and chiffre1g = 9, row 1 reads 9 - 5.
				If chiffre2d > chiffre1g Then
					recopie1.chiffre1.Text = chiffre2d
					recopie1.chiffre2.Text = chiffre1g
				Else
					recopie1.chiffre1.Text = chiffre1g
					recopie1.chiffre2.Text = chiffre2d
				End If
				recopie1.signe1.Text = "-"
			ElseIf operation = 3 Then 'Multiplication
				Randomize()
				' Rnd returns a value in [0, 1), so Int(2 * Rnd + 1) is 1 or 2 with equal chance.
				' This randomly swaps the order of the two factors. Randomize reseeds the
				' generator from the timer on every call.
				mul = Int(2 * Rnd + 1)
				If mul = 1 Then
					recopie1.chiffre1.Text = chiffre2d
					recopie1.chiffre2.Text = chiffre1g
				Else
					recopie1.chiffre1.Text = chiffre1g
					recopie1.chiffre2.Text = chiffre2d
				End If
				recopie1.signe1.Text = "x"
			ElseIf operation = 4 Then 'Division
				If chiffre2d > chiffre1g Then
					recopie1.chiffre1.Text = chiffre2d
					recopie1.chiffre2.Text = chiffre1g
				Else
					recopie1.chiffre1.Text = chiffre1g
					recopie1.chiffre2.Text = chiffre2d
				End If
				recopie1.signe1.Text = ":"
			End If
			' This row is filled only when the right-hand neighbour matched. Otherwise it is
			' overwritten with "/" further down.
			If trd1 = 1 Then
				If operation = 1 Then 'Addition
					recopie1.chiffre3.Text = chiffre3g
					recopie1.chiffre4.Text = chiffre1d
					recopie1.signe2.Text = "+"
				ElseIf operation = 2 Then 'Soustraction
					If chiffre3g > chiffre1d Then
						recopie1.chiffre3.Text = chiffre3g
						recopie1.chiffre4.Text = chiffre1d
					Else
						recopie1.chiffre3.Text = chiffre1d
						recopie1.chiffre4.Text = chiffre3g
					End If
					recopie1.signe2.Text = "-"
				ElseIf operation = 3 Then 'Multiplication
					Randomize()
					mul = Int(2 * Rnd + 1)
					If mul = 1 Then
						recopie1.chiffre3.Text = chiffre3g
						recopie1.chiffre4.Text = chiffre1d
					Else
						recopie1.chiffre3.Text = chiffre1d
						recopie1.chiffre4.Text = chiffre3g
					End If
					recopie1.signe2.Text = "x"
				ElseIf operation = 4 Then 'Division
					If chiffre3g > chiffre1d Then
						recopie1.chiffre3.Text = chiffre3g
						recopie1.chiffre4.Text = chiffre1d
					Else
						recopie1.chiffre3.Text = chiffre1d
						recopie1.chiffre4.Text = chiffre3g
					End If
					recopie1.signe2.Text = ":"
				End If
			End If
			
			If trh1 = 1 Then
				If operation = 1 Then 'Addition
					recopie1.chiffre5.Text = chiffre4h
					recopie1.chiffre6.Text = chiffre1b
					recopie1.signe3.Text = "+"
				ElseIf operation = 2 Then 'Soustraction
					If chiffre4h > chiffre1b Then
						recopie1.chiffre5.Text = chiffre4h
						recopie1.chiffre6.Text = chiffre1b
					Else
						recopie1.chiffre5.Text = chiffre1b
						recopie1.chiffre6.Text = chiffre4h
					End If
					recopie1.signe3.Text = "-"
				ElseIf operation = 3 Then 'Multiplication
					Randomize()
					mul = Int(2 * Rnd + 1)
					If mul = 1 Then
						recopie1.chiffre5.Text = chiffre4h
						recopie1.chiffre6.Text = chiffre1b
					Else
						recopie1.chiffre5.Text = chiffre1b
						recopie1.chiffre6.Text = chiffre4h
					End If
					recopie1.signe3.Text = "x"
				ElseIf operation = 4 Then 'Division
					If chiffre4h > chiffre1b Then
						recopie1.chiffre5.Text = chiffre4h
						recopie1.chiffre6.Text = chiffre1b
					Else
						recopie1.chiffre5.Text = chiffre1b
						recopie1.chiffre6.Text = chiffre4h
					End If
					recopie1.signe3.Text = ":"
				End If
			End If
			' Missing neighbours are shown as "/" and their answer boxes are disabled, so the form
			' asks only for rows that exist.
			If trd1 = 0 Then
				recopie1.chiffre3.Text = "/"
				recopie1.chiffre4.Text = "/"
				recopie1.resultat2.Text = "/"
				recopie1.resultat2.Enabled = False
			End If
			If trh1 = 0 Then
				recopie1.chiffre5.Text = "/"
				recopie1.chiffre6.Text = "/"
				recopie1.resultat3.Text = "/"
				recopie1.resultat3.Enabled = False
			End If
			' The total box is disabled only when row 1 stands alone.
			If trd1 = 0 And trh1 = 0 Then
				recopie1.total.Text = "/"
				recopie1.total.Enabled = False
			End If
			
			' When chiffremultiple is 1, each operand label present on the form is prefixed with
			' nombrechiffre and " x". Rows without a neighbour get no prefix.
			If chiffremultiple = 1 Then
				recopie1.m1.Text = (nombrechiffre) & " x"
				recopie1.m2.Text = (nombrechiffre) & " x"
				If trd1 = 1 Then
					recopie1.m3.Text = (nombrechiffre) & " x"
					recopie1.m4.Text = (nombrechiffre) & " x"
				End If
				If trh1 = 1 Then
					recopie1.m5.Text = (nombrechiffre) & " x"
					recopie1.m6.Text = (nombrechiffre) & " x"
				End If
			End If
			
		End If
		
		' This is the second placement: the piece goes to the left of a placed piece. It runs only
		' if the right-hand placement did not snap. It repeats the first pass with mirrored
		' offsets and the g side (colour 3 or 4).
		If trg1 = 0 Then
			For a = 1 To 61 'Triangles supérieurs (petits)
				For b = 2 To 6 Step 2 'Triangles inférieurs (grands)
					triangle = "triangle" & a & "_" & b
					'Parcours de la collection
					For	Each ctrl In Panel1.Controls
						'Si le nom du triangle cliqué est : "triangle(a)_(b)"
						If ctrl.Name = triangle Then
							
							'Si le triangle n'est pas disponible et qu'il est au dessus du socle
							If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
								'Récupération de sa couleur et exploitation de son numéro
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								' The tolerance window below is centred on ctrl.Left - 30 rather
								' than ctrl.Left + 30.
								couleur_triangle()
								
								'Si le triangle manipulé est à + ou - 10 pixels du triangle disponible
								If triangle19_1.Top - ctrl.Top <= 10 And triangle19_1.Top - ctrl.Top >= -10 And triangle19_1.Left - (ctrl.Left - 30) <= 10 And triangle19_1.Left - (ctrl.Left - 30) >= -10 Then
									
									'Si la couleur renvoyée est celle de la couleur du triangle on déchiffre, on le confirme, on signale, on bloque, on sort
									If couleur = 3 Or couleur = 4 Then
										' The g side is read through chiffreg and stored in
										' chiffre2g, which row 1 later pairs with chiffre1d.
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										chiffre2g = chiffreg
										triangle19_1.Top = ctrl.Top
										triangle19_1.Left = ctrl.Left - 30
										triangle19_1.Enabled = False
										trg2 = 1
										' gauche records that the left placement was used. Nothing
										' in this method reads it again.
										gauche = 1
									Else
										triangle19_1.Top = triangle19_2.Top
										triangle19_1.Left = triangle19_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			' After a left snap, the neighbour further left at Left - 30 must show a d colour of 2
			' or 4. Its number is paired with chiffre1g in row 2.
			If trg2 = 1 Then
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For	Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									
									' Equality works here because triangle19_1 was set to
									' ctrl.Left - 30 exactly during the snap.
									If triangle19_1.Left - 30 = ctrl2.Left And triangle19_1.Top = ctrl2.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle19_1.Top = triangle19_2.Top
											triangle19_1.Left = triangle19_2.Left
											triangle19_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl2
					Next d
				Next c
			End If
			' The bottom neighbour check is the same as in the first pass: same slot, same
			' colours, and it writes the same chiffre4h.
			If trg2 = 1 Then
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For	Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
									couleur_triangle()
									
									If triangle19_1.Top + 53 = ctrl3.Top And triangle19_1.Left = ctrl3.Left Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
											chiffrage()
											chiffre4h = chiffreh
											trh2 = 1
										Else
											triangle19_1.Top = triangle19_2.Top
											triangle19_1.Left = triangle19_2.Left
											triangle19_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If
			
			' Same overlap guard as in the first pass. It runs even when trg2 is 0; in that case
			' the piece was not moved by this pass.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For	Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle19_1.Top = ctrl4.Top And triangle19_1.Left = ctrl4.Left And ctrl4.Name <> "triangle19_1" Then
									triangle19_1.Enabled = True
									triangle19_1.Top = triangle19_2.Top
									triangle19_1.Left = triangle19_2.Left
									triangle19_1.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h
			
			' Fills a separate form, recopie2, with the same rules as recopie1. Row 1 uses
			' chiffre2g and chiffre1d, and row 2 uses chiffre3d and chiffre1g.
			If trg2 = 1 Then
				recopie2 = New calculseul
				recopie2.Show()
				Timer2.Enabled = True
				
				valide.Text = "1"
				If operation = 1 Then 'Addition
					' The larger-first ordering below follows the same rule as in recopie1,
					' applied to these operands.
					recopie2.chiffre1.Text = chiffre2g
					recopie2.chiffre2.Text = chiffre1d
					recopie2.signe1.Text = "+"
				ElseIf operation = 2 Then 'Soustraction
					If chiffre2g > chiffre1d Then
						recopie2.chiffre1.Text = chiffre2g
						recopie2.chiffre2.Text = chiffre1d
					Else
						recopie2.chiffre1.Text = chiffre1d
						recopie2.chiffre2.Text = chiffre2g
					End If
					recopie2.signe1.Text = "-"
				ElseIf operation = 3 Then 'Multiplication
					Randomize()
					mul = Int(2 * Rnd + 1)
					If mul = 1 Then
						recopie2.chiffre1.Text = chiffre2g
						recopie2.chiffre2.Text = chiffre1d
					Else
						recopie2.chiffre1.Text = chiffre1d
						recopie2.chiffre2.Text = chiffre2g
					End If
					recopie2.signe1.Text = "x"
				ElseIf operation = 4 Then 'Division
					If chiffre2g > chiffre1d Then
						recopie2.chiffre1.Text = chiffre2g
						recopie2.chiffre2.Text = chiffre1d
					Else
						recopie2.chiffre1.Text = chiffre1d
						recopie2.chiffre2.Text = chiffre2g
					End If
					recopie2.signe1.Text = ":"
				End If
				' This row exists only when the left-hand neighbour matched.
				If trd2 = 1 Then
					If operation = 1 Then 'Addition
						recopie2.chiffre3.Text = chiffre3d
						recopie2.chiffre4.Text = chiffre1g
						recopie2.signe2.Text = "+"
					ElseIf operation = 2 Then 'Soustraction
						If chiffre3d > chiffre1g Then
							recopie2.chiffre3.Text = chiffre3d
							recopie2.chiffre4.Text = chiffre1g
						Else
							recopie2.chiffre3.Text = chiffre1g
							recopie2.chiffre4.Text = chiffre3d
						End If
						recopie2.signe2.Text = "-"
					ElseIf operation = 3 Then 'Multiplication
						Randomize()
						mul = Int(2 * Rnd + 1)
						If mul = 1 Then
							recopie2.chiffre3.Text = chiffre3d
							recopie2.chiffre4.Text = chiffre1g
						Else
							recopie2.chiffre3.Text = chiffre1g
							recopie2.chiffre4.Text = chiffre3d
						End If
						recopie2.signe2.Text = "x"
					ElseIf operation = 4 Then 'Division
						If chiffre3d > chiffre1g Then
							recopie2.chiffre3.Text = chiffre3d
							recopie2.chiffre4.Text = chiffre1g
						Else
							recopie2.chiffre3.Text = chiffre1g
							recopie2.chiffre4.Text = chiffre3d
						End If
						recopie2.signe2.Text = ":"
					End If
				End If
				
				If trh2 = 1 Then
					If operation = 1 Then 'Addition
						recopie2.chiffre5.Text = chiffre4h
						recopie2.chiffre6.Text = chiffre1b
						recopie2.signe3.Text = "+"
					ElseIf operation = 2 Then 'Soustraction
						If chiffre4h > chiffre1b Then
							recopie2.chiffre5.Text = chiffre4h
							recopie2.chiffre6.Text = chiffre1b
						Else
							recopie2.chiffre5.Text = chiffre1b
							recopie2.chiffre6.Text = chiffre4h
						End If
						recopie2.signe3.Text = "-"
					ElseIf operation = 3 Then 'Multiplication
						Randomize()
						mul = Int(2 * Rnd + 1)
						If mul = 1 Then
							recopie2.chiffre5.Text = chiffre4h
							recopie2.chiffre6.Text = chiffre1b
						Else
							recopie2.chiffre5.Text = chiffre1b
							recopie2.chiffre6.Text = chiffre4h
						End If
						recopie2.signe3.Text = "x"
					ElseIf operation = 4 Then 'Division
						If chiffre4h > chiffre1b Then
							recopie2.chiffre5.Text = chiffre4h
							recopie2.chiffre6.Text = chiffre1b
						Else
							recopie2.chiffre5.Text = chiffre1b
							recopie2.chiffre6.Text = chiffre4h
						End If
						recopie2.signe3.Text = ":"
					End If
				End If
				
				If trd2 = 0 Then
					recopie2.chiffre3.Text = "/"
					recopie2.chiffre4.Text = "/"
					recopie2.resultat2.Text = "/"
					recopie2.resultat2.Enabled = False
				End If
				If trh2 = 0 Then
					recopie2.chiffre5.Text = "/"
					recopie2.chiffre6.Text = "/"
					recopie2.resultat3.Text = "/"
					recopie2.resultat3.Enabled = False
				End If
				If trd2 = 0 And trh2 = 0 Then
					recopie2.total.Text = "/"
					recopie2.total.Enabled = False
				End If
				
				If chiffremultiple = 1 Then
					recopie2.m1.Text = (nombrechiffre) & " x"
					recopie2.m2.Text = (nombrechiffre) & " x"
					If trd2 = 1 Then
						recopie2.m3.Text = (nombrechiffre) & " x"
						recopie2.m4.Text = (nombrechiffre) & " x"
					End If
					If trh2 = 1 Then
						recopie2.m5.Text = (nombrechiffre) & " x"
						recopie2.m6.Text = (nombrechiffre) & " x"
					End If
				End If
				
			End If
		End If
		
		' This is the third placement: the piece goes directly above a placed piece, using the
		' candidate's h side (colour 1 or 4). It runs only when neither side placement succeeded.
		If trg1 = 0 And trg2 = 0 Then
			For a = 1 To 61 'Triangles supérieurs (petits)
				For b = 2 To 6 Step 2 'Triangles inférieurs (grands)
					triangle = "triangle" & a & "_" & b
					'Parcours de la collection
					For	Each ctrl In Panel1.Controls
						'Si le nom du triangle cliqué est : "triangle(a)_(b)"
						If ctrl.Name = triangle Then
							
							'Si le triangle n'est pas disponible et qu'il est au dessus du socle
							If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
								'Récupération de sa couleur et exploitation de son numéro
								couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
								' The vertical offset adds 53 because the target slot is 53 px
								' above the candidate. For example, with ctrl.Top = 300 and the
								' piece at Top 250, 250 - 300 + 53 = 3 is within ±10, so the piece
								' snaps to Top 247.
								couleur_triangle()
								
								'Si le triangle manipulé est à + ou - 10 pixels du triangle disponible
								If triangle19_1.Top - ctrl.Top + 53 <= 10 And triangle19_1.Top - ctrl.Top + 53 >= -10 And triangle19_1.Left - ctrl.Left <= 10 And triangle19_1.Left - ctrl.Left >= -10 Then
									
									'Si la couleur renvoyée est celle de la couleur du triangle on déchiffre, on le confirme, on signale, on bloque, on sort
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "h"
										chiffrage()
										chiffre2h = chiffreh
										' Horizontal alignment is the same Left, with no 30 px
										' shift, unlike the side placements.
										triangle19_1.Top = ctrl.Top - 53
										triangle19_1.Left = ctrl.Left
										triangle19_1.Enabled = False
										trg3 = 1
									Else
										triangle19_1.Top = triangle19_2.Top
										triangle19_1.Left = triangle19_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			' After an upward snap, a disabled piece at Left - 30 on the same row must show a d
			' colour of 2 or 4. Its number goes into chiffre3d.
			If trg3 = 1 Then
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For	Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									
									' A mismatch here re-enables the piece and sends it home, as
									' in the other neighbour checks.
									If triangle19_1.Left - 30 = ctrl2.Left And triangle19_1.Top = ctrl2.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle19_1.Top = triangle19_2.Top
											triangle19_1.Left = triangle19_2.Left
											triangle19_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl2
					Next d
				Next c
			End If
			' This checks the neighbour on the right at Left + 30 using its g side (colour 3 or
			' 4). It also sets trd3, so either side neighbour enables row 2.
			If trg3 = 1 Then
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For	Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()
									
									' In this pass both side slots are checked, because the
									' vertical placement has no fixed direction.
									If triangle19_1.Left + 30 = ctrl3.Left And triangle19_1.Top = ctrl3.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											chiffrage()
											chiffre3g = chiffreg
											trd3 = 1
										Else
											triangle19_1.Top = triangle19_2.Top
											triangle19_1.Left = triangle19_2.Left
											triangle19_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If
			
			' Same overlap guard again. It is the last chance to refuse the upward placement
			' before the form opens.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For	Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle19_1.Top = ctrl4.Top And triangle19_1.Left = ctrl4.Left And ctrl4.Name <> "triangle19_1" Then
									triangle19_1.Enabled = True
									triangle19_1.Top = triangle19_2.Top
									triangle19_1.Left = triangle19_2.Left
									triangle19_1.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h
			' Row 1 pairs chiffre2h with chiffre1b. Row 2 shows chiffre3d with chiffre1g when trd3
			' is set, and row 3 depends on trh3.
			If trg3 = 1 Then
				recopie3 = New calculseul
				recopie3.Show()
				Timer2.Enabled = True
				
				valide.Text = "1"
				If operation = 1 Then 'Addition
					' The larger-first ordering below follows the same rule as in the other two
					' forms.
					recopie3.chiffre1.Text = chiffre2h
					recopie3.chiffre2.Text = chiffre1b
					recopie3.signe1.Text = "+"
				ElseIf operation = 2 Then 'Soustraction
					If chiffre2h > chiffre1b Then
						recopie3.chiffre1.Text = chiffre2h
						recopie3.chiffre2.Text = chiffre1b
					Else
						recopie3.chiffre1.Text = chiffre1b
						recopie3.chiffre2.Text = chiffre2h
					End If
					recopie3.signe1.Text = "-"
				ElseIf operation = 3 Then 'Multiplication
					Randomize()
					mul = Int(2 * Rnd + 1)
					If mul = 1 Then
						recopie3.chiffre1.Text = chiffre2h
						recopie3.chiffre2.Text = chiffre1b
					Else
						recopie3.chiffre1.Text = chiffre1b
						recopie3.chiffre2.Text = chiffre2h
					End If
					recopie3.signe1.Text = "x"
				ElseIf operation = 4 Then 'Division
					If chiffre2h > chiffre1b Then
						recopie3.chiffre1.Text = chiffre2h
						recopie3.chiffre2.Text = chiffre1b
					Else
						recopie3.chiffre1.Text = chiffre1b
						recopie3.chiffre2.Text = chiffre2h
					End If
					recopie3.signe1.Text = ":"
				End If
				
				' The operands and operator for row 2 are chosen in the same way as in the other
				' forms.
				If trd3 = 1 Then
					If operation = 1 Then 'Addition
						recopie3.chiffre3.Text = chiffre3d
						recopie3.chiffre4.Text = chiffre1g
						recopie3.signe2.Text = "+"
					ElseIf operation = 2 Then 'Soustraction
						If chiffre3d > chiffre1g Then
							recopie3.chiffre3.Text = chiffre3d
							recopie3.chiffre4.Text = chiffre1g
						Else
							recopie3.chiffre3.Text = chiffre1g
							recopie3.chiffre4.Text = chiffre3d
						End If
						recopie3.signe2.Text = "-"
					ElseIf operation = 3 Then 'Multiplication
						Randomize()
						mul = Int(2 * Rnd + 1)
						If mul = 1 Then
							recopie3.chiffre3.Text = chiffre3d
							recopie3.chiffre4.Text = chiffre1g
						Else
							recopie3.chiffre3.Text = chiffre1g
							recopie3.chiffre4.Text = chiffre3d
						End If
						recopie3.signe2.Text = "x"
					ElseIf operation = 4 Then 'Division
						If chiffre3d > chiffre1g Then
							recopie3.chiffre3.Text = chiffre3d
							recopie3.chiffre4.Text = chiffre1g
						Else
							recopie3.chiffre3.Text = chiffre1g
							recopie3.chiffre4.Text = chiffre3d
						End If
						recopie3.signe2.Text = ":"
					End If
				End If
				
				' Row 3 reuses chiffre4h, the value stored by an earlier bottom-neighbour check.
				If trh3 = 1 Then
					If operation = 1 Then 'Addition
						recopie3.chiffre5.Text = chiffre4h
						recopie3.chiffre6.Text = chiffre1b
						recopie3.signe3.Text = "+"
					ElseIf operation = 2 Then 'Soustraction
						If chiffre4h > chiffre1b Then
							recopie3.chiffre5.Text = chiffre4h
							recopie3.chiffre6.Text = chiffre1b
						Else
							recopie3.chiffre5.Text = chiffre1b
							recopie3.chiffre6.Text = chiffre4h
						End If
						recopie3.signe3.Text = "-"
					ElseIf operation = 3 Then 'Multiplication
						Randomize()
						mul = Int(2 * Rnd + 1)
						If mul = 1 Then
							recopie3.chiffre5.Text = chiffre4h
							recopie3.chiffre6.Text = chiffre1b
						Else
							recopie3.chiffre5.Text = chiffre1b
							recopie3.chiffre6.Text = chiffre4h
						End If
						recopie3.signe3.Text = "x"
					ElseIf operation = 4 Then 'Division
						If chiffre4h > chiffre1b Then
							recopie3.chiffre5.Text = chiffre4h
							recopie3.chiffre6.Text = chiffre1b
						Else
							recopie3.chiffre5.Text = chiffre1b
							recopie3.chiffre6.Text = chiffre4h
						End If
						recopie3.signe3.Text = ":"
					End If
				End If
				
				' The same "/" blanking is applied to this form's rows that have no value.
				If trd3 = 0 Then
					recopie3.chiffre3.Text = "/"
					recopie3.chiffre4.Text = "/"
					recopie3.resultat2.Text = "/"
					recopie3.resultat2.Enabled = False
				End If
				If trh3 = 0 Then
					recopie3.chiffre5.Text = "/"
					recopie3.chiffre6.Text = "/"
					recopie3.resultat3.Text = "/"
					recopie3.resultat3.Enabled = False
				End If
				If trd3 = 0 And trh3 = 0 Then
					recopie3.total.Text = "/"
					recopie3.total.Enabled = False
				End If
				
				If chiffremultiple = 1 Then
					recopie3.m1.Text = (nombrechiffre) & " x"
					recopie3.m2.Text = (nombrechiffre) & " x"
					If trd3 = 1 Then
						recopie3.m3.Text = (nombrechiffre) & " x"
						recopie3.m4.Text = (nombrechiffre) & " x"
					End If
					If trh3 = 1 Then
						recopie3.m5.Text = (nombrechiffre) & " x"
						recopie3.m6.Text = (nombrechiffre) & " x"
					End If
				End If
			End If
		End If
		
		' The counter goes up by at most one per release, since only one of the three placements
		' can succeed. Every refusal path exits before reaching this line.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
		' s'il y a au moins un posé, on continue
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			' If nothing snapped and nothing was refused, the piece is still sent back to
			' triangle19_2's position. It is not disabled, so it can be dragged again.
			triangle19_1.Top = triangle19_2.Top
			triangle19_1.Left = triangle19_2.Left
		End If
	End Sub
End Class
