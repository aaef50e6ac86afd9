' Handles the release of the draggable piece triangle52_3 on Panel1. A right release swaps it for
' triangle52_4; any other release tries to snap it against pieces already placed and, on success,
' opens a calculseul form holding up to three sums. Three placement modes are tried in order, each
' only if the earlier ones found no anchor: a placed piece on its left, then one on its right,
' then one below it. Each mode snaps within a 10-pixel window, then tests the other touching edges
' at exact offsets of 30 px sideways and 53 px down, reading edge colours through couleur_triangle
' and edge numbers through chiffrage by way of shared fields. A disallowed edge colour, or an
' exact overlap with a placed odd-numbered piece, sends the piece back to triangle52_2's position
' and ends the handler; an accepted drop fills the form by the shared operation code and raises
' compteurtriangle.
Partial Public Class seul
	Inherits System.Windows.Forms.Form

	Private Sub triangle52_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_3.MouseUpEvent
		' Right-click swaps in triangle52_4 straight away. The placement checks below do not run
		' after a right release.
		If e.button = 2 Then
			triangle52_3.Visible = False
			triangle52_4.Visible = True
			' BringToFront moves the swapped-in piece to the top of Panel1's z-order, so it is not
			' drawn under pieces that overlap it.
			triangle52_4.BringToFront()
			Exit Sub
		End If
		' Only a left release clears _mouseDown; a release of any other non-right button still
		' runs every placement check below but leaves _mouseDown unchanged.
		If e.button = 1 Then _mouseDown = False
		' All nine flags restart at 0 on each release, so nothing from an earlier drop carries
		' over. In each mode, trg marks the snapped anchor, trd a side neighbour and trh a
		' neighbour below.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		
		' Numbers on this piece's own left (g), right (d) and bottom (b) edges. Each is paired in
		' the calculation form with the number read from whichever neighbour edge touches it.
		chiffre1g  = 6
		chiffre1d = 2
		chiffre1b = 4
		
		' Mode 1 builds the names triangle1_2 through triangle61_6, using only the even suffixes
		' 2, 4 and 6, and compares each name against every control in Panel1.
		For a = 1 To 61
			For b = 2 To 6 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' Only pieces already placed (Enabled False) can serve as an anchor, and
						' only those whose Top lies higher than socle1.Top minus one triangle
						' height.
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
							' Mid(triangle, 9, 12) drops the 8-character "triangle" prefix, so
							' "triangle12_4" yields "12_4" and couleur1 becomes "coul12_4d".
							' couleur is read only after couleur_triangle() has been called with
							' couleur1.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()
							' The snap window is ±10 px around ctrl.Top vertically and ±10 px
							' around ctrl.Left + 30 horizontally. Example: an anchor at Left 200,
							' Top 100 and a drop at Left 236, Top 95 give differences of 6 and -5,
							' both inside, so the piece lands at Left 230, Top 100.
							If triangle52_3.Top - ctrl.Top <= 10 And triangle52_3.Top - ctrl.Top >= -10 And (triangle52_3.Left - (ctrl.Left + 30) <= 10 And triangle52_3.Left - (ctrl.Left + 30) >= -10) Then
								' The anchor's d edge must have colour 1 or 4. Any other colour
								' returns the piece to triangle52_2's spot and stops; Enabled is
								' left alone because nothing has disabled the piece yet on this
								' path.
								If couleur = 1 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									' chiffrage() is called with chiffre set to the edge's name
									' and leaves that edge's number in chiffred, which is kept as
									' chiffre2d for row 1 of the form.
									chiffrage()
									chiffre2d = chiffred
									triangle52_3.Top = ctrl.Top
									triangle52_3.Left = ctrl.Left + 30
									' Disabling the piece marks it as placed. Every later
									' rejection in this mode sets Enabled back to True when it
									' undoes the snap.
									triangle52_3.Enabled = False
									trg1 = 1
								Else
									triangle52_3.Top = triangle52_2.Top
									triangle52_3.Left = triangle52_2.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next
			Next
		Next
		' The piece has already snapped, so this test uses exact equality: a placed piece exactly
		' 30 px further right at the same Top, whose g edge may have any colour from 1 to 4.
		If trg1 = 1 Then
			For c = 1 To 61
				For d = 2 To 6 Step 2
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								If (triangle52_3.Left + 30) = ctrl2.Left And triangle52_3.Top = ctrl2.Top Then
									If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										' A rejection undoes the snap by moving the piece back
										' beside triangle52_2 and re-enabling it so it can be
										' dragged again.
										triangle52_3.Top = triangle52_2.Top
										triangle52_3.Left = triangle52_2.Left
										triangle52_3.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next
		End If
		' Looks for a placed piece exactly 53 px lower at the same Left. Its h edge must have
		' colour 3 or 4, and its number becomes chiffre4h for row 3.
		If trg1 = 1 Then
			For f = 1 To 61
				For g = 2 To 6 Step 2
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								couleur_triangle()
								If (triangle52_3.Top + 53) = ctrl3.Top And triangle52_3.Left = ctrl3.Left Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
										chiffrage()
										chiffre4h = chiffreh
										trh1 = 1
									Else
										triangle52_3.Top = triangle52_2.Top
										triangle52_3.Left = triangle52_2.Left
										triangle52_3.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next
		End If
		'------------------------------------------------
		For h = 1 To 61
			' The overlap test scans the odd suffixes 1, 3 and 5. Any placed odd piece at exactly
			' the same Top and Left, other than triangle52_3 itself, rejects the drop. It runs
			' even when trg1 is 0, so an unsnapped piece lying exactly on one also returns and
			' skips modes 2 and 3.
			For i = 1 To 5 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							If triangle52_3.Top = ctrl4.Top And triangle52_3.Left = ctrl4.Left And ctrl4.Name <> "triangle52_3" Then
								triangle52_3.Enabled = True
								triangle52_3.Top = triangle52_2.Top
								triangle52_3.Left = triangle52_2.Left
								triangle52_3.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next
			Next
		Next
		'--------------------------Affichage des resutats et calculs-------------------------------------
		If trg1 = 1 Then
			' Each accepted drop opens a new calculseul form. Timer2 is started and valide is set
			' to "1" before the rows are filled.
			Dim calculseul1 As calculseul
			calculseul1 = New calculseul
			calculseul1.Show()
			Timer2.Enabled = True
			valide.Text = "1"
			' Row 1 pairs the anchor's d number with this piece's left number 6. operation chooses
			' 1 for +, 2 for -, 3 for x and 4 for :; any other value leaves row 1's operands and
			' sign unset.
			If operation = 1 Then
				calculseul1.chiffre1.Text = chiffre2d
				calculseul1.chiffre2.Text = chiffre1g
				calculseul1.signe1.Text = "+"
			ElseIf operation = 2 Then
				' Subtraction and division list the larger operand first. With chiffre2d = 3 the
				' row reads 6 - 3 or 6 : 3. Equal values take the Else branch, which puts the
				' piece's own number first.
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
				' Rnd() returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with even odds,
				' which sets a random order for the two factors. Randomize reseeds from the system
				' timer before each draw.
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
			' Row 2 is filled only when a right neighbour was found; its g number is paired with
			' this piece's right number 2.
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
			' Row 3 pairs the number on the lower neighbour's h edge with this piece's bottom
			' number 4.
			If trh1 = 1 Then
				If operation = 1 Then
					calculseul1.chiffre5.Text = chiffre4h
					calculseul1.chiffre6.Text = chiffre1b
					calculseul1.signe3.Text = "+"
				ElseIf operation = 2 Then
					If chiffre4h > chiffre1b Then
						calculseul1.chiffre5.Text = chiffre4h
						calculseul1.chiffre6.Text = chiffre1b
					Else
						calculseul1.chiffre5.Text = chiffre1b
						calculseul1.chiffre6.Text = chiffre4h
					End If
					calculseul1.signe3.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calculseul1.chiffre5.Text = chiffre4h
						calculseul1.chiffre6.Text = chiffre1b
					Else
						calculseul1.chiffre5.Text = chiffre1b
						calculseul1.chiffre6.Text = chiffre4h
					End If
					calculseul1.signe3.Text = "x"
				ElseIf operation = 4 Then
					If chiffre4h > chiffre1b Then
						calculseul1.chiffre5.Text = chiffre4h
						calculseul1.chiffre6.Text = chiffre1b
					Else
						calculseul1.chiffre5.Text = chiffre1b
						calculseul1.chiffre6.Text = chiffre4h
					End If
					calculseul1.signe3.Text = ":"
				End If
			End If
			' A missing row gets "/" in both operands and its answer box is disabled. When both
			' extra rows are missing the total box is disabled too, leaving row 1 as the only
			' answer.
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
			' When chiffremultiple is 1, each operand label gets the prefix nombrechiffre & " x".
			' m1 and m2 are always set; m3 to m6 are set only for rows that exist.
			If chiffremultiple = 1 Then
				calculseul1.m1.Text = (nombrechiffre) & " x"
				calculseul1.m2.Text = (nombrechiffre) & " x"
				If trd1 = 1 Then
					calculseul1.m3.Text = (nombrechiffre) & " x"
					calculseul1.m4.Text = (nombrechiffre) & " x"
				End If
				If trh1 = 1 Then
					calculseul1.m5.Text = (nombrechiffre) & " x"
					calculseul1.m6.Text = (nombrechiffre) & " x"
				End If
			End If
		End If
		'------------------------------------------------------------------------------------
		If trg1 = 0 Then
			' Mode 2 runs only when mode 1 found no anchor, and places the piece to the left of a
			' placed piece at ctrl.Left - 30. Example: an anchor at Left 200 gives a target of
			' 170; a drop at 163 differs by -7 and is accepted.
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()
								If triangle52_3.Top - ctrl.Top <= 10 And triangle52_3.Top - ctrl.Top >= -10 And triangle52_3.Left - (ctrl.Left - 30) <= 10 And triangle52_3.Left - (ctrl.Left - 30) >= -10 Then
									' The anchor's g edge here meets this piece's right edge, and
									' colours 1 to 4 are accepted. gauche = 1 is set only in this
									' mode.
									If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										chiffre2g = chiffreg
										triangle52_3.Top = ctrl.Top
										triangle52_3.Left = ctrl.Left - 30
										triangle52_3.Enabled = False
										trg2 = 1
										gauche = 1
									Else
										triangle52_3.Top = triangle52_2.Top
										triangle52_3.Left = triangle52_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next
			' Looks for a placed piece exactly 30 px further left. Its d edge must have colour 1
			' or 4, and its number becomes chiffre3d, paired in row 2 with the left number 6.
			If trg2 = 1 Then
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If (triangle52_3.Left - 30) = ctrl2.Left And triangle52_3.Top = ctrl2.Top Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle52_3.Top = triangle52_2.Top
											triangle52_3.Left = triangle52_2.Left
											triangle52_3.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next
					Next
				Next
			End If
			' The check for a neighbour below works as in mode 1 and writes the same chiffre4h
			' field.
			If trg2 = 1 Then
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
									couleur_triangle()
									If (triangle52_3.Top + 53) = ctrl3.Top And triangle52_3.Left = ctrl3.Left Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
											chiffrage()
											chiffre4h = chiffreh
											trh2 = 1
										Else
											triangle52_3.Top = triangle52_2.Top
											triangle52_3.Left = triangle52_2.Left
											triangle52_3.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next
					Next
				Next
			End If
			'------------------------------------------------
			For h = 1 To 61
				' The same overlap test is repeated at the position mode 2 snapped to.
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle52_3.Top = ctrl4.Top And triangle52_3.Left = ctrl4.Left And ctrl4.Name <> "triangle52_3" Then
									triangle52_3.Enabled = True
									triangle52_3.Top = triangle52_2.Top
									triangle52_3.Left = triangle52_2.Left
									triangle52_3.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next
				Next
			Next
			'--------------------------Affichage des resutats et calculs-------------------------------------
			If trg2 = 1 Then
				' Row 1 in this mode pairs the anchor's g number chiffre2g with this piece's right
				' number 2.
				Dim calculseul2 As calculseul
				calculseul2 = New calculseul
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
						calculseul2.chiffre5.Text = chiffre4h
						calculseul2.chiffre6.Text = chiffre1b
						calculseul2.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4h > chiffre1b Then
							calculseul2.chiffre5.Text = chiffre4h
							calculseul2.chiffre6.Text = chiffre1b
						Else
							calculseul2.chiffre5.Text = chiffre1b
							calculseul2.chiffre6.Text = chiffre4h
						End If
						calculseul2.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calculseul2.chiffre5.Text = chiffre4h
							calculseul2.chiffre6.Text = chiffre1b
						Else
							calculseul2.chiffre5.Text = chiffre1b
							calculseul2.chiffre6.Text = chiffre4h
						End If
						calculseul2.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4h > chiffre1b Then
							calculseul2.chiffre5.Text = chiffre4h
							calculseul2.chiffre6.Text = chiffre1b
						Else
							calculseul2.chiffre5.Text = chiffre1b
							calculseul2.chiffre6.Text = chiffre4h
						End If
						calculseul2.signe3.Text = ":"
					End If
				End If
				' The placeholder rules match mode 1, driven by trd2 and trh2.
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
					calculseul2.m1.Text = (nombrechiffre) & " x"
					calculseul2.m2.Text = (nombrechiffre) & " x"
					If trd2 = 1 Then
						calculseul2.m3.Text = (nombrechiffre) & " x"
						calculseul2.m4.Text = (nombrechiffre) & " x"
					End If
					If trh2 = 1 Then
						calculseul2.m5.Text = (nombrechiffre) & " x"
						calculseul2.m6.Text = (nombrechiffre) & " x"
					End If
				End If
			End If
		End If
		'------------------------------------------------------------------------------------------------------
		If trg1 = 0 And trg2 = 0 Then
			' Mode 3 runs only when neither side anchor was found, and places the piece above a
			' placed one. The test computes Top - (ctrl.Top - 53). Example: an anchor at Top 300,
			' Left 120 and a drop at Top 250, Left 125 give 3 and 5, so the piece lands at Top
			' 247, Left 120.
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
								couleur_triangle()
								If triangle52_3.Top - ctrl.Top + 53 <= 10 And triangle52_3.Top - ctrl.Top + 53 >= -10 And (triangle52_3.Left - ctrl.Left <= 10 And triangle52_3.Left - ctrl.Left >= -10) Then
									' The anchor's h edge must have colour 3 or 4; its number
									' becomes chiffre2h, paired in row 1 with this piece's bottom
									' number 4.
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "h"
										chiffrage()
										chiffre2h = chiffreh
										triangle52_3.Top = ctrl.Top - 53
										triangle52_3.Left = ctrl.Left
										triangle52_3.Enabled = False
										trg3 = 1
									Else
										triangle52_3.Top = triangle52_2.Top
										triangle52_3.Left = triangle52_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next
			' Side neighbours are checked in turn: a piece 30 px to the left with its d edge in
			' colour 1 or 4, then a piece 30 px to the right with its g edge in colours 1 to 4.
			' Both set the same trd3 flag.
			If trg3 = 1 Then
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If (triangle52_3.Left - 30) = ctrl2.Left And triangle52_3.Top = ctrl2.Top Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle52_3.Top = triangle52_2.Top
											triangle52_3.Left = triangle52_2.Left
											triangle52_3.Enabled = True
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
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()
									If (triangle52_3.Left + 30) = ctrl3.Left And triangle52_3.Top = ctrl3.Top Then
										If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
											chiffrage()
											chiffre3g = chiffreg
											trd3 = 1
										Else
											triangle52_3.Top = triangle52_2.Top
											triangle52_3.Left = triangle52_2.Left
											triangle52_3.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next
					Next
				Next
			End If
			'------------------------------------------------
			For h = 1 To 61
				' The overlap test is repeated at the position mode 3 snapped to.
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle52_3.Top = ctrl4.Top And triangle52_3.Left = ctrl4.Left And ctrl4.Name <> "triangle52_3" Then
									triangle52_3.Enabled = True
									triangle52_3.Top = triangle52_2.Top
									triangle52_3.Left = triangle52_2.Left
									triangle52_3.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next
				Next
			Next
			'--------------------------Affichage des resutats et calculs-------------------------------------
			If trg3 = 1 Then
				Dim calculseul3 As calculseul
				calculseul3 = New calculseul
				calculseul3.Show()
				Timer2.Enabled = True
				valide.Text = "1"
				If operation = 1 Then
					calculseul3.chiffre1.Text = chiffre2h
					calculseul3.chiffre2.Text = chiffre1b
					calculseul3.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2h > chiffre1b Then
						calculseul3.chiffre1.Text = chiffre2h
						calculseul3.chiffre2.Text = chiffre1b
					Else
						calculseul3.chiffre1.Text = chiffre1b
						calculseul3.chiffre2.Text = chiffre2h
					End If
					calculseul3.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calculseul3.chiffre1.Text = chiffre2h
						calculseul3.chiffre2.Text = chiffre1b
					Else
						calculseul3.chiffre1.Text = chiffre1b
						calculseul3.chiffre2.Text = chiffre2h
					End If
					calculseul3.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2h > chiffre1b Then
						calculseul3.chiffre1.Text = chiffre2h
						calculseul3.chiffre2.Text = chiffre1b
					Else
						calculseul3.chiffre1.Text = chiffre1b
						calculseul3.chiffre2.Text = chiffre2h
					End If
					calculseul3.signe1.Text = ":"
				End If
				' Row 2 in this mode is built from chiffre3d and the left number 6.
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
						calculseul3.chiffre5.Text = chiffre4h
						calculseul3.chiffre6.Text = chiffre1b
						calculseul3.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4h > chiffre1b Then
							calculseul3.chiffre5.Text = chiffre4h
							calculseul3.chiffre6.Text = chiffre1b
						Else
							calculseul3.chiffre5.Text = chiffre1b
							calculseul3.chiffre6.Text = chiffre4h
						End If
						calculseul3.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calculseul3.chiffre5.Text = chiffre4h
							calculseul3.chiffre6.Text = chiffre1b
						Else
							calculseul3.chiffre5.Text = chiffre1b
							calculseul3.chiffre6.Text = chiffre4h
						End If
						calculseul3.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4h > chiffre1b Then
							calculseul3.chiffre5.Text = chiffre4h
							calculseul3.chiffre6.Text = chiffre1b
						Else
							calculseul3.chiffre5.Text = chiffre1b
							calculseul3.chiffre6.Text = chiffre4h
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
				' Nothing in this mode sets trh3 after the reset at the top, so row 3 of
				' calculseul3 is always filled with "/".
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
					calculseul3.m1.Text = (nombrechiffre) & " x"
					calculseul3.m2.Text = (nombrechiffre) & " x"
					If trd3 = 1 Then
						calculseul3.m3.Text = (nombrechiffre) & " x"
						calculseul3.m4.Text = (nombrechiffre) & " x"
					End If
					If trh3 = 1 Then
						calculseul3.m5.Text = (nombrechiffre) & " x"
						calculseul3.m6.Text = (nombrechiffre) & " x"
					End If
				End If
			End If
		End If
		' The counter rises only for completed drops, because every rejection leaves through Exit
		' Sub before reaching this line.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
		' When no mode found an anchor, the piece goes back beside triangle52_2. Enabled is left
		' as is, since nothing on this path disabled it.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle52_3.Top = triangle52_2.Top
			triangle52_3.Left = triangle52_2.Left
		End If
	End Sub
End Class
