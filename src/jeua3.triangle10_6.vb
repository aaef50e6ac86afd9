' Decides, when the triangle10_6 piece is released on the board, whether it fits against the
' triangles already placed, and turns each fit into an arithmetic exercise. Three attempts follow
' one pattern. A name scan over Panel1 finds disabled odd-numbered triangles, and the touching
' side is tested by setting couleur1, calling couleur_triangle, then reading couleur. The number
' comes from setting chiffre, calling chiffrage, then reading chiffred, chiffreg or chiffreb.
' Exact-offset scans then look for up to two more neighbours, and an overlap scan over
' even-numbered triangles can cancel the drop. The flags and values gathered fill a calculseul
' window, which also uses the form-level operation, chiffremultiple and nombrechiffre settings.
Option Strict Off
Option Explicit On

Partial Public Class jeua3
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' Handles the drop of triangle10_6. The piece is tried beside a placed piece first on one
	''' side, then on the other side, then below one. A successful snap opens one exercise window
	''' and adds one to the counter. A rejected drop sends the piece back to triangle10_1's
	''' position. The rest of the handler does not run after a right release.
	''' </summary>
	Private Sub triangle10_6_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_6.MouseUpEvent
		
		' Button code 2 swaps the pieces: triangle10_6 is hidden and triangle10_1 is shown on top
		' instead, before any flag, position or counter is touched.
		If eventArgs.button = 2 Then
			
			triangle10_6.Visible = False
			triangle10_1.Visible = True
			triangle10_1.BringToFront()
			Exit Sub
		End If
		
		' Only button code 1 clears the drag flag; a release with any code other than 1 or 2 still
		' runs all of the snap logic below with _mouseDown left as it was.
		If eventArgs.button = 1 Then 'permet deplacement triangle 
			
			_mouseDown = False
		End If
		
		' All nine flags are cleared so every drop starts fresh: trgN marks a snap in attempt N,
		' and trdN and trhN mark whether rows two and three of that attempt's window get filled.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		
		trg2 = 0
		trd2 = 0
		trh2 = 0
		
		trg3 = 0
		trd3 = 0
		trh3 = 0
		
		' These are the piece's own side values. Across all three attempts, 3 is paired with a
		' neighbour on the left, 2 with a neighbour on the right and 7 with a neighbour above.
		chiffre1g = 3
		chiffre1d = 2
		chiffre1h = 7
		
		' Builds every name from triangle1_1 to triangle61_5 with odd second indices only and
		' compares it with each control in Panel1. The scan does not stop after a snap, so later
		' placed pieces are tested against the already snapped position.
		For a = 1 To 61
			For b = 1 To 5 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls 
					If ctrl.Name = triangle Then 
					' A disabled control is one that is already placed. The drop must also be
					' above the socle1 line by triangle1_1's height: with socle1.Top 400 and a
					' height of 50, Top must be under 350, or this pass tries nothing.
					If Not ctrl.Enabled And triangle10_6.Top < socle1.Top - triangle1_1.Height Then 
						' Mid from character 9 skips the eight letters of "triangle", so
						' "triangle10_3" gives "coul10_3d"; the length 12 only caps the rest.
						couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
						' couleur_triangle takes no arguments, so couleur1 must be set just before
						' the call and couleur must be read just after it; this order has to be
						' kept.
						couleur_triangle()
						' Snap window: Top within 10 of the placed piece, and Left within 10 of a
						' point 30 to its right. For example, ctrl.Left 120 gives a target of 150,
						' so a Left from 140 to 160 qualifies.
						If triangle10_6.Top - ctrl.Top <= 10 And  triangle10_6.Top - ctrl.Top >= - 10 And triangle10_6.Left - (ctrl.Left + 30)  <= 10 And triangle10_6.Left - (ctrl.Left + 30) >= - 10 Then 
							
								' Only codes 2 and 4 accept the piece on this side; any other code
								' sends the piece home at once, with no window and no count.
								If couleur = 2 Or couleur = 4  Then 
									' The same name is handed to chiffrage through chiffre, and
									' chiffred, read right after, becomes the neighbour value for
									' row one.
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									chiffrage()
									chiffre2d = chiffred
									
								' The snap sets exact grid coordinates. The later neighbour and
								' overlap scans rely on this, because they compare with = instead
								' of a tolerance. Disabling the piece marks it as placed.
								triangle10_6.Top = ctrl.Top
								triangle10_6.Left = ctrl.Left + 30
								triangle10_6.Enabled =  False
									trg1  = 1
								Else 
									triangle10_6.Top = triangle10_1.Top
									triangle10_6.Left = triangle10_1.Left
									Exit Sub
								End If 
							End If
					End If	
					End If
				
				Next ctrl
			Next b
		Next a
		' The further neighbour scans run only after a snap, because they measure exact offsets
		' from the snapped position.
		If trg1 = 1 Then 
		
		For c = 1 To 61
			For d = 1 To 5 Step 2
				triangle2 = "triangle" & c & "_" & d
				For Each ctrl2 In Panel1.Controls 
					If ctrl2.Name = triangle2 Then 
						If Not ctrl2.Enabled Then 
							couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
							couleur_triangle()
							' Looks for a placed piece exactly 30 to the right at the same Top,
							' tested on its "g" code. Codes 1 or 4 fill row two through chiffre3g;
							' any other code cancels the whole drop.
							If triangle10_6.Left + 30 = ctrl2.Left And triangle10_6.Top = ctrl2.Top Then 
								
								If couleur = 1 Or couleur = 4  Then 
									chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
									chiffrage()
									chiffre3g = chiffreg
									trd1 = 1
								Else 
									' The snap already disabled the piece, so rejecting it here
									' also re-enables it. trg1 stays 1, but Exit Sub skips the
									' window and the counter.
									triangle10_6.Top = triangle10_1.Top
									triangle10_6.Left = triangle10_1.Left
									triangle10_6.Enabled = True
									Exit Sub
								End If 
							End If
						End If
					End If
					
				Next ctrl2
				
				
			Next d
		Next c
		
		
		
		End If
		
		' Row three needs a placed piece exactly 53 above at the same Left, tested on its "b"
		' code; codes 3 or 4 keep its number in chiffre4b.
		If trg1 = 1 Then 
		
		For f = 1 To 61
			For g = 1 To 5 Step 2
				triangle3 = "triangle" & f & "_" & g
				For Each ctrl3 In Panel1.Controls 
					If ctrl3.Name = triangle3 Then 
						If Not ctrl3.Enabled Then 
							couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
							couleur_triangle()
							If triangle10_6.Top - 53 = ctrl3.Top And triangle10_6.Left = ctrl3.Left Then 
								
								If couleur = 3 Or couleur = 4  Then 
									chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
									chiffrage()
									chiffre4b = chiffreb
									trh1 = 1
								Else 
									triangle10_6.Top = triangle10_1.Top
									triangle10_6.Left = triangle10_1.Left
									triangle10_6.Enabled = True
									Exit Sub
								End If 
							End If
						End If
					End If
					
				Next ctrl3
				
				
			Next g
		Next f
		
		End If
		' Overlap scan over placed pieces with even second indices (_2, _4, _6). It runs whether
		' or not the snap succeeded, and an exact match on both coordinates sends the piece home
		' before any window opens. The name test stops the piece from matching itself.
		For h = 1 To 61
			For i = 2 To 6 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls 
					If ctrl4.Name = triangle4 Then 
						If Not ctrl4.Enabled Then 
							If triangle10_6.Top = ctrl4.Top And triangle10_6.Left = ctrl4.Left And ctrl4.Name <> "triangle10_6" Then 
								triangle10_6.Enabled = True
								triangle10_6.Top = triangle10_1.Top
								triangle10_6.Left = triangle10_1.Left
								triangle10_6.Enabled = True
								Exit Sub
							End If
						End If
					End If
					
				Next ctrl4
			Next i
		Next h
		
		
		' The window for the first attempt. Its rows follow trd1 and trh1, and a new calculseul is
		' created and shown on each successful drop.
		If trg1 = 1 Then 
			
		
		
		Dim calcul As calculseul
		calcul = New calculseul
		calcul.Show()
		
		' operation chooses how each row is laid out. With 1 the neighbour value comes first, with
		' 2 and 4 the larger value comes first, and with 3 the order is random. Any other value
		' leaves the row's texts as they were.
		If operation = 1 Then 
			
			calcul.chiffre1.Text = chiffre2d
			calcul.chiffre2.Text = chiffre1g
			calcul.signe1.Text = "+"
		Else 
			If operation = 2 Then 
				' Larger first: chiffre2d 5 against 3 shows "5 - 3", while chiffre2d 2 shows "3 -
				' 2"; a tie puts the piece's value first.
				If chiffre2d > chiffre1g Then 
					calcul.chiffre1.Text = chiffre2d
					calcul.chiffre2.Text = chiffre1g
				Else 
					calcul.chiffre1.Text = chiffre1g
					calcul.chiffre2.Text = chiffre2d
				End If
				calcul.signe1.Text = "-"
			Else 
				If operation = 3 Then 
					Randomize()
					' Randomize reseeds the generator. Rnd is in [0, 1), so Int(2 * Rnd() + 1) is
					' 1 or 2; for example, Rnd 0.7 gives Int(2.4) = 2, which puts the piece's
					' value first.
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then 
						calcul.chiffre1.Text = chiffre2d
						calcul.chiffre2.Text = chiffre1g
					Else 
						calcul.chiffre1.Text = chiffre1g
						calcul.chiffre2.Text = chiffre2d
					End If
					calcul.signe1.Text = "x"
				Else 
					If operation = 4 Then 
						If chiffre2d > chiffre1g Then 
							calcul.chiffre1.Text = chiffre2d
							calcul.chiffre2.Text = chiffre1g
						Else 
							calcul.chiffre1.Text = chiffre1g
							calcul.chiffre2.Text = chiffre2d
						End If
						calcul.signe1.Text = ":"
					End If
				End If
			End If
		End If
		' Row two pairs the right neighbour's chiffre3g with the piece's 2, using the same four
		' layout rules as row one.
		If trd1 = 1 Then 
			If operation = 1 Then 
				
				calcul.chiffre3.Text = chiffre3g
				calcul.chiffre4.Text = chiffre1d
				calcul.signe2.Text = "+"
			Else 
				If operation = 2 Then 
					If chiffre3g > chiffre1d Then 
						calcul.chiffre3.Text = chiffre3g
						calcul.chiffre4.Text = chiffre1d
					Else 
						calcul.chiffre3.Text = chiffre1d
						calcul.chiffre4.Text = chiffre3g
					End If
					calcul.signe2.Text = "-"
				Else 
					If operation = 3 Then 
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then 
							calcul.chiffre3.Text = chiffre3g
							calcul.chiffre4.Text = chiffre1d
						Else 
							calcul.chiffre3.Text = chiffre1d
							calcul.chiffre4.Text = chiffre3g
						End If
						calcul.signe2.Text = "x"
					Else 
						If operation = 4 Then 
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
				End If
			End If
		End If
		' Row three pairs the upper neighbour's chiffre4b with the piece's 7.
		If trh1 = 1 Then 
			If operation = 1 Then 
				
				calcul.chiffre5.Text = chiffre4b
				calcul.chiffre6.Text = chiffre1h
				calcul.signe3.Text = "+"
			Else 
				If operation = 2 Then 
					If chiffre4b > chiffre1h Then 
						calcul.chiffre5.Text = chiffre4b
						calcul.chiffre6.Text = chiffre1h
					Else 
						calcul.chiffre5.Text = chiffre1h
						calcul.chiffre6.Text = chiffre4b
					End If
					calcul.signe3.Text = "-"
				Else 
					If operation = 3 Then 
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then 
							calcul.chiffre5.Text = chiffre4b
							calcul.chiffre6.Text = chiffre1h
						Else 
							calcul.chiffre5.Text = chiffre1h
							calcul.chiffre6.Text = chiffre4b
						End If
						calcul.signe3.Text = "x"
					Else 
						If operation = 4 Then 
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
				End If
			End If
		End If
		' A row with no neighbour shows "/" in every box, and its answer box is disabled so it
		' cannot be filled in.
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
		' The total box is blanked and disabled only when both extra rows are empty.
		If trd1 = 0 And trh1 = 0 Then 
			calcul.total.Text = "/"
			calcul.total.Enabled = False
		End If
		' When chiffremultiple is 1, each used row's labels get nombrechiffre followed by " x", so
		' a value of 10 shows "10 x". Labels of unused rows are left as they were.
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
		
		
		' The second attempt runs only when the first made no snap. The piece is fitted to the
		' left of a placed piece, which is tested on its "g" code.
		If trg1 = 0 Then 
			
		
		For a = 1 To 61
			For b = 1 To 5 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls 
					If ctrl.Name = triangle Then 
						If Not ctrl.Enabled And triangle10_6.Top < socle1.Top - triangle1_1.Height Then 
							couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
							couleur_triangle()
							' This mirrors the first window: Left within 10 of ctrl.Left - 30, so
							' ctrl at 120 accepts a Left from 80 to 100.
							If triangle10_6.Top - ctrl.Top <= 10 And triangle10_6.Top - ctrl.Top >= - 10 And triangle10_6.Left - (ctrl.Left - 30) <= 10 And triangle10_6.Left - (ctrl.Left - 30) >= - 10 Then 
								
								If couleur = 1 Or couleur = 4  Then 
									chiffre = "coul" & Mid(triangle, 9, 12) & "g"
									chiffrage()
									chiffre2g = chiffreg
									triangle10_6.Top = ctrl.Top
									triangle10_6.Left = ctrl.Left - 30
									triangle10_6.Enabled =  False
									trg2  = 1
									' Only this attempt sets gauche, and this handler never clears
									' it, so it stays 1 after later drops.
									gauche = 1
								Else 
									triangle10_6.Top = triangle10_1.Top
									triangle10_6.Left = triangle10_1.Left
									Exit Sub
								End If 
							End If
						End If
					End If
					
				Next ctrl
				
			Next b
		Next a
		' The opposite side is now on the left: a placed piece exactly 30 to the left at the same
		' Top, read on its "d" code, fills row two through chiffre3d.
		If trg2 = 1 Then 
			
		
		For c = 1 To 61
			For d = 1 To 5 Step 2
				triangle2 = "triangle" & c & "_" & d
				For Each ctrl2 In Panel1.Controls 
					If ctrl2.Name = triangle2 Then 
						If Not ctrl2.Enabled Then 
							couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
							couleur_triangle()
							If triangle10_6.Left - 30 = ctrl2.Left And triangle10_6.Top = ctrl2.Top Then 
								
								If couleur = 2 Or couleur = 4  Then 
									chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
									chiffrage()
									chiffre3d = chiffred
									trd2 = 1
								Else 
									triangle10_6.Top = triangle10_1.Top
									triangle10_6.Left = triangle10_1.Left
									triangle10_6.Enabled = True
									Exit Sub
								End If 
							End If
						End If
					End If
					
				Next ctrl2
				
				
			Next d
		Next c
		End If
		
		' This is the same upper check as in the first attempt. It reuses chiffre4b and marks row
		' three through trh2.
		If trg2 = 1 Then 
		
		For f = 1 To 61
			For g = 1 To 5 Step 2
				triangle3 = "triangle" & f & "_" & g
				For Each ctrl3 In Panel1.Controls 
					If ctrl3.Name = triangle3 Then 
						If Not ctrl3.Enabled Then 
							couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
							couleur_triangle()
							If triangle10_6.Top - 53 = ctrl3.Top And triangle10_6.Left = ctrl3.Left Then 
								
								If couleur = 3 Or couleur = 4  Then 
									chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
									chiffrage()
									chiffre4b = chiffreb
									trh2 = 1
								Else 
									triangle10_6.Top = triangle10_1.Top
									triangle10_6.Left = triangle10_1.Left
									triangle10_6.Enabled = True
									Exit Sub
								End If 
							End If
						End If
					End If
					
				Next ctrl3
				
				
			Next g
		Next f
		End If
		' The overlap scan runs again, because this attempt may have moved the piece.
		For h = 1 To 61
			For i = 2 To 6 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls 
					If ctrl4.Name = triangle4 Then 
						If Not ctrl4.Enabled Then 
							If triangle10_6.Top = ctrl4.Top And triangle10_6.Left = ctrl4.Left And ctrl4.Name <> "triangle10_6" Then 
								triangle10_6.Enabled = True
								triangle10_6.Top = triangle10_1.Top
								triangle10_6.Left = triangle10_1.Left
								triangle10_6.Enabled = True
								Exit Sub
							End If
						End If
					End If
					
				Next ctrl4
			Next i
		Next h
		If trg2 = 1 Then 
		
		
		Dim calcul2 As calculseul
		calcul2 = New calculseul
		calcul2.Show()
		
		If operation = 1 Then 
			
			' Row one pairs the right neighbour's chiffre2g with the piece's 2. Row two below
			' pairs chiffre3d with 3, and row three pairs chiffre4b with 7.
			calcul2.chiffre1.Text = chiffre2g
			calcul2.chiffre2.Text = chiffre1d
			calcul2.signe1.Text = "+"
		Else 
			If operation = 2 Then 
				If chiffre2g > chiffre1d Then 
					calcul2.chiffre1.Text = chiffre2g
					calcul2.chiffre2.Text = chiffre1d
				Else 
					calcul2.chiffre1.Text = chiffre1d
					calcul2.chiffre2.Text = chiffre2g
				End If
				calcul2.signe1.Text = "-"
			Else 
				If operation = 3 Then 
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
				Else 
					If operation = 4 Then 
						If chiffre2g > chiffre1d Then 
							calcul2.chiffre1.Text = chiffre2g
							calcul2.chiffre2.Text = chiffre1d
						Else 
							calcul2.chiffre1.Text = chiffre1d
							calcul2.chiffre2.Text = chiffre2g
						End If
						calcul2.signe1.Text = ":"
					End If
				End If
			End If
		End If
		If trd2 = 1 Then 
			If operation = 1 Then 
				
				calcul2.chiffre3.Text = chiffre3d
				calcul2.chiffre4.Text = chiffre1g
				calcul2.signe2.Text = "+"
			Else 
				If operation = 2 Then 
					If chiffre3d > chiffre1g Then 
						calcul2.chiffre3.Text = chiffre3d
						calcul2.chiffre4.Text = chiffre1g
					Else 
						calcul2.chiffre3.Text = chiffre1g
						calcul2.chiffre4.Text = chiffre3d
					End If
					calcul2.signe2.Text = "-"
				Else 
					If operation = 3 Then 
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
					Else 
						If operation = 4 Then 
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
				End If
			End If
		End If
		If trh2 = 1 Then 
			If operation = 1 Then 
				
				calcul2.chiffre5.Text = chiffre4b
				calcul2.chiffre6.Text = chiffre1h
				calcul2.signe3.Text = "+"
			Else 
				If operation = 2 Then 
					If chiffre4b > chiffre1h Then 
						calcul2.chiffre5.Text = chiffre4b
						calcul2.chiffre6.Text = chiffre1h
					Else 
						calcul2.chiffre5.Text = chiffre1h
						calcul2.chiffre6.Text = chiffre4b
					End If
					calcul2.signe3.Text = "-"
				Else 
					If operation = 3 Then 
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then 
							calcul2.chiffre5.Text = chiffre4b
							calcul2.chiffre6.Text = chiffre1h
						Else 
							calcul2.chiffre5.Text = chiffre1h
							calcul2.chiffre6.Text = chiffre4b
						End If
						calcul2.signe3.Text = "x"
					Else 
						If operation = 4 Then 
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
				End If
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
		
		' The third attempt runs only when neither side fitted; the piece is placed under a placed
		' piece, which is tested on its "b" code.
		If trg1 = 0 And trg2 = 0 Then 
			
		
		For a = 1 To 61
			For b = 1 To 5 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls 
					If ctrl.Name = triangle Then 
						If Not ctrl.Enabled And triangle10_6.Top < socle1.Top - triangle1_1.Height Then 
							couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
							couleur_triangle()
							' Top must be within 10 of a point 53 below the placed piece, and Left
							' within 10 of its Left. For example, ctrl.Top 100 accepts a Top from
							' 143 to 163.
							If triangle10_6.Top - ctrl.Top - 53 <= 10 And triangle10_6.Top - ctrl.Top - 53 >= - 10 And triangle10_6.Left - ctrl.Left <= 10 And triangle10_6.Left - ctrl.Left >= - 10 Then 
								
								If couleur = 3 Or couleur = 4  Then 
									chiffre = "coul" & Mid(triangle, 9, 12) & "b"
									chiffrage()
									chiffre2b = chiffreb
									
                                    ' The piece snaps exactly 53 lower, the same offset that the
                                    ' other attempts use to look for an upper neighbour.
                                    triangle10_6.Top = ctrl.Top + 53
									triangle10_6.Left = ctrl.Left
									triangle10_6.Enabled =  False
									trg3  = 1
								Else 
									triangle10_6.Top = triangle10_1.Top
									triangle10_6.Left = triangle10_1.Left
									Exit Sub
								End If 
							End If
						End If
					End If
					
				Next ctrl
				
			Next b
		Next a
		' Side neighbours of the lowered piece: a piece 30 to the left, read on "d", fills row two
		' with chiffre3d; a piece 30 to the right, read on "g", fills row three with chiffre4g.
		If trg3 = 1 Then 
		
		For c = 1 To 61
			For d = 1 To 5 Step 2
				triangle2 = "triangle" & c & "_" & d
				For Each ctrl2 In Panel1.Controls 
					If ctrl2.Name = triangle2 Then 
						If Not ctrl2.Enabled Then 
							couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
							couleur_triangle()
							If triangle10_6.Left - 30 = ctrl2.Left And triangle10_6.Top = ctrl2.Top Then 
								
								If couleur = 2 Or couleur = 4  Then 
									chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
									chiffrage()
									chiffre3d = chiffred
									trd3 = 1
								Else 
									triangle10_6.Top = triangle10_1.Top
									triangle10_6.Left = triangle10_1.Left
									triangle10_6.Enabled = True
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
		
		For f = 1 To 61
			For g = 1 To 5 Step 2
				triangle3 = "triangle" & f & "_" & g
				For Each ctrl3 In Panel1.Controls 
					If ctrl3.Name = triangle3 Then 
						If Not ctrl3.Enabled Then 
							couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
							couleur_triangle()
							If triangle10_6.Left + 30 = ctrl3.Left And triangle10_6.Top = ctrl3.Top Then 
								
								If couleur = 1 Or couleur = 4  Then 
									chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
									chiffrage()
									chiffre4g = chiffreg
									trh3 = 1
								Else 
									triangle10_6.Top = triangle10_1.Top
									triangle10_6.Left = triangle10_1.Left
									triangle10_6.Enabled = True
									Exit Sub
								End If 
							End If
						End If
					End If
					
				Next ctrl3
				
				
			Next g
		Next f
		End If
		
		' The overlap scan runs a last time at the position this attempt produced.
		For h = 1 To 61
			For i = 2 To 6 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls 
					If ctrl4.Name = triangle4 Then 
						If Not ctrl4.Enabled Then 
							If triangle10_6.Top = ctrl4.Top And triangle10_6.Left = ctrl4.Left And ctrl4.Name <> "triangle10_6" Then 
								triangle10_6.Enabled = True
								triangle10_6.Top = triangle10_1.Top
								triangle10_6.Left = triangle10_1.Left
								triangle10_6.Enabled = True
								Exit Sub
							End If
						End If
					End If
					
				Next ctrl4
				
				
			Next i
		Next h
		
		If trg3 = 1 Then 
		
		Dim calcul3 As calculseul
		calcul3 = New calculseul
		calcul3.Show()
		
		If operation = 1 Then 
			
			' Row one pairs the upper neighbour's chiffre2b with 7. Row two pairs the left
			' neighbour's chiffre3d with 3, and row three pairs the right neighbour's chiffre4g
			' with 2.
			calcul3.chiffre1.Text = chiffre2b
			calcul3.chiffre2.Text = chiffre1h
			calcul3.signe1.Text = "+"
		Else 
			If operation = 2 Then 
				If chiffre2b > chiffre1h Then 
					calcul3.chiffre1.Text = chiffre2b
					calcul3.chiffre2.Text = chiffre1h
				Else 
					calcul3.chiffre1.Text = chiffre1h
					calcul3.chiffre2.Text = chiffre2b
				End If
				calcul3.signe1.Text = "-"
			Else 
				If operation = 3 Then 
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then
						calcul3.chiffre1.Text = chiffre2b
						calcul3.chiffre2.Text = chiffre1h
					Else 
						calcul3.chiffre1.Text = chiffre1h
						calcul3.chiffre2.Text = chiffre2b
					End If
					calcul3.signe1.Text = "x"
				Else 
					If operation = 4 Then 
					
					If chiffre2b > chiffre1h Then 
						calcul3.chiffre1.Text = chiffre2b
						calcul3.chiffre2.Text = chiffre1h
					Else 
						calcul3.chiffre1.Text = chiffre1h
						calcul3.chiffre2.Text = chiffre2b
					End If
					calcul3.signe1.Text = ":"
					
				End If
				End If
			End If
		End If
		If trd3 = 1 Then 
			If operation = 1 Then 
				
				calcul3.chiffre3.Text = chiffre3d
				calcul3.chiffre4.Text = chiffre1g
				calcul3.signe2.Text = "+"
			Else 
				If operation = 2 Then 
					If chiffre3d > chiffre1g Then 
						calcul3.chiffre3.Text = chiffre3d
						calcul3.chiffre4.Text = chiffre1g
					Else 
						calcul3.chiffre3.Text = chiffre1g
						calcul3.chiffre4.Text = chiffre3d
					End If
					calcul3.signe2.Text = "-"
				Else 
					If operation = 3 Then 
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
					Else 
						If operation = 4 Then 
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
				End If
			End If
		End If
		If trh3 = 1 Then 
			If operation = 1 Then 
				
				calcul3.chiffre5.Text = chiffre4g
				calcul3.chiffre6.Text = chiffre1d
				calcul3.signe3.Text = "+"
			Else 
				If operation = 2 Then 
					If chiffre4g > chiffre1d Then 
						calcul3.chiffre5.Text = chiffre4g
						calcul3.chiffre6.Text = chiffre1d
					Else 
						calcul3.chiffre5.Text = chiffre1d
						calcul3.chiffre6.Text = chiffre4g
					End If
					calcul3.signe3.Text = "-"
				Else 
					If operation = 3 Then 
						Randomize()
						mul = Int(2 * Rnd() + 1)

						If mul = 1 Then 
							calcul3.chiffre5.Text = chiffre4g
							calcul3.chiffre6.Text = chiffre1d
						Else 
							calcul3.chiffre5.Text = chiffre1d
							calcul3.chiffre6.Text = chiffre4g
						End If
						calcul3.signe3.Text = "x"
					Else 
						If operation = 4 Then 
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
				End If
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
		
		
		' No attempt snapped, for example because the drop was at or below the socle1 line or far
		' from every placed piece. The piece goes back to triangle10_1's spot and stays enabled.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then 
			triangle10_6.Top = triangle10_1.Top
			triangle10_6.Left = triangle10_1.Left
		End If
		' Rejected drops have already left through Exit Sub, so the counter only counts snaps that
		' survived every check. compteurtriangle is never reset in this handler, so compteur shows
		' the running total.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then 
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
	End Sub
End Class
