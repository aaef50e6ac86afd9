' Handles the mouse release over the draggable piece triangle17_1 on Panel1. A right release swaps
' it for triangle17_2, and a left release tries to snap it against a piece that is already placed
' (disabled). Three attempts run in order, each only when the ones before found no anchor: this
' piece to the right of an anchor, then to its left, then above it. Each attempt compares colour
' codes through couleur_triangle and reads edge values through chiffrage, both driven by shared
' fields (couleur1/couleur and chiffre/chiffreg/chiffred/chiffreh). After a snap, exact-position
' scans look for more placed neighbours, and a successful drop opens a calculseul form with one
' operand row per matched edge and increments the placed-piece counter.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class jeua3
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Works on class-level state that is not declared in this method: the loop variables, the tr*
	''' flags, the chiffre* values, operation, chiffremultiple, nombrechiffre and compteurtriangle.
	''' Every Exit Sub below skips the counter update at the end, so a rejected drop never counts.
	''' </summary>
	Private Sub triangle17_1_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_1.MouseUpEvent
		
		' The right button hides this piece and brings triangle17_2 to the front. The placement
		' checks below do not run after a right release.
		If eventArgs.button = 2 Then
			' triangle17_2 stays where it already is, and triangle17_1's position is left
			' unchanged here. Later rejected drops of triangle17_1 send it back to wherever
			' triangle17_2 sits at that moment.
			triangle17_1.Visible = False
			triangle17_2.Visible = True
			triangle17_2.BringToFront()
			Exit Sub
		End If
		
		' Only button 1 clears _mouseDown. Any button value other than 2 still runs the placement
		' logic below.
		If eventArgs.button = 1 Then _mouseDown = False
		
		'initialisation
		trg1 = 0
		' The nine flags are reset on every release because they outlive the call. A value left
		' over from an earlier drop would otherwise open a form or fill a row for a neighbour that
		' is not there on this drop.
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		' These are fixed values for this piece. In the operand rows below, chiffre1g is paired
		' with a neighbour's d value, chiffre1d with a g value, and chiffre1b with an h value.
		chiffre1g = 4
		chiffre1d = 5
		chiffre1b = 2
		
		
		'couleur 1
		
		For a = 1 To 61
			' Only the even suffixes 2, 4 and 6 are tried as anchors, so triangle17_1 (suffix 1)
			' can never anchor to itself. Each built name walks the whole Panel1.Controls
			' collection.
			For b = 2 To 6 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' An anchor must already be disabled, and its Top must lie more than one
						' triangle1_1 height above socle1's Top. The exact-position neighbour
						' scans further down do not apply this height filter.
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
							
							'couleur du triangle
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							
							' couleur1 is built with Mid from position 9, which drops the 8
							' characters of "triangle": triangle5_4 gives coul5_4d.
							' couleur_triangle is called with couleur1 set, and couleur is tested
							' right after it.
							couleur_triangle()
							
							' This is a ±10 px window on both axes around the slot to the right of
							' the anchor (anchor Left + 30, same Top). Example: an anchor at Top
							' 100, Left 200 and this piece at Top 105, Left 236 give differences
							' of 5 and 6, so the piece snaps to Top 100, Left 230.
							If triangle17_1.Top - ctrl.Top <= 10 And triangle17_1.Top - ctrl.Top >= -10 And triangle17_1.Left - (ctrl.Left + 30) <= 10 And triangle17_1.Left - (ctrl.Left + 30) >= -10 Then
								
								' An anchor d code of 2 or 4 is accepted. Any other code, once the
								' piece is inside the window, ends the handler with the piece sent
								' back and no form opened.
								If couleur = 2 Or couleur = 4 Then
									
									'chiffres des centaines
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									chiffrage()
									
									' chiffrage is called with chiffre set to the same coul name.
									' Its d result becomes chiffre2d, which row one pairs with
									' chiffre1g.
									chiffre2d = chiffred
									
									triangle17_1.Top = ctrl.Top
									triangle17_1.Left = ctrl.Left + 30
									
									' In this handler, a disabled control counts as a placed
									' piece. The rejection paths in the neighbour scans set
									' Enabled back to True.
									triangle17_1.Enabled = False
									
									' trg1 = 1 gates the two neighbour scans and the c1 form. It
									' also stops the left and above attempts from running.
									trg1 = 1
									
								Else
									
									triangle17_1.Top = triangle17_2.Top
									triangle17_1.Left = triangle17_2.Left
									
									Exit Sub
									
								End If
							End If
						End If
					End If
				Next ctrl
			Next b
		Next a
		
		'résolution
		
		
		'les centaines
		
		If trg1 = 1 Then
			
			' This scan runs only after a snap, so its exact comparisons use the snapped
			' coordinates. A right-hand neighbour must sit at exactly Left + 30 on the same Top,
			' with no tolerance.
			For c = 1 To 61
				For d = 2 To 6 Step 2
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								
								'couleur du triangle
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								
								couleur_triangle()
								
								If triangle17_1.Left + 30 = ctrl2.Left And triangle17_1.Top = ctrl2.Top Then
									
									' The neighbour's g code must be 3 or 4. On a mismatch the
									' snap is undone, Enabled is restored and the handler ends
									' before any form opens.
									If couleur = 3 Or couleur = 4 Then
										
										'chiffres des centaines
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										
										' chiffre3g becomes the left operand source for row two,
										' paired with chiffre1d.
										chiffre3g = chiffreg
										trd1 = 1
									Else
										triangle17_1.Top = triangle17_2.Top
										triangle17_1.Left = triangle17_2.Left
										
										triangle17_1.Enabled = True
										
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl2
				Next d
			Next c
		End If
		
		'les dizaines
		
		If trg1 = 1 Then
			
			For f = 1 To 61
				For g = 2 To 6 Step 2
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								
								'couleur du triangle
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								
								couleur_triangle()
								
								' A neighbour below must sit exactly 53 px lower at the same Left.
								' Its h code must be 1 or 4, the same codes the above attempt
								' accepts for anchors.
								If triangle17_1.Top + 53 = ctrl3.Top And triangle17_1.Left = ctrl3.Left Then
									
									If couleur = 1 Or couleur = 4 Then
										
										'chiffres des centaines
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
										chiffrage()
										
										' chiffre4h feeds row three, paired with chiffre1b.
										chiffre4h = chiffreh
										trh1 = 1
									Else
										triangle17_1.Top = triangle17_2.Top
										triangle17_1.Left = triangle17_2.Left
										
										triangle17_1.Enabled = True
										
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl3
				Next g
			Next f
		End If
		
		'les unités
		
		For h = 1 To 61
			' The odd suffixes 1, 3 and 5 name a different set of pieces from the anchors. This
			' scan runs even when nothing snapped, and the Name test stops the piece from matching
			' itself.
			For i = 1 To 5 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							' Landing exactly on a placed odd-suffix piece rejects the drop. The
							' piece is re-enabled and sent back, and no form or counter change
							' follows.
							If triangle17_1.Top = ctrl4.Top And triangle17_1.Left = ctrl4.Left And ctrl4.Name <> "triangle17_1" Then
								triangle17_1.Enabled = True
								triangle17_1.Top = triangle17_2.Top
								triangle17_1.Left = triangle17_2.Left
								triangle17_1.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next ctrl4
			Next i
		Next h
		
		' A new calculseul form is created and shown for each successful right-side drop. Row one
		' comes from the anchor, and rows two and three are filled only when trd1 or trh1 found a
		' neighbour.
		If trg1 = 1 Then
			
			'chiffres pour l'opération
			
			Dim c1 As New calculseul
			c1.Show()
			
			' operation chooses the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
			' Any other value leaves chiffre1, chiffre2 and signe1 untouched.
			If operation = 1 Then
				
				c1.chiffre1.Text = chiffre2d
				c1.chiffre2.Text = chiffre1g
				c1.signe1.Text = "+"
				
			ElseIf operation = 2 Then
				
				' For subtraction, the value that compares greater with > goes first. When the two
				' are equal, chiffre1g goes first, which shows the same pair either way.
				If chiffre2d > chiffre1g Then
					c1.chiffre1.Text = chiffre2d
					c1.chiffre2.Text = chiffre1g
				Else
					c1.chiffre1.Text = chiffre1g
					c1.chiffre2.Text = chiffre2d
				End If
				c1.signe1.Text = "-"
				
				'chiffres pour l'opération
			ElseIf operation = 3 Then
				
				Randomize()
				' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. For example, Rnd
				' 0.7 gives Int(2.4) = 2, which puts chiffre1g first. Randomize reseeds from the
				' system timer before each draw.
				mul = Int(2 * Rnd() + 1)
				
				'determination des chiffres
				If mul = 1 Then
					c1.chiffre1.Text = chiffre2d
					c1.chiffre2.Text = chiffre1g
				Else
					c1.chiffre1.Text = chiffre1g
					c1.chiffre2.Text = chiffre2d
				End If
				c1.signe1.Text = "x"
				
			ElseIf operation = 4 Then
				
				' Division uses the same ordering rule as subtraction: the greater value by > goes
				' first, and on equality chiffre1g goes first.
				If chiffre2d > chiffre1g Then
					c1.chiffre1.Text = chiffre2d
					c1.chiffre2.Text = chiffre1g
				Else
					c1.chiffre1.Text = chiffre1g
					c1.chiffre2.Text = chiffre2d
				End If
				c1.signe1.Text = ":"
			End If
			
			'chiffres des dizaines
			If trd1 = 1 Then
				
				'chiffres pour l'opération
				If operation = 1 Then
					
					' Rows two and three repeat the same four-way choice, each with its own edge
					' pair.
					c1.chiffre3.Text = chiffre3g
					c1.chiffre4.Text = chiffre1d
					c1.signe2.Text = "+"
					
				ElseIf operation = 2 Then
					
					If chiffre3g > chiffre1d Then
						c1.chiffre3.Text = chiffre3g
						c1.chiffre4.Text = chiffre1d
					Else
						c1.chiffre3.Text = chiffre1d
						c1.chiffre4.Text = chiffre3g
					End If
					c1.signe2.Text = "-"
					
					'chiffres pour l'opération
				ElseIf operation = 3 Then
					
					Randomize()
					mul = Int(2 * Rnd() + 1)
					
					'determination des chiffres
					If mul = 1 Then
						c1.chiffre3.Text = chiffre3g
						c1.chiffre4.Text = chiffre1d
					Else
						c1.chiffre3.Text = chiffre1d
						c1.chiffre4.Text = chiffre3g
					End If
					c1.signe2.Text = "x"
					
				ElseIf operation = 4 Then
					
					If chiffre3g > chiffre1d Then
						c1.chiffre3.Text = chiffre3g
						c1.chiffre4.Text = chiffre1d
					Else
						c1.chiffre3.Text = chiffre1d
						c1.chiffre4.Text = chiffre3g
					End If
					c1.signe2.Text = ":"
				End If
			End If
			
			'chiffres des unites
			If trh1 = 1 Then
				
				'chiffres pour l'opération
				If operation = 1 Then
					
					c1.chiffre5.Text = chiffre4h
					c1.chiffre6.Text = chiffre1b
					c1.signe3.Text = "+"
					
				ElseIf operation = 2 Then
					
					If chiffre4h > chiffre1b Then
						c1.chiffre5.Text = chiffre4h
						c1.chiffre6.Text = chiffre1b
					Else
						c1.chiffre5.Text = chiffre1b
						c1.chiffre6.Text = chiffre4h
					End If
					c1.signe3.Text = "-"
					
					'chiffres pour l'opération
				ElseIf operation = 3 Then
					
					Randomize()
					mul = Int(2 * Rnd() + 1)
					
					'determination des chiffres
					If mul = 1 Then
						c1.chiffre5.Text = chiffre4h
						c1.chiffre6.Text = chiffre1b
					Else
						c1.chiffre5.Text = chiffre1b
						c1.chiffre6.Text = chiffre4h
					End If
					c1.signe3.Text = "x"
					
				ElseIf operation = 4 Then
					
					If chiffre4h > chiffre1b Then
						c1.chiffre5.Text = chiffre4h
						c1.chiffre6.Text = chiffre1b
					Else
						c1.chiffre5.Text = chiffre1b
						c1.chiffre6.Text = chiffre4h
					End If
					c1.signe3.Text = ":"
				End If
			End If
			
			'retrait des textbox en trop
			
			If trd1 = 0 Then
				' A row with no neighbour is blanked with "/" in both operands and the result, and
				' its result box is disabled.
				c1.chiffre3.Text = "/"
				c1.chiffre4.Text = "/"
				c1.resultat2.Text = "/"
				c1.resultat2.Enabled = False
			End If
			
			If trh1 = 0 Then
				c1.chiffre5.Text = "/"
				c1.chiffre6.Text = "/"
				c1.resultat3.Text = "/"
				c1.resultat3.Enabled = False
			End If
			
			' total is blanked only when both extra rows are missing, that is, when the form shows
			' a single operation.
			If trd1 = 0 And trh1 = 0 Then
				c1.total.Text = "/"
				c1.total.Enabled = False
			End If
			
			'les maths
			If chiffremultiple = 1 Then
				' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
				' followed by " x". The labels of blanked rows are left as they were.
				c1.m1.Text = nombrechiffre & " x"
				c1.m2.Text = nombrechiffre & " x"
				If trd1 = 1 Then
					c1.m3.Text = nombrechiffre & " x"
					c1.m4.Text = nombrechiffre & " x"
				End If
				If trh1 = 1 Then
					c1.m5.Text = nombrechiffre & " x"
					c1.m6.Text = nombrechiffre & " x"
				End If
			End If
			
		End If
		
		'2ème partie du programme , trg =0
		
		'couleur 1
		
		If trg1 = 0 Then
			
			' This second attempt runs only when the right-side attempt found no anchor. Here the
			' piece is tried on the left of an anchor, keyed on the anchor's g code.
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								
								'couleur du triangle
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								
								couleur_triangle()
								
								' This is a ±10 px window around the slot at anchor Left − 30 on
								' the anchor's Top. Example: an anchor at Left 200 and the piece
								' at Left 165 give 165 − 170 = −5, so the piece snaps to Left 170.
								If triangle17_1.Top - ctrl.Top <= 10 And triangle17_1.Top - ctrl.Top >= -10 And triangle17_1.Left - (ctrl.Left - 30) <= 10 And triangle17_1.Left - (ctrl.Left - 30) >= -10 Then
									
									If couleur = 3 Or couleur = 4 Then
										
										'chiffres des centaines
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										
										' chiffre2g is paired with chiffre1d in row one of c2.
										chiffre2g = chiffreg
										
										triangle17_1.Top = ctrl.Top
										triangle17_1.Left = ctrl.Left - 30
										
										triangle17_1.Enabled = False
										
										trg2 = 1
										' gauche is set only on this path, and nothing in this
										' handler resets it.
										gauche = 1
										
									Else
										
										triangle17_1.Top = triangle17_2.Top
										triangle17_1.Left = triangle17_2.Left
										
										Exit Sub
										
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			
			'résolution
			
			If trg2 = 1 Then
				'les centaines
				
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									
									'couleur du triangle
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									
									couleur_triangle()
									
									' A left-hand neighbour of the snapped piece must sit at
									' exactly Left − 30 on the same Top. Its d code must be 2 or
									' 4, and any other code undoes the snap and exits.
									If triangle17_1.Left - 30 = ctrl2.Left And triangle17_1.Top = ctrl2.Top Then
										
										If couleur = 2 Or couleur = 4 Then
											
											'chiffres des centaines
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle17_1.Top = triangle17_2.Top
											triangle17_1.Left = triangle17_2.Left
											
											triangle17_1.Enabled = True
											
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl2
					Next d
				Next c
			End If
			
			'les dizaines
			
			If trg2 = 1 Then
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									
									'couleur du triangle
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
									
									couleur_triangle()
									
									' A neighbour below is matched as in the right-side attempt:
									' exactly Top + 53 at the same Left, with h code 1 or 4.
									If triangle17_1.Top + 53 = ctrl3.Top And triangle17_1.Left = ctrl3.Left Then
										
										If couleur = 1 Or couleur = 4 Then
											
											'chiffres des centaines
											chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
											chiffrage()
											
											chiffre4h = chiffreh
											trh2 = 1
										Else
											triangle17_1.Top = triangle17_2.Top
											triangle17_1.Left = triangle17_2.Left
											
											triangle17_1.Enabled = True
											
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If
			
			'les unités
			
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								' The overlap rejection runs after the left attempt too, before
								' any c2 form is created.
								If triangle17_1.Top = ctrl4.Top And triangle17_1.Left = ctrl4.Left And ctrl4.Name <> "triangle17_1" Then
									triangle17_1.Enabled = True
									triangle17_1.Top = triangle17_2.Top
									triangle17_1.Left = triangle17_2.Left
									triangle17_1.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h
			
			'chiffres pour l'opération
			
			If trg2 = 1 Then
				
				' c2 is filled like c1 but with the left-side pairing. Row one pairs chiffre2g
				' with chiffre1d, and row two pairs chiffre3d with chiffre1g.
				Dim c2 As New calculseul
				c2.Show()
				
				If operation = 1 Then
					
					c2.chiffre1.Text = chiffre2g
					c2.chiffre2.Text = chiffre1d
					c2.signe1.Text = "+"
					
				ElseIf operation = 2 Then
					
					' For subtraction and division the greater value by > goes first. On equality
					' chiffre1d goes first.
					If chiffre2g > chiffre1d Then
						
						c2.chiffre1.Text = chiffre2g
						c2.chiffre2.Text = chiffre1d
					Else
						c2.chiffre1.Text = chiffre1d
						c2.chiffre2.Text = chiffre2g
					End If
					c2.signe1.Text = "-"
					
					'chiffres pour l'opération
				ElseIf operation = 3 Then
					
					Randomize()
					' The operand order is a coin flip between 1 and 2, drawn as in the right-side
					' attempt.
					mul = Int(2 * Rnd() + 1)
					
					'determination des chiffres
					If mul = 1 Then
						c2.chiffre1.Text = chiffre2g
						c2.chiffre2.Text = chiffre1d
					Else
						c2.chiffre1.Text = chiffre1d
						c2.chiffre2.Text = chiffre2g
					End If
					c2.signe1.Text = "x"
					
				ElseIf operation = 4 Then
					
					If chiffre2g > chiffre1d Then
						c2.chiffre1.Text = chiffre2g
						c2.chiffre2.Text = chiffre1d
					Else
						c2.chiffre1.Text = chiffre1d
						c2.chiffre2.Text = chiffre2g
					End If
					c2.signe1.Text = ":"
				End If
				
				'chiffres des dizaines
				If trd2 = 1 Then
					
					'chiffres pour l'opération
					If operation = 1 Then
						
						c2.chiffre3.Text = chiffre3d
						c2.chiffre4.Text = chiffre1g
						c2.signe2.Text = "+"
						
					ElseIf operation = 2 Then
						
						If chiffre3d > chiffre1g Then
							c2.chiffre3.Text = chiffre3d
							c2.chiffre4.Text = chiffre1g
						Else
							c2.chiffre3.Text = chiffre1g
							c2.chiffre4.Text = chiffre3d
						End If
						c2.signe2.Text = "-"
						
						'chiffres pour l'opération
					ElseIf operation = 3 Then
						
						Randomize()
						mul = Int(2 * Rnd() + 1)
						
						'determination des chiffres
						If mul = 1 Then
							c2.chiffre3.Text = chiffre3d
							c2.chiffre4.Text = chiffre1g
						Else
							c2.chiffre3.Text = chiffre1g
							c2.chiffre4.Text = chiffre3d
						End If
						c2.signe2.Text = "x"
						
					ElseIf operation = 4 Then
						
						If chiffre3d > chiffre1g Then
							c2.chiffre3.Text = chiffre3d
							c2.chiffre4.Text = chiffre1g
						Else
							c2.chiffre3.Text = chiffre1g
							c2.chiffre4.Text = chiffre3d
						End If
						c2.signe2.Text = ":"
					End If
				End If
				
				'chiffres des unites
				If trh2 = 1 Then
					
					'chiffres pour l'opération
					If operation = 1 Then
						
						c2.chiffre5.Text = chiffre4h
						c2.chiffre6.Text = chiffre1b
						c2.signe3.Text = "+"
						
					ElseIf operation = 2 Then
						
						If chiffre4h > chiffre1b Then
							c2.chiffre5.Text = chiffre4h
							c2.chiffre6.Text = chiffre1b
						Else
							c2.chiffre5.Text = chiffre1b
							c2.chiffre6.Text = chiffre4h
						End If
						c2.signe3.Text = "-"
						
						'chiffres pour l'opération
					ElseIf operation = 3 Then
						
						Randomize()
						mul = Int(2 * Rnd() + 1)
						
						'determination des chiffres
						If mul = 1 Then
							c2.chiffre5.Text = chiffre4h
							c2.chiffre6.Text = chiffre1b
						Else
							c2.chiffre5.Text = chiffre1b
							c2.chiffre6.Text = chiffre4h
						End If
						c2.signe3.Text = "x"
						
					ElseIf operation = 4 Then
						
						If chiffre4h > chiffre1b Then
							c2.chiffre5.Text = chiffre4h
							c2.chiffre6.Text = chiffre1b
						Else
							c2.chiffre5.Text = chiffre1b
							c2.chiffre6.Text = chiffre4h
						End If
						c2.signe3.Text = ":"
					End If
				End If
				
				'retrait des textbox en trop
				
				If trd2 = 0 Then
					' Rows without a neighbour are blanked and their result boxes disabled, the
					' same way as for c1.
					c2.chiffre3.Text = "/"
					c2.chiffre4.Text = "/"
					c2.resultat2.Text = "/"
					c2.resultat2.Enabled = False
				End If
				If trh2 = 0 Then
					c2.chiffre5.Text = "/"
					c2.chiffre6.Text = "/"
					c2.resultat3.Text = "/"
					c2.resultat3.Enabled = False
				End If
				
				If trd2 = 0 And trh2 = 0 Then
					c2.total.Text = "/"
					c2.total.Enabled = False
				End If
				
				'les maths
				If chiffremultiple = 1 Then
					c2.m1.Text = nombrechiffre & " x"
					c2.m2.Text = nombrechiffre & " x"
					If trd2 = 1 Then
						c2.m3.Text = nombrechiffre & " x"
						c2.m4.Text = nombrechiffre & " x"
					End If
					If trh2 = 1 Then
						c2.m5.Text = nombrechiffre & " x"
						c2.m6.Text = nombrechiffre & " x"
					End If
				End If
				
				
			End If
		End If
		
		'3ème partie du programme , trg =0
		
		'couleur 1
		
		If trg1 = 0 And trg2 = 0 Then
			
			' This third attempt runs only when neither side attempt found an anchor. Here the
			' piece is tried directly above an anchor, keyed on the anchor's h code.
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								
								'couleur du triangle
								couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
								
								couleur_triangle()
								
								' Adding 53 shifts the anchor's Top up one row, giving a ±10 px
								' window around Top − 53 with Left within ±10. Example: an anchor
								' at Top 200, Left 60 and the piece at Top 150, Left 58 give 150 −
								' 200 + 53 = 3 and −2, so the piece snaps to Top 147, Left 60.
								If triangle17_1.Top - ctrl.Top + 53 <= 10 And triangle17_1.Top - ctrl.Top + 53 >= -10 And triangle17_1.Left - ctrl.Left <= 10 And triangle17_1.Left - ctrl.Left >= -10 Then
									
									If couleur = 1 Or couleur = 4 Then
										
										'chiffres des centaines
										chiffre = "coul" & Mid(triangle, 9, 12) & "h"
										chiffrage()
										
										' chiffre2h is paired with chiffre1b in row one of c3.
										chiffre2h = chiffreh
										
										triangle17_1.Top = ctrl.Top - 53
										triangle17_1.Left = ctrl.Left
										
										triangle17_1.Enabled = False
										
										trg3 = 1
									Else
										triangle17_1.Top = triangle17_2.Top
										triangle17_1.Left = triangle17_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			
			'résolution
			'les centaines
			
			If trg3 = 1 Then
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									
									'couleur du triangle
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									
									couleur_triangle()
									
									' After snapping above, neighbours are searched for at exactly
									' ±30 px on the same Top. A left neighbour needs d code 2 or
									' 4.
									If triangle17_1.Left - 30 = ctrl2.Left And triangle17_1.Top = ctrl2.Top Then
										
										If couleur = 2 Or couleur = 4 Then
											
											'chiffres des centaines
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle17_1.Top = triangle17_2.Top
											triangle17_1.Left = triangle17_2.Left
											triangle17_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl2
					Next d
				Next c
			End If
			'les dizaines
			
			If trg3 = 1 Then
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									
									'couleur du triangle
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									
									couleur_triangle()
									
									' A right-hand neighbour at exactly Left + 30 needs g code 3
									' or 4. Any other code undoes the snap and exits.
									If triangle17_1.Left + 30 = ctrl3.Left And triangle17_1.Top = ctrl3.Top Then
										
										If couleur = 3 Or couleur = 4 Then
											
											'chiffres des centaines
											chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
											chiffrage()
											
											chiffre3g = chiffreg
											trd3 = 1
										Else
											triangle17_1.Top = triangle17_2.Top
											triangle17_1.Left = triangle17_2.Left
											triangle17_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If
			'les unités
			
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								' This overlap rejection also runs before the c3 form is created.
								If triangle17_1.Top = ctrl4.Top And triangle17_1.Left = ctrl4.Left And ctrl4.Name <> "triangle17_1" Then
									triangle17_1.Enabled = True
									triangle17_1.Top = triangle17_2.Top
									triangle17_1.Left = triangle17_2.Left
									triangle17_1.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h
			
			'chiffres pour l'opération
			
			If trg3 = 1 Then
				
				' c3 pairs chiffre2h with chiffre1b in row one and chiffre3d with chiffre1g in row
				' two, using the same sign and ordering rules as c1 and c2.
				Dim c3 As New calculseul
				c3.Show()
				
				If operation = 1 Then
					
					c3.chiffre1.Text = chiffre2h
					c3.chiffre2.Text = chiffre1b
					c3.signe1.Text = "+"
					
				ElseIf operation = 2 Then
					
					If chiffre2h > chiffre1b Then
						
						c3.chiffre1.Text = chiffre2h
						c3.chiffre2.Text = chiffre1b
					Else
						c3.chiffre1.Text = chiffre1b
						c3.chiffre2.Text = chiffre2h
					End If
					c3.signe1.Text = "-"
					
					'chiffres pour l'opération
				ElseIf operation = 3 Then
					
					Randomize()
					mul = Int(2 * Rnd() + 1)
					
					'determination des chiffres
					If mul = 1 Then
						c3.chiffre1.Text = chiffre2h
						c3.chiffre2.Text = chiffre1b
					Else
						c3.chiffre1.Text = chiffre1b
						c3.chiffre2.Text = chiffre2h
					End If
					c3.signe1.Text = "x"
					
				ElseIf operation = 4 Then
					
					If chiffre2h > chiffre1b Then
						c3.chiffre1.Text = chiffre2h
						c3.chiffre2.Text = chiffre1b
					Else
						c3.chiffre1.Text = chiffre1b
						c3.chiffre2.Text = chiffre2h
					End If
					c3.signe1.Text = ":"
				End If
				
				'chiffres des dizaines
				If trd3 = 1 Then
					
					'chiffres pour l'opération
					If operation = 1 Then
						
						c3.chiffre3.Text = chiffre3d
						c3.chiffre4.Text = chiffre1g
						c3.signe2.Text = "+"
						
					ElseIf operation = 2 Then
						
						If chiffre3d > chiffre1g Then
							c3.chiffre3.Text = chiffre3d
							c3.chiffre4.Text = chiffre1g
						Else
							c3.chiffre3.Text = chiffre1g
							c3.chiffre4.Text = chiffre3d
						End If
						c3.signe2.Text = "-"
						
						'chiffres pour l'opération
					ElseIf operation = 3 Then
						
						Randomize()
						mul = Int(2 * Rnd() + 1)
						
						'determination des chiffres
						If mul = 1 Then
							c3.chiffre3.Text = chiffre3d
							c3.chiffre4.Text = chiffre1g
						Else
							c3.chiffre3.Text = chiffre1g
							c3.chiffre4.Text = chiffre3d
						End If
						c3.signe2.Text = "x"
						
					ElseIf operation = 4 Then
						
						If chiffre3d > chiffre1g Then
							c3.chiffre3.Text = chiffre3d
							c3.chiffre4.Text = chiffre1g
						Else
							c3.chiffre3.Text = chiffre1g
							c3.chiffre4.Text = chiffre3d
						End If
						c3.signe2.Text = ":"
					End If
				End If
				
				'chiffres des unites
				If trh3 = 1 Then
					
					'chiffres pour l'opération
					If operation = 1 Then
						
						c3.chiffre5.Text = chiffre4h
						c3.chiffre6.Text = chiffre1b
						c3.signe3.Text = "+"
						
					ElseIf operation = 2 Then
						
						If chiffre4h > chiffre1b Then
							c3.chiffre5.Text = chiffre4h
							c3.chiffre6.Text = chiffre1b
						Else
							c3.chiffre5.Text = chiffre1b
							c3.chiffre6.Text = chiffre4h
						End If
						c3.signe3.Text = "-"
						
						'chiffres pour l'opération
					ElseIf operation = 3 Then
						
						Randomize()
						mul = Int(2 * Rnd() + 1)
						
						'determination des chiffres
						If mul = 1 Then
							c3.chiffre5.Text = chiffre4h
							c3.chiffre6.Text = chiffre1b
						Else
							c3.chiffre5.Text = chiffre1b
							c3.chiffre6.Text = chiffre4h
						End If
						c3.signe3.Text = "x"
						
					ElseIf operation = 4 Then
						
						If chiffre4h > chiffre1b Then
							c3.chiffre5.Text = chiffre4h
							c3.chiffre6.Text = chiffre1b
						Else
							c3.chiffre5.Text = chiffre1b
							c3.chiffre6.Text = chiffre4h
						End If
						c3.signe3.Text = ":"
					End If
				End If
				
				'retrait des textbox en trop
				
				If trd3 = 0 Then
					' As with c1 and c2, each empty row is blanked with "/" and its result box
					' disabled. total is blanked only when both extra rows are empty.
					c3.chiffre3.Text = "/"
					c3.chiffre4.Text = "/"
					c3.resultat2.Text = "/"
					c3.resultat2.Enabled = False
				End If
				
				If trh3 = 0 Then
					c3.chiffre5.Text = "/"
					c3.chiffre6.Text = "/"
					c3.resultat3.Text = "/"
					c3.resultat3.Enabled = False
				End If
				
				If trd3 = 0 And trh3 = 0 Then
					c3.total.Text = "/"
					c3.total.Enabled = False
				End If
				
				'les maths
				If chiffremultiple = 1 Then
					c3.m1.Text = nombrechiffre & " x"
					c3.m2.Text = nombrechiffre & " x"
					If trd3 = 1 Then
						c3.m3.Text = nombrechiffre & " x"
						c3.m4.Text = nombrechiffre & " x"
					End If
					If trh3 = 1 Then
						c3.m5.Text = nombrechiffre & " x"
						c3.m6.Text = nombrechiffre & " x"
					End If
				End If
				
				
			End If
		End If
		
		' The counter moves only when one attempt snapped and no neighbour or overlap check
		' rejected the drop, because each rejection exits before reaching this point.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			
			compteurtriangle = compteurtriangle + 1
			' compteurtriangle is assigned to Text without an explicit conversion, which Option
			' Strict Off permits.
			compteur.Text = compteurtriangle
		End If
		
		' When no anchor was within any snap window, the piece goes back to triangle17_2's
		' position. Enabled is not changed on this path.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			
			triangle17_1.Top = triangle17_2.Top
			triangle17_1.Left = triangle17_2.Left
			
		End If
	End Sub
End Class
