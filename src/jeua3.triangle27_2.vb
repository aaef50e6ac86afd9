' Handles the release of the dragged triangle27_2 tile: it tries to snap the tile against a tile
' already placed in Panel1, checks the other edges the snapped tile now touches, and opens a
' calculseul window with one operation per touching edge. Three anchor positions are tried in
' turn: to the right of a placed tile, to its left, then below it. The flags trg1, trg2 and trg3
' make sure only the first one that matches is used. Edge colours pass through couleur1 into
' couleur_triangle, and edge numbers pass through chiffre into chiffrage; both results are read
' back from shared form fields. A colour mismatch or an occupied slot sends the tile back to
' triangle27_1's position and ends the handler, while a successful drop increments
' compteurtriangle.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Color
Partial Public Class jeua3
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' The right button swaps this tile for triangle27_3 and brings that one to the front. The left
	''' button ends the drag. The placement checks below do not run after a right release.
	''' </summary>
	Private Sub triangle27_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_2.MouseUpEvent
		If e.button = 2 Then
			triangle27_2.Visible = False
			triangle27_3.Visible = True
			triangle27_3.BringToFront()
			Exit Sub
		End If
		' Any button code other than 2 goes on to the placement checks, but only code 1 clears
		' _mouseDown.
		If e.button = 1 Then
			_mouseDown = False
		End If
		
		'réinitialise les variables
		trg1 = 0
		' These flags are form fields that keep their values from the previous drop, so they must
		' be zeroed before the searches set them. The trg flags record which anchor matched, and
		' trd and trh mark whether the second and third rows of the window get filled.
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		' These are this tile's own edge numbers. In every row below, g is paired with a
		' neighbour's d edge, d with a neighbour's g edge, and h with either a b edge or, in the
		' third branch, the first row's anchor.
		chiffre1g = 7
		chiffre1d = 4
		chiffre1h = 5
		
		'vérifie si un triangle est proche des triangles du panel1
		For a = 1 To 61
			' Only names ending in _1, _3 or _5 with indexes 1 to 61 are tried as anchors. Each
			' name is matched by scanning every control in Panel1, so a name with no control is
			' simply skipped.
			For b = 1 To 5 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' Not binds looser than =, so this tests for a disabled tile, which counts
						' as already placed. The height test allows a snap only while this tile's
						' top is more than one triangle1_1 height above socle1's top.
						If Not ctrl.Enabled = True And triangle27_2.Top < socle1.Top - triangle1_1.Height Then
							' Mid from character 9 drops the eight letters of "triangle". For
							' triangle12_3 the key becomes coul12_3d, the d edge of that tile.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							' couleur_triangle gets its key through couleur1, and the test below
							' reads its answer from couleur, so couleur1 must be set before the
							' call.
							Call couleur_triangle()
							' Snaps when this tile is within 10 px on both axes of the slot 30 px
							' right of the anchor. For an anchor at Left 200, Top 100, a tile at
							' 235, 95 gives offsets 5 and -5 and snaps to 230, 100.
							If (triangle27_2.Top - ctrl.Top <= 10 And triangle27_2.Top - ctrl.Top >= -10) And (triangle27_2.Left - (ctrl.Left + 30) <= 10 And triangle27_2.Left - (ctrl.Left + 30) >= -10) Then
								' The anchor's d edge accepts colour codes 1 or 4 only.
								If couleur = 1 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									' chiffrage takes its key from chiffre and leaves the number
									' of a d edge in chiffred.
									Call chiffrage()
									chiffre2d = chiffred
									triangle27_2.Top = ctrl.Top
									triangle27_2.Left = ctrl.Left + 30
									' Disabling the tile marks it as placed, which is what every
									' search for placed tiles tests.
									triangle27_2.Enabled = False
									trg1 = 1
								Else
									' A colour mismatch rejects the drop: the tile moves to
									' triangle27_1's position and no window or count follows.
									triangle27_2.Top = triangle27_1.Top
									triangle27_2.Left = triangle27_1.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next 
			Next 
		Next 
		'vérifie si un triangle est proche du triangle du panel2
		If trg1 = 1 Then
			For c = 1 To 61
				For d = 1 To 5 Step 2
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							' Neighbour searches skip the socle height test, since the tile
							' already sits on the grid.
							If Not ctrl2.Enabled = True Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								Call couleur_triangle()
								' After the snap the tile is on exact offsets, so the neighbour
								' must match to the pixel: 30 px to the right on the same row. Its
								' g edge accepts codes 3 or 4.
								If triangle27_2.Left + 30 = ctrl2.Left And triangle27_2.Top = ctrl2.Top Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										Call chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										' A bad neighbour undoes the whole drop. The tile was
										' disabled by the snap, so it is re-enabled as well as
										' moved back.
										triangle27_2.Top = triangle27_1.Top
										triangle27_2.Left = triangle27_1.Left
										triangle27_2.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
		End If
		'vérifie si un triangle est proche du triangle du panel4  
		If trg1 = 1 Then
			For f = 1 To 61
				For g = 1 To 5 Step 2
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If Not ctrl3.Enabled = True Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
								Call couleur_triangle()
								' The tile above must sit exactly 53 px higher at the same Left.
								' Its b edge accepts codes 2 or 4 and is paired with this tile's
								' top number.
								If triangle27_2.Top - 53 = ctrl3.Top And triangle27_2.Left = ctrl3.Left Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
										Call chiffrage()
										chiffre4b = chiffreb
										trh1 = 1
									Else
										triangle27_2.Top = triangle27_1.Top
										triangle27_2.Left = triangle27_1.Left
										triangle27_2.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
		End If
		'vérifie si un triangle est proche du triangle du panel3 
		For h = 1 To 61
			' Checks even-numbered tiles (_2, _4, _6) for one already disabled at exactly this
			' spot. This runs whether or not a snap happened, and a hit means the slot is taken.
			' The name test stops the tile matching itself once the snap has disabled it.
			For i = 2 To 6 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If Not ctrl4.Enabled = True Then
							If triangle27_2.Top = ctrl4.Top And triangle27_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle27_2" Then
								triangle27_2.Enabled = True
								triangle27_2.Top = triangle27_1.Top
								triangle27_2.Left = triangle27_1.Left
								triangle27_2.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next 
			Next 
		Next 
		
		'calcule si trg1 = un
		If trg1 = 1 Then
			' calculseul is shown modelessly, so the handler keeps running and fills the window
			' after it appears. The first row always pairs the anchor's number with this tile's
			' touching edge.
			Dim calculseul1 As New calculseul
			calculseul1.Show()
			' operation picks the sign: 1 adds, 2 subtracts, 3 multiplies and 4 divides. For 2 and
			' 4, the operand that compares greater is written first.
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
				' Rnd gives a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1 or
				' 2, which picks the operand order at random.
				mul = Int((2 * Rnd()) + 1)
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
			' The second row pairs the right neighbour's g number with this tile's d number, using
			' the same sign rules as the first row.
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
					mul = Int((2 * Rnd()) + 1)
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
			' The third row pairs the upper tile's b number with this tile's top number.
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
					mul = Int((2 * Rnd()) + 1)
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
			' Rows with no neighbour show "/" and get a disabled result box. The total box is
			' disabled only when both extra rows are missing.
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
			If trd1 = 0 And trh1 = 0 Then
				calculseul1.total.Text = "/"
				calculseul1.total.Enabled = False
			End If
			' When chiffremultiple is 1, each filled operand label gets a nombrechiffre prefix,
			' such as 3 x. Rows marked "/" get no prefix.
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
		'calcule si 'trg2'=un
		If trg1 = 0 Then
			
			
			' The second anchor try runs only when no right-side snap happened. It places the tile
			' 30 px left of a placed tile, whose g edge then touches this tile's d edge.
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If Not ctrl.Enabled = True And triangle27_2.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								Call couleur_triangle()
								' The target is 30 px left of the anchor. For an anchor at Left
								' 200, the target is 170, so a tile at 175 has offset 5 and snaps.
								If (triangle27_2.Top - ctrl.Top <= 10 And triangle27_2.Top - ctrl.Top >= -10) And triangle27_2.Left - (ctrl.Left - 30) <= 10 And triangle27_2.Left - (ctrl.Left - 30) >= -10 Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										Call chiffrage()
										chiffre2g = chiffreg
										triangle27_2.Top = ctrl.Top
										triangle27_2.Left = ctrl.Left - 30
										triangle27_2.Enabled = False
										trg2 = 1
										' gauche is set only on this path and is not read anywhere
										' in this handler.
										gauche = 1
									Else
										triangle27_2.Top = triangle27_1.Top
										triangle27_2.Left = triangle27_1.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
			'vérifie si un triangle est proche du triangle du panel2
			If trg2 = 1 Then
				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If Not ctrl2.Enabled = True Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									Call couleur_triangle()
									' The second neighbour must be exactly 30 px to the left, with
									' a d edge of code 1 or 4 that pairs with this tile's g
									' number.
									If triangle27_2.Left - 30 = ctrl2.Left And triangle27_2.Top = ctrl2.Top Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											Call chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle27_2.Top = triangle27_1.Top
											triangle27_2.Left = triangle27_1.Left
											triangle27_2.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			'vérifie si un triangle est proche du triangle du panel4
			If trg2 = 1 Then
				For f = 1 To 61
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If Not ctrl3.Enabled = True Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
									Call couleur_triangle()
									' The tile above is checked the same way as in the first
									' branch, storing into chiffre4b and trh2.
									If triangle27_2.Top - 53 = ctrl3.Top And triangle27_2.Left = ctrl3.Left Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
											Call chiffrage()
											chiffre4b = chiffreb
											trh2 = 1
										Else
											triangle27_2.Top = triangle27_1.Top
											triangle27_2.Left = triangle27_1.Left
											triangle27_2.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			'vérifie si un triangle est proche du triangle du panel3 
			For h = 1 To 61
				' Runs the same occupied-slot check as for the first anchor, before any window
				' opens.
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If Not ctrl4.Enabled = True Then
								If triangle27_2.Top = ctrl4.Top And triangle27_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle27_2" Then
									triangle27_2.Enabled = True
									triangle27_2.Top = triangle27_1.Top
									triangle27_2.Left = triangle27_1.Left
									triangle27_2.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next 
				Next 
			Next 
			'calcule si trg2 = un
			If trg2 = 1 Then
				' The rows are the anchor's g with 1d, the left neighbour's d with 1g, and the
				' upper tile's b with 1h.
				Dim calculseul2 As New calculseul
				calculseul2.Show()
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
					mul = Int((2 * Rnd()) + 1)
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
						mul = Int((2 * Rnd()) + 1)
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
						mul = Int((2 * Rnd()) + 1)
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
		
		
		If trg1 = 0 And trg2 = 0 Then
			' The third try runs only when neither side snap happened. It places the tile 53 px
			' below a placed tile and pairs that tile's b edge with this tile's top number.
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If Not ctrl.Enabled = True And triangle27_2.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
								Call couleur_triangle()
								' For an anchor at Top 100, Left 200, a tile at Top 160 gives 160
								' - 100 - 53 = 7, within 10, so it snaps to 153, 200.
								If (triangle27_2.Top - ctrl.Top - 53 <= 10 And triangle27_2.Top - ctrl.Top - 53 >= -10) And (triangle27_2.Left - ctrl.Left <= 10 And triangle27_2.Left - ctrl.Left >= -10) Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "b"
										Call chiffrage()
										chiffre2b = chiffreb
										triangle27_2.Top = ctrl.Top + 53
										triangle27_2.Left = ctrl.Left
										triangle27_2.Enabled = False
										trg3 = 1
									Else
										triangle27_2.Top = triangle27_1.Top
										triangle27_2.Left = triangle27_1.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next 
				Next 
			Next 
			
			'vérifie si un triangle est proche du triangle du panel2
			If trg3 = 1 Then
				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If Not ctrl2.Enabled = True Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									Call couleur_triangle()
									' The left neighbour must be exactly 30 px to the left, and
									' its d edge pairs with this tile's g number.
									If triangle27_2.Left - 30 = ctrl2.Left And triangle27_2.Top = ctrl2.Top Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											Call chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle27_2.Top = triangle27_1.Top
											triangle27_2.Left = triangle27_1.Left
											triangle27_2.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			'vérifie si un triangle est proche du triangle du panel4
			If trg3 = 1 Then
				For f = 1 To 61
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If Not ctrl3.Enabled = True Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									Call couleur_triangle()
									' In this branch the third row comes from a right neighbour's
									' g edge, not from a tile above, and it is paired with 1d.
									If triangle27_2.Left + 30 = ctrl3.Left And triangle27_2.Top = ctrl3.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											Call chiffrage()
											chiffre4g = chiffreg
											trh3 = 1
										Else
											triangle27_2.Top = triangle27_1.Top
											triangle27_2.Left = triangle27_1.Left
											triangle27_2.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next 
					Next 
				Next 
			End If
			'vérifie si un triangle est proche du triangle du panel3 
			For h = 1 To 61
				' Runs the same occupied-slot check again, now against the below-anchor position.
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If Not ctrl4.Enabled = True Then
								If triangle27_2.Top = ctrl4.Top And triangle27_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle27_2" Then
									triangle27_2.Enabled = True
									triangle27_2.Top = triangle27_1.Top
									triangle27_2.Left = triangle27_1.Left
									triangle27_2.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next 
				Next 
			Next 
			' The rows are the anchor's b with 1h, the left neighbour's d with 1g, and the right
			' neighbour's g with 1d.
			If trg3 = 1 Then
				Dim calculseul3 As New calculseul
				calculseul3.Show()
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
					mul = Int((2 * Rnd()) + 1)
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
						mul = Int((2 * Rnd()) + 1)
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
						mul = Int((2 * Rnd()) + 1)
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
		
		
		' When no anchor matched, the tile returns to triangle27_1's position, with no window and
		' no count.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle27_2.Top = triangle27_1.Top
			triangle27_2.Left = triangle27_1.Left
		End If
		' A successful drop counts once, whichever anchor was used, and compteur shows the new
		' total.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = CStr(compteurtriangle)
		End If
		
	End Sub
End Class
