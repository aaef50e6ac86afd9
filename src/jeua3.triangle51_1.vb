' Handles the release of a drag of the triangle51_1 piece on Panel1. It tries to snap the piece
' next to a placed (disabled) piece and checks the colour codes on the edges that touch. On
' success it opens a calculseul form filled with arithmetic pairs built from the numbers on those
' edges. Three placements are tried in order (right of a placed piece, left of it, then above it),
' each only if the earlier ones found nothing, and each is followed by scans for more neighbours
' and an overlap check. Any rejection sends the piece to triangle51_2's position and ends the
' handler, and the shared fields couleur1/couleur, chiffre and the tr* flags carry data between
' the scans, couleur_triangle, chiffrage and the form filling.
Option Strict Off
Option Explicit On
Imports System.Drawing.Printing
Imports VB = Microsoft.VisualBasic
Partial Public Class jeua3
	Inherits System.Windows.Forms.Form
#Region "Code généré par le Concepteur Windows Form "
	
	''' <summary>
	''' Runs on every mouse release over triangle51_1. The result is a side effect only: the piece's
	''' final Top/Left/Enabled, at most one new calculseul form, and the compteur counter.
	''' </summary>
	Private Sub triangle51_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_1.MouseUpEvent
		' One form variable per placement branch. The branches exclude each other (the second runs
		' only when trg1 is 0, the third only when trg1 and trg2 are both 0), so at most one form
		' is created per release.
		Dim calculseul1_F1 As calculseul
		Dim calculseul2_F2 As calculseul
		Dim calculseul3_F3 As calculseul
		' Button 2 is the right button. It swaps in triangle51_2, and the drop logic below does not
		' run. Button 1, the left button, ends the drag.
		If e.button = 2 Then
			' triangle51_2's Top/Left is also the point this handler sends triangle51_1 back to on
			' every rejection below.
			triangle51_1.Visible = False
			triangle51_2.Visible = True
			triangle51_2.BringToFront()
			Exit Sub
		End If
		' Any button other than 1 or 2 still runs the drop logic below, with _mouseDown left as it
		' was.
		If e.button = 1 Then
			_mouseDown = False
		End If
		' The flags are fields shared across calls, so they must be cleared here. trgN marks a
		' snap in placement N, trdN a matched side neighbour and trhN a matched neighbour below,
		' and the form filling and the final counter test read them.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		' Fixed numbers on this piece's own edges: 1 on the left (g), 5 on the right (d) and 4 on
		' the bottom (b). Each is paired in the form with the number on the neighbour edge it
		' touches.
		chiffre1g = 1
		chiffre1d = 5
		chiffre1b = 4
		' Builds each name triangle1_2 to triangle61_6 with an even suffix, then walks every
		' control in Panel1 to find the one with that name. The cost is 183 names times the number
		' of controls.
		For cpt1 = 1 To 61
			For cpt2 = 2 To 6 Step 2
				triangle = "triangle" & CStr(cpt1) & "_" & CStr(cpt2)
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' Only disabled controls count as placed pieces. Only those whose Top lies
						' above socle1.Top minus one piece height can serve as a snap target here.
						If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
							' Mid from character 9 drops the 8-letter "triangle" prefix, so
							' "triangle37_4" gives "coul37_4d". The trailing letter picks which
							' edge of that placed piece couleur_triangle is asked about, and the
							' code then reads the answer from couleur.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()
							' The snap window is ±10 on both axes around the slot at (ctrl.Left +
							' 30, ctrl.Top). Example: ctrl at Left 100, Top 200 and the piece
							' dropped at Left 136, Top 195 gives 136 - 130 = 6 and 195 - 200 = -5,
							' so it snaps to Left 130, Top 200.
							If triangle51_1.Top - ctrl.Top <= 10 And triangle51_1.Top - ctrl.Top >= -10 And triangle51_1.Left - (ctrl.Left + 30) <= 10 And triangle51_1.Left - (ctrl.Left + 30) >= -10 Then
								' Colours 1 to 4 are accepted on this edge. Any other value while
								' inside the snap window rejects the drop.
								If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									' chiffrage works from the name in chiffre. The number on the
									' placed piece's right edge is then taken from chiffred.
									chiffrage()
									chiffre2d = chiffred
									triangle51_1.Top = ctrl.Top
									triangle51_1.Left = ctrl.Left + 30
									' Disabling marks this piece as placed, so later scans in this
									' handler and the overlap check treat it as occupied. This is
									' why the overlap check has to exclude it by name.
									triangle51_1.Enabled = False
									trg1 = 1
								Else
									' This is reached only when the piece is inside the snap
									' window but the colour does not match. The piece has not been
									' disabled on this path, so only its position is reset.
									triangle51_1.Top = triangle51_2.Top
									triangle51_1.Left = triangle51_2.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next
			Next
		Next
		' Now that the piece sits at an exact position, a placed piece exactly 30 to its right,
		' with no tolerance, is a second neighbour. Its left-edge ("g") colour must be 3 or 4.
		If trg1 = 1 Then
			For cpt3 = 1 To 61
				For cpt4 = 2 To 6 Step 2
					triangle2 = "triangle" & CStr(cpt3) & "_" & CStr(cpt4)
					For Each ctrl2 In Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If Not ctrl2.Enabled Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								If triangle51_1.Left + 30 = ctrl2.Left And triangle51_1.Top = ctrl2.Top Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										' The snap already disabled the piece, so a rejection here
										' has to re-enable it as well as move it back.
										triangle51_1.Top = triangle51_2.Top
										triangle51_1.Left = triangle51_2.Left
										triangle51_1.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next
		End If
		'triangles
		If trg1 = 1 Then
			' Looks for a placed piece exactly 53 below with the same Left. Its "h" colour must be
			' 1 or 4, and its number goes into chiffre4h, which is later paired with chiffre1b.
			For cpt5 = 1 To 61
				For cpt6 = 2 To 6 Step 2
					triangle3 = "triangle" & CStr(cpt5) & "_" & CStr(cpt6)
					For Each ctrl3 In Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If Not ctrl3.Enabled Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								couleur_triangle()
								If triangle51_1.Top + 53 = ctrl3.Top And triangle51_1.Left = ctrl3.Left Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
										chiffrage()
										chiffre4h = chiffreh
										trh1 = 1
									Else
										triangle51_1.Top = triangle51_2.Top
										triangle51_1.Left = triangle51_2.Left
										triangle51_1.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next
		End If
		
		' 4 triangles
		For cpt7 = 1 To 61
			' Overlap check over odd suffixes 1, 3 and 5. It runs even when trg1 is 0. A disabled
			' piece at exactly the same Top/Left as triangle51_1, other than triangle51_1 itself,
			' undoes the drop and leaves the piece enabled so it can be dragged again.
			For cpt8 = 1 To 5 Step 2
				triangle4 = "triangle" & CStr(cpt7) & "_" & CStr(cpt8)
				For Each ctrl4 In Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If Not ctrl4.Enabled Then
							If triangle51_1.Top = ctrl4.Top And triangle51_1.Left = ctrl4.Left And ctrl4.Name <> "triangle51_1" Then
								triangle51_1.Enabled = True
								triangle51_1.Top = triangle51_2.Top
								triangle51_1.Left = triangle51_2.Left
								triangle51_1.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next
			Next
		Next
		
		' Opens the form before filling it. Values are assigned to the Text properties directly
		' and are converted to strings under Option Strict Off.
		If trg1 = 1 Then
			calculseul1_F1 = New calculseul
			calculseul1_F1.Show()
			' operation picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". For 2 and 4 the
			' operand that compares greater goes first. Example: chiffre2d = 3 and chiffre1g = 1
			' with operation 2 shows 3 - 1.
			If operation = 1 Then
				calculseul1_F1.chiffre1.Text = chiffre2d
				calculseul1_F1.chiffre2.Text = chiffre1g
				calculseul1_F1.signe1.Text = "+"
			ElseIf operation = 2 Then
				If chiffre2d > chiffre1g Then
					calculseul1_F1.chiffre1.Text = chiffre2d
					calculseul1_F1.chiffre2.Text = chiffre1g
				Else
					calculseul1_F1.chiffre1.Text = chiffre1g
					calculseul1_F1.chiffre2.Text = chiffre2d
				End If
				calculseul1_F1.signe1.Text = "-"
			ElseIf operation = 3 Then 
				' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. A value of 1
				' puts the neighbour number first and 2 swaps the pair. Example: Rnd 0.7 gives
				' Int(2.4) = 2.
				Randomize()
				mul = Int((2 * Rnd()) + 1)
				If mul = 1 Then
					calculseul1_F1.chiffre1.Text = chiffre2d
					calculseul1_F1.chiffre2.Text = chiffre1g
				Else
					calculseul1_F1.chiffre1.Text = chiffre1g
					calculseul1_F1.chiffre2.Text = chiffre2d
				End If
				calculseul1_F1.signe1.Text = "x"
			ElseIf operation = 4 Then
				If chiffre2d > chiffre1g Then
					calculseul1_F1.chiffre1.Text = chiffre2d
					calculseul1_F1.chiffre2.Text = chiffre1g
				Else
					calculseul1_F1.chiffre1.Text = chiffre1g
					calculseul1_F1.chiffre2.Text = chiffre2d
				End If
				calculseul1_F1.signe1.Text = ":"
			End If
			' Row 2 pairs the right neighbour's left number (chiffre3g) with this piece's right
			' number (chiffre1d), using the same sign and ordering rules as row 1.
			If trd1 = 1 Then
				If operation = 1 Then
					calculseul1_F1.chiffre3.Text = chiffre3g
					calculseul1_F1.chiffre4.Text = chiffre1d
					calculseul1_F1.signe2.Text = "+"
				ElseIf operation = 2 Then
					If chiffre3g > chiffre1d Then
						calculseul1_F1.chiffre3.Text = chiffre3g
						calculseul1_F1.chiffre4.Text = chiffre1d
					Else
						calculseul1_F1.chiffre3.Text = chiffre1d
						calculseul1_F1.chiffre4.Text = chiffre3g
					End If
					calculseul1_F1.signe2.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calculseul1_F1.chiffre3.Text = chiffre3g
						calculseul1_F1.chiffre4.Text = chiffre1d
					Else
						calculseul1_F1.chiffre3.Text = chiffre1d
						calculseul1_F1.chiffre4.Text = chiffre3g
					End If
					calculseul1_F1.signe2.Text = "x"
				ElseIf operation = 4 Then
					If chiffre3g > chiffre1d Then
						calculseul1_F1.chiffre3.Text = chiffre3g
						calculseul1_F1.chiffre4.Text = chiffre1d
					Else
						calculseul1_F1.chiffre3.Text = chiffre1d
						calculseul1_F1.chiffre4.Text = chiffre3g
					End If
					calculseul1_F1.signe2.Text = ":"
				End If
			End If
			
			' Row 3 pairs the lower neighbour's number (chiffre4h) with this piece's bottom number
			' (chiffre1b).
			If trh1 = 1 Then
				If operation = 1 Then
					calculseul1_F1.chiffre5.Text = chiffre4h
					calculseul1_F1.chiffre6.Text = chiffre1b
					calculseul1_F1.signe3.Text = "+"
				ElseIf operation = 2 Then
					If chiffre4h > chiffre1b Then
						calculseul1_F1.chiffre5.Text = chiffre4h
						calculseul1_F1.chiffre6.Text = chiffre1b
					Else
						calculseul1_F1.chiffre5.Text = chiffre1b
						calculseul1_F1.chiffre6.Text = chiffre4h
					End If
					calculseul1_F1.signe3.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calculseul1_F1.chiffre5.Text = chiffre4h
						calculseul1_F1.chiffre6.Text = chiffre1b
					Else
						calculseul1_F1.chiffre5.Text = chiffre1b
						calculseul1_F1.chiffre6.Text = chiffre4h
					End If
					calculseul1_F1.signe3.Text = "x"
				ElseIf operation = 4 Then
					If chiffre4h > chiffre1b Then
						calculseul1_F1.chiffre5.Text = chiffre4h
						calculseul1_F1.chiffre6.Text = chiffre1b
					Else
						calculseul1_F1.chiffre5.Text = chiffre1b
						calculseul1_F1.chiffre6.Text = chiffre4h
					End If
					calculseul1_F1.signe3.Text = ":"
				End If
			End If
			' A row with no matched neighbour shows "/" in its operands and result, and its result
			' box is disabled. When both extra rows are missing, total is disabled too.
			If trd1 = 0 Then
				calculseul1_F1.chiffre3.Text = "/"
				calculseul1_F1.chiffre4.Text = "/"
				calculseul1_F1.resultat2.Text = "/"
				calculseul1_F1.resultat2.Enabled = False
			End If
			If trh1 = 0 Then
				calculseul1_F1.chiffre5.Text = "/"
				calculseul1_F1.chiffre6.Text = "/"
				calculseul1_F1.resultat3.Text = "/"
				calculseul1_F1.resultat3.Enabled = False
			End If
			If trd1 = 0 And trh1 = 0 Then
				calculseul1_F1.total.Text = "/"
				calculseul1_F1.total.Enabled = False
			End If
			' When chiffremultiple is 1, each operand label on a filled row is prefixed with
			' nombrechiffre followed by " x". m3 to m6 are set only for rows that have a
			' neighbour.
			If chiffremultiple = 1 Then
				calculseul1_F1.m1.Text = nombrechiffre & " x"
				calculseul1_F1.m2.Text = nombrechiffre & " x"
				If trd1 = 1 Then
					calculseul1_F1.m3.Text = nombrechiffre & " x"
					calculseul1_F1.m4.Text = nombrechiffre & " x"
				End If
				If trh1 = 1 Then
					calculseul1_F1.m5.Text = nombrechiffre & " x"
					calculseul1_F1.m6.Text = nombrechiffre & " x"
				End If
			End If
		End If
		' Second placement, tried only when the first did not snap: the piece goes to the left of
		' a placed piece and is judged by that piece's left-edge ("g") colour.
		If trg1 = 0 Then
			For cpt1 = 1 To 61
				For cpt2 = 2 To 6 Step 2
					triangle = "triangle" & CStr(cpt1) & "_" & CStr(cpt2)
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()
								' The slot is at ctrl.Left - 30 with the same ±10 window. Example:
								' ctrl.Left 100 gives slot 70, so a drop at Left 78 snaps there.
								If triangle51_1.Top - ctrl.Top <= 10 And triangle51_1.Top - ctrl.Top >= -10 And triangle51_1.Left - (ctrl.Left - 30) <= 10 And triangle51_1.Left - (ctrl.Left - 30) >= -10 Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										chiffre2g = chiffreg
										triangle51_1.Top = ctrl.Top
										triangle51_1.Left = ctrl.Left - 30
										triangle51_1.Enabled = False
										trg2 = 1
										' gauche is set to 1 only on this path, which records that
										' the piece was placed to the left.
										gauche = 1
									Else
										triangle51_1.Top = triangle51_2.Top
										triangle51_1.Left = triangle51_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next
			If trg2 = 1 Then
				For cpt3 = 1 To 61
					For cpt4 = 2 To 6 Step 2
						triangle2 = "triangle" & CStr(cpt3) & "_" & CStr(cpt4)
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If Not ctrl2.Enabled Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									' A further neighbour exactly 30 to the left must show a
									' right-edge ("d") colour from 1 to 4. Its number goes into
									' chiffre3d.
									If triangle51_1.Left - 30 = ctrl2.Left And triangle51_1.Top = ctrl2.Top Then
										If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle51_1.Top = triangle51_2.Top
											triangle51_1.Left = triangle51_2.Left
											triangle51_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next
					Next
				Next
			End If
			'triangles
			If trg2 = 1 Then
				For cpt5 = 1 To 61
					For cpt6 = 2 To 6 Step 2
						triangle3 = "triangle" & CStr(cpt5) & "_" & CStr(cpt6)
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If Not ctrl3.Enabled Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
									couleur_triangle()
									' Same check below as in the first placement, writing the
									' shared chiffre4h and setting trh2.
									If triangle51_1.Top + 53 = ctrl3.Top And triangle51_1.Left = ctrl3.Left Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
											chiffrage()
											chiffre4h = chiffreh
											trh2 = 1
										Else
											triangle51_1.Top = triangle51_2.Top
											triangle51_1.Left = triangle51_2.Left
											triangle51_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next
					Next
				Next
			End If
			
			' 4 triangles
			For cpt7 = 1 To 61
				For cpt8 = 1 To 5 Step 2
					triangle4 = "triangle" & CStr(cpt7) & "_" & CStr(cpt8)
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If Not ctrl4.Enabled Then
								If triangle51_1.Top = ctrl4.Top And triangle51_1.Left = ctrl4.Left And ctrl4.Name <> "triangle51_1" Then
									triangle51_1.Enabled = True
									triangle51_1.Top = triangle51_2.Top
									triangle51_1.Left = triangle51_2.Left
									triangle51_1.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next
				Next
			Next
			' Rows for this placement: chiffre2g with chiffre1d, then chiffre3d with chiffre1g,
			' then chiffre4h with chiffre1b. Each row follows the same operation rules as the
			' first form.
			If trg2 = 1 Then
				calculseul2_F2 = New calculseul
				calculseul2_F2.Show()
				If operation = 1 Then
					calculseul2_F2.chiffre1.Text = chiffre2g
					calculseul2_F2.chiffre2.Text = chiffre1d
					calculseul2_F2.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2g > chiffre1d Then
						calculseul2_F2.chiffre1.Text = chiffre2g
						calculseul2_F2.chiffre2.Text = chiffre1d
					Else
						calculseul2_F2.chiffre1.Text = chiffre1d
						calculseul2_F2.chiffre2.Text = chiffre2g
					End If
					calculseul2_F2.signe1.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calculseul2_F2.chiffre1.Text = chiffre2g
						calculseul2_F2.chiffre2.Text = chiffre1d
					Else
						calculseul2_F2.chiffre1.Text = chiffre1d
						calculseul2_F2.chiffre2.Text = chiffre2g
					End If
					calculseul2_F2.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2g > chiffre1d Then
						calculseul2_F2.chiffre1.Text = chiffre2g
						calculseul2_F2.chiffre2.Text = chiffre1d
					Else
						calculseul2_F2.chiffre1.Text = chiffre1d
						calculseul2_F2.chiffre2.Text = chiffre2g
					End If
					calculseul2_F2.signe1.Text = ":"
				End If
				If trd2 = 1 Then
					If operation = 1 Then
						calculseul2_F2.chiffre3.Text = chiffre3d
						calculseul2_F2.chiffre4.Text = chiffre1g
						calculseul2_F2.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							calculseul2_F2.chiffre3.Text = chiffre3d
							calculseul2_F2.chiffre4.Text = chiffre1g
						Else
							calculseul2_F2.chiffre3.Text = chiffre1g
							calculseul2_F2.chiffre4.Text = chiffre3d
						End If
						calculseul2_F2.signe2.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calculseul2_F2.chiffre3.Text = chiffre3d
							calculseul2_F2.chiffre4.Text = chiffre1g
						Else
							calculseul2_F2.chiffre3.Text = chiffre1g
							calculseul2_F2.chiffre4.Text = chiffre3d
						End If
						calculseul2_F2.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							calculseul2_F2.chiffre3.Text = chiffre3d
							calculseul2_F2.chiffre4.Text = chiffre1g
						Else
							calculseul2_F2.chiffre3.Text = chiffre1g
							calculseul2_F2.chiffre4.Text = chiffre3d
						End If
						calculseul2_F2.signe2.Text = ":"
					End If
				End If
				
				If trh2 = 1 Then
					If operation = 1 Then
						calculseul2_F2.chiffre5.Text = chiffre4h
						calculseul2_F2.chiffre6.Text = chiffre1b
						calculseul2_F2.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4h > chiffre1b Then
							calculseul2_F2.chiffre5.Text = chiffre4h
							calculseul2_F2.chiffre6.Text = chiffre1b
						Else
							calculseul2_F2.chiffre5.Text = chiffre1b
							calculseul2_F2.chiffre6.Text = chiffre4h
						End If
						calculseul2_F2.signe3.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calculseul2_F2.chiffre5.Text = chiffre4h
							calculseul2_F2.chiffre6.Text = chiffre1b
						Else
							calculseul2_F2.chiffre5.Text = chiffre1b
							calculseul2_F2.chiffre6.Text = chiffre4h
						End If
						calculseul2_F2.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4h > chiffre1b Then
							calculseul2_F2.chiffre5.Text = chiffre4h
							calculseul2_F2.chiffre6.Text = chiffre1b
						Else
							calculseul2_F2.chiffre5.Text = chiffre1b
							calculseul2_F2.chiffre6.Text = chiffre4h
						End If
						calculseul2_F2.signe3.Text = ":"
					End If
				End If
				' Rows without a neighbour are blanked with "/" and their result boxes are
				' disabled, as for the first placement.
				If trd2 = 0 Then
					calculseul2_F2.chiffre3.Text = "/"
					calculseul2_F2.chiffre4.Text = "/"
					calculseul2_F2.resultat2.Text = "/"
					calculseul2_F2.resultat2.Enabled = False
				End If
				If trh2 = 0 Then
					calculseul2_F2.chiffre5.Text = "/"
					calculseul2_F2.chiffre6.Text = "/"
					calculseul2_F2.resultat3.Text = "/"
					calculseul2_F2.resultat3.Enabled = False
				End If
				If trd2 = 0 And trh2 = 0 Then
					calculseul2_F2.total.Text = "/"
					calculseul2_F2.total.Enabled = False
				End If
				If chiffremultiple = 1 Then
					calculseul2_F2.m1.Text = nombrechiffre & " x"
					calculseul2_F2.m2.Text = nombrechiffre & " x"
					If trd2 = 1 Then
						calculseul2_F2.m3.Text = nombrechiffre & " x"
						calculseul2_F2.m4.Text = nombrechiffre & " x"
					End If
					If trh2 = 1 Then
						calculseul2_F2.m5.Text = nombrechiffre & " x"
						calculseul2_F2.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		
		' Third placement, tried only when neither side placement snapped: the piece goes above a
		' placed piece. Example: ctrl.Top 300 gives slot Top 247, and a drop at Top 250 gives 250
		' - 300 + 53 = 3, inside the ±10 window.
		If trg1 = 0 And trg2 = 0 Then
			For cpt1 = 1 To 61
				For cpt2 = 2 To 6 Step 2
					triangle = "triangle" & CStr(cpt1) & "_" & CStr(cpt2)
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
								couleur_triangle()
								If triangle51_1.Top - ctrl.Top + 53 <= 10 And triangle51_1.Top - ctrl.Top + 53 >= -10 And triangle51_1.Left - ctrl.Left <= 10 And triangle51_1.Left - ctrl.Left >= -10 Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "h"
										chiffrage()
										chiffre2h = chiffreh
										triangle51_1.Top = ctrl.Top - 53
										triangle51_1.Left = ctrl.Left
										triangle51_1.Enabled = False
										trg3 = 1
									Else
										triangle51_1.Top = triangle51_2.Top
										triangle51_1.Left = triangle51_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next
			' Side neighbours of the piece above: one exactly 30 to the left is judged by its "d"
			' colour and one exactly 30 to the right by its "g" colour. Either match sets trd3.
			If trg3 = 1 Then
				For cpt3 = 1 To 61
					For cpt4 = 2 To 6 Step 2
						triangle2 = "triangle" & CStr(cpt3) & "_" & CStr(cpt4)
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If Not ctrl2.Enabled Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle51_1.Left - 30 = ctrl2.Left And triangle51_1.Top = ctrl2.Top Then
										If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle51_1.Top = triangle51_2.Top
											triangle51_1.Left = triangle51_2.Left
											triangle51_1.Enabled = True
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
				For cpt5 = 1 To 61
					For cpt6 = 2 To 6 Step 2
						triangle3 = "triangle" & CStr(cpt5) & "_" & CStr(cpt6)
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If Not ctrl3.Enabled Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()
									If triangle51_1.Left + 30 = ctrl3.Left And triangle51_1.Top = ctrl3.Top Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											chiffrage()
											chiffre3g = chiffreg
											trd3 = 1
										Else
											triangle51_1.Top = triangle51_2.Top
											triangle51_1.Left = triangle51_2.Left
											triangle51_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next
					Next
				Next
			End If
			
			'4 triangles
			For cpt7 = 1 To 61
				For cpt8 = 1 To 5 Step 2
					triangle4 = "triangle" & CStr(cpt7) & "_" & CStr(cpt8)
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If Not ctrl4.Enabled Then
								If triangle51_1.Top = ctrl4.Top And triangle51_1.Left = ctrl4.Left And ctrl4.Name <> "triangle51_1" Then
									triangle51_1.Enabled = True
									triangle51_1.Top = triangle51_2.Top
									triangle51_1.Left = triangle51_2.Left
									triangle51_1.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next
				Next
			Next
			' Row 1 of this form pairs the lower piece's top number (chiffre2h) with this piece's
			' bottom number (chiffre1b).
			If trg3 = 1 Then
				calculseul3_F3 = New calculseul
				calculseul3_F3.Show()
				If operation = 1 Then
					calculseul3_F3.chiffre1.Text = chiffre2h
					calculseul3_F3.chiffre2.Text = chiffre1b
					calculseul3_F3.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2h > chiffre1b Then
						calculseul3_F3.chiffre1.Text = chiffre2h
						calculseul3_F3.chiffre2.Text = chiffre1b
					Else
						calculseul3_F3.chiffre1.Text = chiffre1b
						calculseul3_F3.chiffre2.Text = chiffre2h
					End If
					calculseul3_F3.signe1.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						calculseul3_F3.chiffre1.Text = chiffre2h
						calculseul3_F3.chiffre2.Text = chiffre1b
					Else
						calculseul3_F3.chiffre1.Text = chiffre1b
						calculseul3_F3.chiffre2.Text = chiffre2h
					End If
					calculseul3_F3.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2h > chiffre1b Then
						calculseul3_F3.chiffre1.Text = chiffre2h
						calculseul3_F3.chiffre2.Text = chiffre1b
					Else
						calculseul3_F3.chiffre1.Text = chiffre1b
						calculseul3_F3.chiffre2.Text = chiffre2h
					End If
					calculseul3_F3.signe1.Text = ":"
				End If
				If trd3 = 1 Then
					If operation = 1 Then
						calculseul3_F3.chiffre3.Text = chiffre3d
						calculseul3_F3.chiffre4.Text = chiffre1g
						calculseul3_F3.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							calculseul3_F3.chiffre3.Text = chiffre3d
							calculseul3_F3.chiffre4.Text = chiffre1g
						Else
							calculseul3_F3.chiffre3.Text = chiffre1g
							calculseul3_F3.chiffre4.Text = chiffre3d
						End If
						calculseul3_F3.signe2.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calculseul3_F3.chiffre3.Text = chiffre3d
							calculseul3_F3.chiffre4.Text = chiffre1g
						Else
							calculseul3_F3.chiffre3.Text = chiffre1g
							calculseul3_F3.chiffre4.Text = chiffre3d
						End If
						calculseul3_F3.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							calculseul3_F3.chiffre3.Text = chiffre3d
							calculseul3_F3.chiffre4.Text = chiffre1g
						Else
							calculseul3_F3.chiffre3.Text = chiffre1g
							calculseul3_F3.chiffre4.Text = chiffre3d
						End If
						calculseul3_F3.signe2.Text = ":"
					End If
				End If
				
				If trh3 = 1 Then
					If operation = 1 Then
						calculseul3_F3.chiffre5.Text = chiffre4h
						calculseul3_F3.chiffre6.Text = chiffre1b
						calculseul3_F3.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4h > chiffre1b Then
							calculseul3_F3.chiffre5.Text = chiffre4h
							calculseul3_F3.chiffre6.Text = chiffre1b
						Else
							calculseul3_F3.chiffre5.Text = chiffre1b
							calculseul3_F3.chiffre6.Text = chiffre4h
						End If
						calculseul3_F3.signe3.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							calculseul3_F3.chiffre5.Text = chiffre4h
							calculseul3_F3.chiffre6.Text = chiffre1b
						Else
							calculseul3_F3.chiffre5.Text = chiffre1b
							calculseul3_F3.chiffre6.Text = chiffre4h
						End If
						calculseul3_F3.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4h > chiffre1b Then
							calculseul3_F3.chiffre5.Text = chiffre4h
							calculseul3_F3.chiffre6.Text = chiffre1b
						Else
							calculseul3_F3.chiffre5.Text = chiffre1b
							calculseul3_F3.chiffre6.Text = chiffre4h
						End If
						calculseul3_F3.signe3.Text = ":"
					End If
				End If
				' trd3 and trh3 still at 0 leave their rows showing "/" with the result boxes
				' disabled.
				If trd3 = 0 Then
					calculseul3_F3.chiffre3.Text = "/"
					calculseul3_F3.chiffre4.Text = "/"
					calculseul3_F3.resultat2.Text = "/"
					calculseul3_F3.resultat2.Enabled = False
				End If
				If trh3 = 0 Then
					calculseul3_F3.chiffre5.Text = "/"
					calculseul3_F3.chiffre6.Text = "/"
					calculseul3_F3.resultat3.Text = "/"
					calculseul3_F3.resultat3.Enabled = False
				End If
				If trd3 = 0 And trh3 = 0 Then
					calculseul3_F3.total.Text = "/"
					calculseul3_F3.total.Enabled = False
				End If
				If chiffremultiple = 1 Then
					calculseul3_F3.m1.Text = nombrechiffre & " x"
					calculseul3_F3.m2.Text = nombrechiffre & " x"
					If trd3 = 1 Then
						calculseul3_F3.m3.Text = nombrechiffre & " x"
						calculseul3_F3.m4.Text = nombrechiffre & " x"
					End If
					If trh3 = 1 Then
						calculseul3_F3.m5.Text = nombrechiffre & " x"
						calculseul3_F3.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		' The counter goes up once per accepted drop, whichever placement snapped, and compteur
		' shows the new value.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
		' No placement matched at all, so the piece returns to triangle51_2's position. Enabled is
		' not changed on this path.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle51_1.Top = triangle51_2.Top
			triangle51_1.Left = triangle51_2.Left
		End If
	End Sub
#End Region 
End Class
