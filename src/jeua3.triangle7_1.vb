Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class jeua3
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Handles the drop of triangle7_1. Three placements are tried in order: the piece attaches to
	''' the right of a placed piece (calcul 1), else to its left (calcul 2), else above it (calcul
	''' 3). Each later one runs only when the earlier trg flags are still 0. Any rejection moves the
	''' piece back to triangle7_2's position and returns, so no exercise window opens and the
	''' counter does not change.
	''' </summary>
	Private Sub triangle7_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_1.MouseUpEvent
		
		' The right button brings triangle7_2 to the front in place of triangle7_1. The placement
		' search below does not run for triangle7_1.
		If e.button = 2 Then
			triangle7_1.Visible = False
			triangle7_2.Visible = True
			triangle7_2.BringToFront()
			Return
		End If 
		
		
		' The left button ends the drag.
		If e.button = 1 Then
			
			_mouseDown = False
			
		End If 
		
		' All flags are reset on every release. trg1, trg2 and trg3 mark a first-neighbour snap
		' for calcul 1, 2 or 3; the trd and trh flags mark a second or third touching neighbour.
		' Values left over from a previous drop would open a window or fill rows wrongly.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		
		' These are this piece's own edge digits: left 3, right 5, bottom 2. Each is paired with
		' the touching digit of a neighbour in the exercise window.
		chiffre1g = 3
		
		
		chiffre1d = 5
		
		chiffre1b = 2
		
		
		
		'calcul 1
		
		
		' calcul 1 1er triangle
		
		For a = 1 To 61	'faire varier le premier chiffre des triangles
			
			' Only names ending in _2, _4 or _6 are searched as neighbours. Odd-numbered names are
			' checked only in the overlap loop below.
			For b = 2 To 6 Step 2		'faire varier le 2eme chiffre des triangles
				
				triangle = "triangle" & a & "_" & b		'affecter une valeur aux 2 variables de nom de triangle
				
				' ctrl is untyped, so Name, Enabled, Top and Left are resolved at run time under
				' Option Strict Off.
				For Each ctrl In Panel1.Controls
					
					If ctrl.Name = triangle Then	'si le nom du controle(de la boucle for each) est = à la valeur de la variable triangle, alors ...
						
						' Only placed (disabled) pieces count as neighbours. For the first
						' neighbour, only pieces whose Top is more than one piece height above
						' socle1 are considered.
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
							
							' Mid from position 9 skips the 8 letters of "triangle", so for
							' "triangle12_4" the key becomes "coul12_4d". couleur_triangle() is
							' expected to read couleur1 and leave the edge value in couleur.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							
							couleur_triangle()
							
							'et rapprochement global du controle   triangle7_1  avec le compteur triangle 1d s'aligne correctement
							
							If triangle7_1.Top - ctrl.Top <= 10 And triangle7_1.Top - ctrl.Top >= - 10 And triangle7_1.Left - (ctrl.Left + 30) <= 10 And triangle7_1.Left - (ctrl.Left + 30) >= - 10 Then 
								
								' The drop is considered only within 10 px of the slot 30 px right
								' of the neighbour at the same Top. For example, a neighbour at
								' Left 120, Top 200 accepts drops at Left 140–160 and Top 190–210.
								' It is then accepted only if the neighbour's d edge value is 2 or
								' 4; any other value rejects the whole drop.
								If couleur = 2 Or couleur = 4 Then
									
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									
									chiffrage()
									
									chiffre2d = chiffred	' le chiffrage est réalisé, on fixe l'information chiffre2d
									' Snapping to the exact offset is what lets the later
									' exact-equality tests (Left ± 30, Top + 53) find further
									' neighbours, since those tests have no tolerance.
									triangle7_1.Top = ctrl.Top
									triangle7_1.Left = (ctrl.Left + 30)
									' Disabling marks the piece as placed; the searches treat only
									' disabled pieces as fixed neighbours.
									triangle7_1.Enabled = False
									
									trg1 = 1
									
								Else 
									' The piece was not disabled yet at this point, so restoring
									' its position is enough.
									triangle7_1.Top = triangle7_2.Top
									triangle7_1.Left = triangle7_2.Left
									Return
								End If
							End If
						End If
					End If
				Next ctrl
			Next b
		Next a
		
		' calcul 1 2eme triangle
		
		If trg1 = 1 Then
			For c = 1 To 61	'faire varier le premier chiffre des triangles
				
				For d = 2 To 6 Step 2		'faire varier le 2eme chiffre des triangles
					
					triangle2 = "triangle" & c & "_" & d		'affecter une valeur aux 2 variables de nom de triangle
					
					For Each ctrl2 In Panel1.Controls
						
						If ctrl2.Name = triangle2 Then	'si le nom du controle(de la boucle for each) est = à la valeur de la variable triangle, alors ...
							
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								
								couleur_triangle()
								
								
								'et rapprochement global du controle   Shape7  avec le compteur triangle 1d s'aligne correctement
								
								
								If triangle7_1.Left + 30 = ctrl2.Left And triangle7_1.Top = ctrl2.Top Then
									' A right neighbour must sit exactly 30 px to the right at the
									' same Top. Its g edge is accepted for values 3 or 4.
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										
										chiffrage()
										
										chiffre3g = chiffreg	' le chiffrage est réalisé, on fixe l'information chiffre3g
										trd1 = 1
										
									Else 
										triangle7_1.Top = triangle7_2.Top
										triangle7_1.Left = triangle7_2.Left
										' The snap disabled the piece, so it must be re-enabled
										' when sent back or it could no longer be moved.
										triangle7_1.Enabled = True
										Return
									End If
									
								End If
							End If
						End If
					Next ctrl2
				Next d
			Next c
		End If
		
		If trg1 = 1 Then
			
			' calcul 1 3eme triangle
			For f = 1 To 61	'faire varier le premier chiffre des triangles
				
				For g = 2 To 6 Step 2		'faire varier le 2eme chiffre des triangles
					
					triangle3 = "triangle" & f & "_" & g		'affecter une valeur aux 2 variables de nom de triangle
					
					For Each ctrl3 In Panel1.Controls
						
						If ctrl3.Name = triangle3 Then	'si le nom du controle(de la boucle for each) est = à la valeur de la variable triangle, alors ...
							
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								
								couleur_triangle()
								
								
								'et rapprochement global du controle   Shape7  avec le compteur triangle 1d s'aligne correctement
								
								
								If triangle7_1.Top + 53 = ctrl3.Top And triangle7_1.Left = ctrl3.Left Then
									' A piece exactly 53 px lower at the same Left supplies its h
									' digit, accepted for values 1 or 4.
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
										
										chiffrage()
										
										chiffre4h = chiffreh	' le chiffrage est réalisé, on fixe l'information chiffre4h
										trh1 = 1
										
										
									Else 
										triangle7_1.Top = triangle7_2.Top
										triangle7_1.Left = triangle7_2.Left
										triangle7_1.Enabled = True
										Return
									End If
								End If
							End If
						End If
					Next ctrl3
				Next g
			Next f
			
		End If
		
		
		For h = 1 To 61	'faire varier le 1er chiffre des triangles complément
			
			' Odd-numbered names (_1, _3, _5) are checked only for an exact overlap with the final
			' position. The name test stops the piece from matching itself.
			For i = 1 To 5 Step 2	'faire varier le 2eme chiffre des triangles complément
				
				triangle4 = "triangle" & h & "_" & i	'affecter une valeur aux 2 variables de nom de triangle
				
				For Each ctrl4 In Panel1.Controls
					
					If ctrl4.Name = triangle4 Then	'si le nom du controle(de la boucle for each) est = à la valeur de la variable triangle, alors ...
						
						If ctrl4.Enabled = False Then
							
							' This overlap test runs before any window is opened, so a drop
							' landing exactly on a placed piece returns with no exercise and no
							' count. It runs even when nothing snapped.
							If triangle7_1.Top = ctrl4.Top And triangle7_1.Left = ctrl4.Left And ctrl4.Name <> "triangle7_1" Then
								triangle7_1.Enabled = True
								triangle7_1.Top = triangle7_2.Top
								triangle7_1.Left = triangle7_2.Left
								triangle7_1.Enabled = True
								Return
							End If
						End If
					End If
				Next ctrl4
			Next i
		Next h
		
		
		If trg1 = 1 Then
			
			' The local variable shares the form's class name and hides it inside this block.
			Dim calculseul As New calculseul
			calculseul.Show()
			
			
			' operation selects the exercise type: 1 addition, 2 subtraction, 3 multiplication, 4
			' division shown as ":".
			If operation = 1 Then
				calculseul.chiffre1.Text = chiffre2d
				calculseul.chiffre2.Text = chiffre1g
				calculseul.signe1.Text = "+"
				
			ElseIf operation = 2 Then 
				' The larger digit is put first so a difference is never negative and the dividend
				' is the larger number. When the digits are equal, the piece's own digit comes
				' first.
				If chiffre2d > chiffre1g Then
					calculseul.chiffre1.Text = chiffre2d
					calculseul.chiffre2.Text = chiffre1g
				Else 
					calculseul.chiffre1.Text = chiffre1g
					calculseul.chiffre2.Text = chiffre2d
				End If
				calculseul.signe1.Text = "-"
				
			ElseIf operation = 3 Then 
				Randomize()
				' Rnd() lies in [0, 1), so mul is 1 or 2 with even odds (for example, Rnd 0.7
				' gives Int(2.4) = 2). This shuffles the order of the factors.
				mul = Int(2 * Rnd() + 1)	'mélange des chiffres pour l'affectation dans les premiers et deuxièmes chiffres
				If mul = 1 Then
					calculseul.chiffre1.Text = chiffre2d
					calculseul.chiffre2.Text = chiffre1g
				Else 
					calculseul.chiffre1.Text = chiffre1g
					calculseul.chiffre2.Text = chiffre2d
				End If
				calculseul.signe1.Text = "x"
				
			ElseIf operation = 4 Then 
				If chiffre2d > chiffre1g Then
					calculseul.chiffre1.Text = chiffre2d
					calculseul.chiffre2.Text = chiffre1g
				Else 
					calculseul.chiffre1.Text = chiffre1g
					calculseul.chiffre2.Text = chiffre2d
				End If
				calculseul.signe1.Text = ":"
				
			End If
			
			
			If trd1 = 1 Then
				If operation = 1 Then
					calculseul.chiffre3.Text = chiffre3g
					calculseul.chiffre4.Text = chiffre1d
					calculseul.signe2.Text = "+"
					
				ElseIf operation = 2 Then 
					If chiffre3g > chiffre1d Then
						calculseul.chiffre3.Text = chiffre3g
						calculseul.chiffre4.Text = chiffre1d
					Else 
						calculseul.chiffre3.Text = chiffre1d
						calculseul.chiffre4.Text = chiffre3g
					End If
					calculseul.signe2.Text = "-"
					
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						calculseul.chiffre3.Text = chiffre3g
						calculseul.chiffre4.Text = chiffre1d
					Else 
						calculseul.chiffre3.Text = chiffre1d
						calculseul.chiffre4.Text = chiffre3g
					End If
					calculseul.signe2.Text = "x"
					
				ElseIf operation = 4 Then 
					If chiffre3g > chiffre1d Then
						calculseul.chiffre3.Text = chiffre3g
						calculseul.chiffre4.Text = chiffre1d
					Else 
						calculseul.chiffre3.Text = chiffre1d
						calculseul.chiffre4.Text = chiffre3g
					End If
					calculseul.signe2.Text = ":"
					
				End If
				
			End If
			
			
			If trh1 = 1 Then
				If operation = 1 Then
					calculseul.chiffre5.Text = chiffre4h
					calculseul.chiffre6.Text = chiffre1b
					calculseul.signe3.Text = "+"
					
				ElseIf operation = 2 Then 
					If chiffre4h > chiffre1b Then
						calculseul.chiffre5.Text = chiffre4h
						calculseul.chiffre6.Text = chiffre1b
					Else 
						calculseul.chiffre5.Text = chiffre1b
						calculseul.chiffre6.Text = chiffre4h
					End If
					calculseul.signe3.Text = "-"
					
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						calculseul.chiffre5.Text = chiffre4h
						calculseul.chiffre6.Text = chiffre1b
					Else 
						calculseul.chiffre5.Text = chiffre1b
						calculseul.chiffre6.Text = chiffre4h
					End If
					calculseul.signe3.Text = "x"
					
				ElseIf operation = 4 Then 
					If chiffre4h > chiffre1b Then
						calculseul.chiffre5.Text = chiffre4h
						calculseul.chiffre6.Text = chiffre1b
					Else 
						calculseul.chiffre5.Text = chiffre1b
						calculseul.chiffre6.Text = chiffre4h
					End If
					calculseul.signe3.Text = ":"
					
				End If
			End If
			
			' With no second neighbour, row 2 shows "/" and its answer box is disabled.
			If trd1 = 0 Then
				calculseul.chiffre3.Text = "/"
				calculseul.chiffre4.Text = "/"
				calculseul.resultat2.Text = "/"
				calculseul.resultat2.Enabled = False
			End If
			
			If trh1 = 0 Then
				calculseul.chiffre5.Text = "/"
				calculseul.chiffre6.Text = "/"
				calculseul.resultat3.Text = "/"
				calculseul.resultat3.Enabled = False
				
			End If
			
			' The total stays active while at least one extra row is filled; a single exercise has
			' no total.
			If trd1 = 0 And trh1 = 0 Then
				calculseul.total.Text = "/"
				calculseul.total.Enabled = False
			End If
			
			' With chiffremultiple = 1, every filled operand label gets the prefix nombrechiffre &
			' " x". Rows blanked with "/" get no prefix.
			If chiffremultiple = 1 Then
				calculseul.m1.Text = nombrechiffre & " x"
				calculseul.m2.Text = nombrechiffre & " x"
				If trd1 = 1 Then
					calculseul.m3.Text = nombrechiffre & " x"
					calculseul.m4.Text = nombrechiffre & " x"
				End If
				If trh1 = 1 Then
					calculseul.m5.Text = nombrechiffre & " x"
					calculseul.m6.Text = nombrechiffre & " x"
				End If
			End If
		End If
		
		' calcul2
		
		If trg1 = 0 Then
			' calcul 2 1er triangle
			
			For a = 1 To 61	'faire varier le premier chiffre des triangles
				
				' Calcul 2 is tried only when calcul 1 did not snap. The piece goes 30 px left of
				' the neighbour and reads its g edge, accepted for values 3 or 4.
				For b = 2 To 6 Step 2		'faire varier le 2eme chiffre des triangles
					
					triangle = "triangle" & a & "_" & b		'affecter une valeur aux 2 variables de nom de triangle
					
					For Each ctrl In Panel1.Controls
						
						If ctrl.Name = triangle Then	'si le nom du controle(de la boucle for each) est = à la valeur de la variable triangle, alors ...
							
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								
								couleur_triangle()
								
								'et rapprochement global du controle   Shape7  avec le compteur triangle 1g s'aligne correctement
								
								
								If triangle7_1.Top - ctrl.Top <= 10 And triangle7_1.Top - ctrl.Top >= - 10 And triangle7_1.Left - (ctrl.Left - 30) <= 10 And triangle7_1.Left - (ctrl.Left - 30) >= - 10 Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										
										chiffrage()
										
										chiffre2g = chiffreg	' le chiffrage est réalisé, on fixe l'information chiffre2g
										triangle7_1.Top = ctrl.Top
										triangle7_1.Left = (ctrl.Left - 30)
										triangle7_1.Enabled = False
										trg2 = 1
										' gauche is set only by this left-side snap.
										gauche = 1
										
									Else 
										triangle7_1.Top = triangle7_2.Top
										triangle7_1.Left = triangle7_2.Left
										Return
									End If
									
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			
			
			
			' calcul 2 2eme triangle
			
			If trg2 = 1 Then
				For c = 1 To 61	'faire varier le premier chiffre des triangles
					
					For d = 2 To 6 Step 2		'faire varier le 2eme chiffre des triangles
						
						triangle2 = "triangle" & c & "_" & d		'affecter une valeur aux 2 variables de nom de triangle
						
						For Each ctrl2 In Panel1.Controls
							
							If ctrl2.Name = triangle2 Then	'si le nom du controle(de la boucle for each) est = à la valeur de la variable triangle, alors ...
								
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									
									couleur_triangle()
									
									
									'et rapprochement global du controle   Shape7  avec le compteur triangle 1d s'aligne correctement
									
									If triangle7_1.Left - 30 = ctrl2.Left And triangle7_1.Top = ctrl2.Top Then
										' Here the second neighbour lies exactly 30 px to the
										' left. Its d edge is accepted for values 2 or 4.
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											
											chiffrage()
											
											chiffre3d = chiffred	' le chiffrage est réalisé, on fixe l'information chiffre3d
											trd2 = 1
										Else 
											triangle7_1.Top = triangle7_2.Top
											triangle7_1.Left = triangle7_2.Left
											triangle7_1.Enabled = True
											Return
										End If
									End If
								End If
							End If
						Next ctrl2
					Next d
				Next c
			End If
			
			' calcul 2 3eme triangle
			
			If trg2 = 1 Then
				For f = 1 To 61	'faire varier le premier chiffre des triangles
					
					For g = 2 To 6 Step 2		'faire varier le 2eme chiffre des triangles
						
						triangle3 = "triangle" & f & "_" & g		'affecter une valeur aux 2 variables de nom de triangle
						
						For Each ctrl3 In Panel1.Controls
							
							If ctrl3.Name = triangle3 Then	'si le nom du controle(de la boucle for each) est = à la valeur de la variable triangle, alors ...
								
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
									
									couleur_triangle()
									
									
									'et rapprochement global du controle   Shape7  avec le compteur triangle 1d s'aligne correctement
									
									
									If triangle7_1.Top + 53 = ctrl3.Top And triangle7_1.Left = ctrl3.Left Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
											
											chiffrage()
											
											chiffre4h = chiffreh	' le chiffrage est réalisé, on fixe l'information chiffre4h
											trh2 = 1
										Else 
											triangle7_1.Top = triangle7_2.Top
											triangle7_1.Left = triangle7_2.Left
											triangle7_1.Enabled = True
											Return
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If
			
			
			' calcul 2 complement
			
			
			
			For h = 1 To 61	'faire varier le 1er chiffre des triangles complément
				
				For i = 1 To 5 Step 2	'faire varier le 2eme chiffre des triangles complément
					
					triangle4 = "triangle" & h & "_" & i	'affecter une valeur aux 2 variables de nom de triangle
					
					For Each ctrl4 In Panel1.Controls
						
						If ctrl4.Name = triangle4 Then	'si le nom du controle(de la boucle for each) est = à la valeur de la variable triangle, alors ...
							
							If ctrl4.Enabled = False Then
								
								If triangle7_1.Top = ctrl4.Top And triangle7_1.Left = ctrl4.Left And ctrl4.Name <> "triangle7_1" Then
									triangle7_1.Enabled = True
									triangle7_1.Top = triangle7_2.Top
									triangle7_1.Left = triangle7_2.Left
									triangle7_1.Enabled = True
									Return
								End If
								
							End If
						End If
					Next ctrl4
				Next i
			Next h
			
			
			
			If trg2 = 1 Then
				Dim calcul2 As New calculseul
				calcul2.Show()
				
				
				If operation = 1 Then
					' In calcul 2, the neighbour's g digit pairs with this piece's right digit,
					' and a left neighbour's d digit pairs with its left digit.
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
					mul = Int(2 * Rnd() + 1)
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
						mul = Int(2 * Rnd() + 1)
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
						calcul2.chiffre5.Text = chiffre4h
						calcul2.chiffre6.Text = chiffre1b
						calcul2.signe3.Text = "+"
						
					ElseIf operation = 2 Then 
						If chiffre4h > chiffre1b Then
							calcul2.chiffre5.Text = chiffre4h
							calcul2.chiffre6.Text = chiffre1b
						Else 
							calcul2.chiffre5.Text = chiffre1b
							calcul2.chiffre6.Text = chiffre4h
						End If
						calcul2.signe3.Text = "-"
						
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							calcul2.chiffre5.Text = chiffre4h
							calcul2.chiffre6.Text = chiffre1b
						Else 
							calcul2.chiffre5.Text = chiffre1b
							calcul2.chiffre6.Text = chiffre4h
						End If
						calcul2.signe3.Text = "x"
						
					ElseIf operation = 4 Then 
						If chiffre4h > chiffre1b Then
							calcul2.chiffre5.Text = chiffre4h
							calcul2.chiffre6.Text = chiffre1b
						Else 
							calcul2.chiffre5.Text = chiffre1b
							calcul2.chiffre6.Text = chiffre4h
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
		
		
		' calcul 3
		
		If trg1 = 0 And trg2 = 0 Then
			
			' calcul 3 1er triangle
			
			For a = 1 To 61	'faire varier le premier chiffre des triangles
				
				' Calcul 3 is tried only when neither side snapped. The piece goes 53 px above the
				' neighbour and reads its h edge, accepted for values 1 or 4. For example, a
				' neighbour at Top 300 accepts drops at Top 237–257 and snaps the piece to 247.
				For b = 2 To 6 Step 2		'faire varier le 2eme chiffre des triangles
					
					triangle = "triangle" & a & "_" & b		'affecter une valeur aux 2 variables de nom de triangle
					
					For Each ctrl In Panel1.Controls
						
						If ctrl.Name = triangle Then	'si le nom du controle(de la boucle for each) est = à la valeur de la variable triangle, alors ...
							
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								
								couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
								
								couleur_triangle()
								
								'et rapprochement global du controle   Shape7  avec le compteur triangle 1g s'aligne correctement
								
								
								If triangle7_1.Top - ctrl.Top + 53 <= 10 And triangle7_1.Top - ctrl.Top + 53 >= - 10 And triangle7_1.Left - ctrl.Left <= 10 And triangle7_1.Left - ctrl.Left >= - 10 Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "h"
										
										chiffrage()
										
										chiffre2h = chiffreh	' le chiffrage est réalisé, on fixe l'information chiffre2h
										triangle7_1.Top = (ctrl.Top - 53)
										triangle7_1.Left = ctrl.Left
										triangle7_1.Enabled = False
										trg3 = 1
									Else 
										triangle7_1.Top = triangle7_2.Top
										triangle7_1.Left = triangle7_2.Left
										Return
									End If
									
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			
			' calcul 3 2eme triangle
			
			If trg3 = 1 Then
				For c = 1 To 61	'faire varier le premier chiffre des triangles
					
					For d = 2 To 6 Step 2		'faire varier le 2eme chiffre des triangles
						
						triangle2 = "triangle" & c & "_" & d		'affecter une valeur aux 2 variables de nom de triangle
						
						For Each ctrl2 In Panel1.Controls
							
							If ctrl2.Name = triangle2 Then	'si le nom du controle(de la boucle for each) est = à la valeur de la variable triangle, alors ...
								
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									
									couleur_triangle()
									
									
									'et rapprochement global du controle   Shape7  avec le compteur triangle 1d s'aligne correctement
									
									If triangle7_1.Left - 30 = ctrl2.Left And triangle7_1.Top = ctrl2.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											
											chiffrage()
											
											chiffre3d = chiffred	' le chiffrage est réalisé, on fixe l'information chiffre3d
											
											trd3 = 1
										Else 
											triangle7_1.Top = triangle7_2.Top
											triangle7_1.Left = triangle7_2.Left
											triangle7_1.Enabled = True
											Return
										End If
									End If
								End If
							End If
						Next ctrl2
					Next d
				Next c
			End If
			
			' calcul 3 3eme triangle
			
			If trg3 = 1 Then
				For f = 1 To 61	'faire varier le premier chiffre des triangles
					
					For g = 2 To 6 Step 2		'faire varier le 2eme chiffre des triangles
						
						triangle3 = "triangle" & f & "_" & g		'affecter une valeur aux 2 variables de nom de triangle
						
						For Each ctrl3 In Panel1.Controls
							
							If ctrl3.Name = triangle3 Then	'si le nom du controle(de la boucle for each) est = à la valeur de la variable triangle, alors ...
								
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									
									couleur_triangle()
									
									
									'et rapprochement global du controle   Shape7  avec le compteur triangle 1d s'aligne correctement
									
									If triangle7_1.Left + 30 = ctrl3.Left And triangle7_1.Top = ctrl3.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											
											chiffrage()
											
											chiffre3g = chiffreg	' le chiffrage est réalisé, on fixe l'information chiffre3g
											
											trd3 = 1
										Else 
											triangle7_1.Top = triangle7_2.Top
											triangle7_1.Left = triangle7_2.Left
											triangle7_1.Enabled = True
											Return
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If
			
			' calcul 3 complement
			
			
			
			For h = 1 To 61	'faire varier le 1er chiffre des triangles complément
				
				For i = 1 To 5 Step 2	'faire varier le 2eme chiffre des triangles complément
					
					triangle4 = "triangle" & h & "_" & i	'affecter une valeur aux 2 variables de nom de triangle
					
					For Each ctrl4 In Panel1.Controls
						
						If ctrl4.Name = triangle4 Then	'si le nom du controle(de la boucle for each) est = à la valeur de la variable triangle, alors ...
							
							If ctrl4.Enabled = False Then
								
								If triangle7_1.Top = ctrl4.Top And triangle7_1.Left = ctrl4.Left And ctrl4.Name <> "triangle7_1" Then
									triangle7_1.Enabled = True
									triangle7_1.Top = triangle7_2.Top
									triangle7_1.Left = triangle7_2.Left
									triangle7_1.Enabled = True
									Return
								End If
								
							End If
						End If
					Next ctrl4
				Next i
			Next h
			
			
			
			If trg3 = 1 Then
				Dim calcul3 As New calculseul
				calcul3.Show()
				
				If operation = 1 Then
					' The h digit of the neighbour below pairs with this piece's bottom digit.
					calcul3.chiffre1.Text = chiffre2h
					calcul3.chiffre2.Text = chiffre1b
					calcul3.signe1.Text = "+"
					
				ElseIf operation = 2 Then 
					If chiffre2h > chiffre1b Then
						calcul3.chiffre1.Text = chiffre2h
						calcul3.chiffre2.Text = chiffre1b
					Else 
						calcul3.chiffre1.Text = chiffre1b
						calcul3.chiffre2.Text = chiffre2h
					End If
					calcul3.signe1.Text = "-"
					
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						calcul3.chiffre1.Text = chiffre2h
						calcul3.chiffre2.Text = chiffre1b
					Else 
						calcul3.chiffre1.Text = chiffre1b
						calcul3.chiffre2.Text = chiffre2h
					End If
					calcul3.signe1.Text = "x"
					
				ElseIf operation = 4 Then 
					If chiffre2h > chiffre1b Then
						calcul3.chiffre1.Text = chiffre2h
						calcul3.chiffre2.Text = chiffre1b
					Else 
						calcul3.chiffre1.Text = chiffre1b
						calcul3.chiffre2.Text = chiffre2h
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
						mul = Int(2 * Rnd() + 1)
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
						calcul3.chiffre5.Text = chiffre4h
						calcul3.chiffre6.Text = chiffre1b
						calcul3.signe3.Text = "+"
						
					ElseIf operation = 2 Then 
						If chiffre4h > chiffre1b Then
							calcul3.chiffre5.Text = chiffre4h
							calcul3.chiffre6.Text = chiffre1b
						Else 
							calcul3.chiffre5.Text = chiffre1b
							calcul3.chiffre6.Text = chiffre4h
						End If
						calcul3.signe3.Text = "-"
						
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then
							calcul3.chiffre5.Text = chiffre4h
							calcul3.chiffre6.Text = chiffre1b
						Else 
							calcul3.chiffre5.Text = chiffre1b
							calcul3.chiffre6.Text = chiffre4h
						End If
						calcul3.signe3.Text = "x"
						
					ElseIf operation = 4 Then 
						If chiffre4h > chiffre1b Then
							calcul3.chiffre5.Text = chiffre4h
							calcul3.chiffre6.Text = chiffre1b
						Else 
							calcul3.chiffre5.Text = chiffre1b
							calcul3.chiffre6.Text = chiffre4h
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
		
		
		' The counter grows by one only for a completed placement; rejected drops have already
		' returned.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
		
		' When no neighbour was found anywhere, the piece returns to triangle7_2's position and
		' stays enabled for another try.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle7_1.Top = triangle7_2.Top
			triangle7_1.Left = triangle7_2.Left
		End If
	End Sub
End Class
