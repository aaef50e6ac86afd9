' Handles the release of the draggable piece triangle24_6 on Panel1. A right-click swaps it for
' triangle24_1; any other release tries three snap modes in turn: beside a stuck triangle on its
' left, beside one on its right, or below one. Each mode has the same shape. It snaps to the first
' anchor within 10 pixels whose edge colour fits, then reads the other stuck neighbours at exact
' offsets of 30 and 53 pixels. It undoes the drop if a stuck even-numbered triangle occupies the
' same spot, then opens a calculseul form that pairs this piece's edge digits with its neighbours'
' digits under the current operation. Lookups go through form-level fields: couleur1 and chiffre
' are set just before couleur_triangle and chiffrage run, and couleur, chiffreg, chiffred and
' chiffreb are read right after.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports Microsoft.VisualBasic
Imports System

Partial Public Class seul
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Every search walks the names triangle1_1 to triangle61_6 and matches them against Panel1's
	''' controls by name, treating a disabled control as stuck in place. Anchors and neighbours come
	''' from the odd suffixes 1, 3 and 5, and overlap checks from the even suffixes 2, 4 and 6,
	''' which include this piece itself.
	''' </summary>
	Private Sub triangle24_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_6.MouseUpEvent
		' One calculseul form per snap mode; because modes 2 and 3 run only when the earlier modes
		' found no anchor, at most one of these is created per release.
		Dim résultat1 As calculseul
		Dim résultat2 As calculseul
		Dim résultat3 As calculseul
		' A right-click swaps this piece for triangle24_1 and skips all snapping and the placement
		' counter.
		If e.button = 2 Then
			triangle24_6.Visible = False
			triangle24_1.Visible = True
			triangle24_1.BringToFront()
			Exit Sub
		End If
		' Only the left button clears _mouseDown; a release of another button other than the right
		' one still runs the snap logic below with the flag unchanged.
		If e.button = 1 Then
			_mouseDown = False
		End If
		' These flags are form-level rather than locals, so all nine are cleared on every release;
		' otherwise a neighbour found on an earlier drop would add a stale row to this drop's
		' result form. trg1, trg2 and trg3 mark which snap mode succeeded, and the trd and trh
		' flags mark that mode's second and third neighbour.
		trg1 = 0 'pour dire s'il y a un triangle collé à celui dèjà collé
		trd1 = 0
		trh1 = 0
		'trouve les trois triangles visibles en partant de la cup et les chiffres (a est la rangée et b est le triangle sur la rangée
		trg2 = 0
		trd2 = 0
		trh2 = 0
		'trouve les triangles à droite et en haut si le triangle dèjà collé est à gauche
		trg3 = 0
		trd3 = 0
		trh3 = 0
		'trouve les triangles à gauche et en haut si le triangle dèjà collé est à droite
		'ci-dessous on récupère les chiffres des triangles collés
		chiffre1g = 4
		' Fixed digits on this piece's own edges: chiffre1g (4) is paired with a left neighbour,
		' chiffre1d (6) with a right neighbour and chiffre1h (9) with the triangle above.
		chiffre1d = 6
		chiffre1h = 9
		' Mode 1 looks for a stuck anchor whose Left + 30 and Top are both within 10 pixels of the
		' drop. It counts only while the piece's Top is less than socle1.Top minus triangle1_1's
		' height, so a drop near the base never snaps here.
		For a = 1 To 61
			For b = 1 To 5 Step 2
				triangle = "triangle" & (a) & "_" & (b)
				For Each ctrl In Me.Panel1.Controls
					If ctrl.Name = triangle Then
						If ctrl.Enabled = False And triangle24_6.Top < socle1.Top - triangle1_1.Height Then
							' Mid from position 9 drops the 8-letter prefix "triangle", so for
							' triangle12_3 couleur1 becomes "coul12_3d", naming that anchor's d
							' edge.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()
							' Example: with an anchor at Left 100, Top 200, a drop at Left 135,
							' Top 195 gives 135 - 130 = 5 and 195 - 200 = -5, both within 10, so
							' the piece snaps to Left 130, Top 200.
							If triangle24_6.Top - ctrl.Top <= 10 And triangle24_6.Top - ctrl.Top >= -10 And triangle24_6.Left - (ctrl.Left + 30) <= 10 And triangle24_6.Left - (ctrl.Left + 30) >= -10 Then
								'permet d'aller chercher les valeurs dans les fonction couleur et chiffrage (couleur de la cup et de tous les triangles et la valeur du triangle)
								If couleur = 2 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									' The digit is copied out of chiffred into chiffre2d at once,
									' before any later chiffrage call can change that shared
									' field.
									chiffrage()
									chiffre2d = chiffred
									triangle24_6.Top = ctrl.Top
									triangle24_6.Left = ctrl.Left + 30
									' Disabling also makes this piece count as stuck in later
									' searches, including its own even-numbered overlap check,
									' which is why that check excludes its own name.
									triangle24_6.Enabled = False 'empêche de déplacer le triangle une fois collé
									trg1 = 1
								Else
									triangle24_6.Top = triangle24_1.Top
									triangle24_6.Left = triangle24_1.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next ctrl
			Next b
		Next a
		' Right neighbour: it must sit exactly 30 pixels to the right at the same Top, with no
		' tolerance, and its g edge must be colour 1 or 4.
		If trg1 = 1 Then
			For c = 1 To 61
				For d = 1 To 5 Step 2
					triangle2 = "triangle" & (c) & "_" & (d)
					For Each ctrl2 In Me.Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then  'parce que le triangle est collé
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								If triangle24_6.Left + 30 = ctrl2.Left And triangle24_6.Top = ctrl2.Top Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										' The piece was already disabled by the snap, so it is
										' re-enabled as it goes home; a mismatched neighbour
										' cancels the snap even though the anchor matched.
										triangle24_6.Top = triangle24_1.Top
										triangle24_6.Left = triangle24_1.Left
										triangle24_6.Enabled = True 'rend les triangles à nouveau attrapable
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl2
				Next d
			Next c
		End If
		'recherche les chiffres des triangles droit et gauche collés au bas de la cup
		If trg1 = 1 Then
			' Triangle above: exactly 53 pixels higher at the same Left, with a b edge of colour 3
			' or 4; its digit lands in chiffre4b, the slot that modes 1 and 2 both use.
			For f = 1 To 61
				For g = 1 To 5 Step 2
					triangle3 = "triangle" & (f) & "_" & (g)
					For Each ctrl3 In Me.Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then   'parce que le triangle est collé
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
								couleur_triangle()
								If triangle24_6.Top - 53 = ctrl3.Top And triangle24_6.Left = ctrl3.Left Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
										chiffrage()
										chiffre4b = chiffreb
										trh1 = 1
									Else
										triangle24_6.Top = triangle24_1.Top
										triangle24_6.Left = triangle24_1.Left
										triangle24_6.Enabled = True 'rend les triangles à nouveaux attrapable
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl3
				Next g
			Next f
		End If
		'recherche le chiffre du triangle collé en haut
		For h = 1 To 61
			' Overlap check: if a stuck even-numbered triangle sits at exactly this piece's Top
			' and Left, the drop is undone. It runs even when mode 1 did not snap, so an unsnapped
			' drop landing exactly on such a triangle also goes home, and modes 2 and 3 are never
			' tried.
			For i = 2 To 6 Step 2
				triangle4 = "triangle" & (h) & "_" & (i)
				For Each ctrl4 In Me.Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							' The name test is needed because this piece has an even suffix and is
							' disabled after snapping, so without it the piece would always match
							' itself.
							If triangle24_6.Top = ctrl4.Top And triangle24_6.Left = ctrl4.Left And ctrl4.Name <> "triangle24_6" Then 'au cas ou le triangle collé se trouve en même temps sur un autre triangle 
								triangle24_6.Enabled = True 'rend les triangles à nouveaux attrapables
								triangle24_6.Top = triangle24_1.Top
								triangle24_6.Left = triangle24_1.Left
								triangle24_6.Enabled = True 'rend les triangles à nouveaux attrapable
								Exit Sub
							End If
						End If
					End If
				Next ctrl4
			Next i
		Next h
		' Each row of the form holds a neighbour's digit, this piece's facing digit and the sign
		' of the operation: 1 is +, 2 is -, 3 is x and 4 is :. Any other operation value leaves
		' these rows as the form created them.
		If trg1 = 1 Then
			résultat1 = New calculseul
			résultat1.Show()
			Timer2.Enabled = True
			valide.Text = "1"
			If operation = 1 Then
				résultat1.chiffre1.Text = chiffre2d
				résultat1.chiffre2.Text = chiffre1g
				résultat1.signe1.Text = "+"
			ElseIf operation = 2 Then
				' Subtraction puts the greater value first: a neighbour digit of 7 against own 4
				' shows 7 - 4, while a neighbour digit of 3 shows 4 - 3.
				If chiffre2d > chiffre1g Then
					résultat1.chiffre1.Text = chiffre2d
					résultat1.chiffre2.Text = chiffre1g
				Else
					résultat1.chiffre1.Text = chiffre1g
					résultat1.chiffre2.Text = chiffre2d
				End If
				résultat1.signe1.Text = "-"
			ElseIf operation = 3 Then
				' Randomize reseeds from the system timer. 2 * Rnd() falls in [0, 2), so Int of it
				' plus 1 is 1 or 2, which picks at random which factor is shown first.
				Randomize()
				mul = Int((2 * Rnd()) + 1)
				If mul = 1 Then
					résultat1.chiffre1.Text = chiffre2d
					résultat1.chiffre2.Text = chiffre1g
				Else
					résultat1.chiffre1.Text = chiffre1g
					résultat1.chiffre2.Text = chiffre2d
				End If
				résultat1.signe1.Text = "x"
			ElseIf operation = 4 Then
				' Division uses the same greater-first order as subtraction.
				If chiffre2d > chiffre1g Then
					résultat1.chiffre1.Text = chiffre2d
					résultat1.chiffre2.Text = chiffre1g
				Else
					résultat1.chiffre1.Text = chiffre1g
					résultat1.chiffre2.Text = chiffre2d
				End If
				résultat1.signe1.Text = ":"
			End If
			'attribue la valeur aux chiffres des triangles collés
			If trd1 = 1 Then
				' The second row pairs the right neighbour's g digit with own chiffre1d and is
				' written only when that neighbour was found.
				If operation = 1 Then
					résultat1.chiffre3.Text = chiffre3g
					résultat1.chiffre4.Text = chiffre1d
					résultat1.signe2.Text = "+"
				ElseIf operation = 2 Then
					If chiffre3g > chiffre1d Then
						résultat1.chiffre3.Text = chiffre3g
						résultat1.chiffre4.Text = chiffre1d
					Else
						résultat1.chiffre3.Text = chiffre1d
						résultat1.chiffre4.Text = chiffre3g
					End If
					résultat1.signe2.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						résultat1.chiffre3.Text = chiffre3g
						résultat1.chiffre4.Text = chiffre1d
					Else
						résultat1.chiffre3.Text = chiffre1d
						résultat1.chiffre4.Text = chiffre3g
					End If
					résultat1.signe2.Text = "x"
				ElseIf operation = 4 Then
					If chiffre3g > chiffre1d Then
						résultat1.chiffre3.Text = chiffre3g
						résultat1.chiffre4.Text = chiffre1d
					Else
						résultat1.chiffre3.Text = chiffre1d
						résultat1.chiffre4.Text = chiffre3g
					End If
					résultat1.signe2.Text = ":"
				End If
			End If
			If trh1 = 1 Then
				' The third row pairs the above triangle's b digit with own chiffre1h.
				If operation = 1 Then
					résultat1.chiffre5.Text = chiffre4b
					résultat1.chiffre6.Text = chiffre1h
					résultat1.signe3.Text = "+"
				ElseIf operation = 2 Then
					If chiffre4b > chiffre1h Then
						résultat1.chiffre5.Text = chiffre4b
						résultat1.chiffre6.Text = chiffre1h
					Else
						résultat1.chiffre5.Text = chiffre1h
						résultat1.chiffre6.Text = chiffre4b
					End If
					résultat1.signe3.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						résultat1.chiffre5.Text = chiffre4b
						résultat1.chiffre6.Text = chiffre1h
					Else
						résultat1.chiffre5.Text = chiffre1h
						résultat1.chiffre6.Text = chiffre4b
					End If
					résultat1.signe3.Text = "x"
				ElseIf operation = 4 Then
					If chiffre4b > chiffre1h Then
						résultat1.chiffre5.Text = chiffre4b
						résultat1.chiffre6.Text = chiffre1h
					Else
						résultat1.chiffre5.Text = chiffre1h
						résultat1.chiffre6.Text = chiffre4b
					End If
					résultat1.signe3.Text = ":"
				End If
			End If
			' A missing neighbour fills its row with "/" and disables that row's answer box so it
			' cannot be typed into.
			If trd1 = 0 Then
				résultat1.chiffre3.Text = "/"
				résultat1.chiffre4.Text = "/"
				résultat1.resultat2.Text = "/"
				résultat1.resultat2.Enabled = False
			End If
			If trh1 = 0 Then
				résultat1.chiffre5.Text = "/"
				résultat1.chiffre6.Text = "/"
				résultat1.resultat3.Text = "/"
				résultat1.resultat3.Enabled = False
			End If
			' When both extra rows are missing, the total box is disabled too, leaving only the
			' first pair to answer.
			If trd1 = 0 And trh1 = 0 Then
				résultat1.total.Text = "/"
				résultat1.total.Enabled = False
			End If
			' When chiffremultiple is 1, each used row's labels get nombrechiffre followed by "
			' x"; the m3 to m6 labels are left untouched for rows shown as "/".
			If chiffremultiple = 1 Then
				résultat1.m1.Text = nombrechiffre & " x"
				résultat1.m2.Text = nombrechiffre & " x"
				If trd1 = 1 Then
					résultat1.m3.Text = nombrechiffre & " x"
					résultat1.m4.Text = nombrechiffre & " x"
				End If
				If trh1 = 1 Then
					résultat1.m5.Text = nombrechiffre & " x"
					résultat1.m6.Text = nombrechiffre & " x"
				End If
			End If
		End If
		' Mode 2 runs only if mode 1 found no anchor. Here the anchor must be on the right, the
		' piece snaps to ctrl.Left - 30, and the anchor's g edge must be colour 1 or 4.
		If trg1 = 0 Then
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & (a) & "_" & (b)
					For Each ctrl In Me.Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And triangle24_6.Top < socle1.Top - triangle1_1.Height Then 'otherwise if triangle isn't normaly down
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()
								' Same 10-pixel tolerance, measured from ctrl.Left - 30 instead of
								' ctrl.Left + 30.
								If triangle24_6.Top - ctrl.Top <= 10 And triangle24_6.Top - ctrl.Top >= -10 And triangle24_6.Left - (ctrl.Left - 30) <= 10 And triangle24_6.Left - (ctrl.Left - 30) >= -10 Then
									If couleur = 1 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "g"
										chiffrage()
										chiffre2g = chiffreg
										triangle24_6.Top = ctrl.Top 'permet de mettre la cup correctement sur la base
										triangle24_6.Left = ctrl.Left - 30
										triangle24_6.Enabled = False 'empêche de déplacer le triangle une fois collé
										trg2 = 1
										gauche = 1 'pour dire s'il y a deux triangles collés côtes à côtes côté gauche
									Else
										triangle24_6.Top = triangle24_1.Top
										triangle24_6.Left = triangle24_1.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			' Left neighbour for mode 2: exactly 30 pixels left at the same Top, with a d edge of
			' colour 2 or 4; its digit goes to chiffre3d and is paired with own chiffre1g.
			If trg2 = 1 Then
				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & (c) & "_" & (d)
						For Each ctrl2 In Me.Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle24_6.Left - 30 = ctrl2.Left And triangle24_6.Top = ctrl2.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle24_6.Top = triangle24_1.Top
											triangle24_6.Left = triangle24_1.Left
											triangle24_6.Enabled = True 'rend les triangles à nouveau attrapable
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl2
					Next d
				Next c
			End If
			' Above neighbour, with the same rule and the same chiffre4b slot as in mode 1.
			If trg2 = 1 Then
				For f = 1 To 61
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & (f) & "_" & (g)
						For Each ctrl3 In Me.Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then  'parce que le triangle est collé
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
									couleur_triangle()
									If triangle24_6.Top - 53 = ctrl3.Top And triangle24_6.Left = ctrl3.Left Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
											chiffrage()
											chiffre4b = chiffreb
											trh2 = 1
										Else
											triangle24_6.Top = triangle24_1.Top
											triangle24_6.Left = triangle24_1.Left
											triangle24_6.Enabled = True 'rend les triangles à nouveaux attrapable
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If
			' Same overlap check as in mode 1; it runs even when mode 2 did not snap, and exiting
			' here skips mode 3.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & (h) & "_" & (i)
					For Each ctrl4 In Me.Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle24_6.Top = ctrl4.Top And triangle24_6.Left = ctrl4.Left And ctrl4.Name <> "triangle24_6" Then 'au cas ou le triangle collé se trouve en même temps sur un autre triangle 
									triangle24_6.Enabled = True 'rend les triangles à nouveaux attrapables
									triangle24_6.Top = triangle24_1.Top
									triangle24_6.Left = triangle24_1.Left
									triangle24_6.Enabled = True 'rend les triangles à nouveaux attrapable
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h
			' Mode 2 form: the first row pairs the right anchor's g digit with chiffre1d, the
			' second the left neighbour with chiffre1g, and the third the above triangle with
			' chiffre1h. Ordering per operation matches mode 1.
			If trg2 = 1 Then
				résultat2 = New calculseul
				résultat2.Show()
				Timer2.Enabled = True
				valide.Text = "1"
				If operation = 1 Then
					résultat2.chiffre1.Text = chiffre2g
					résultat2.chiffre2.Text = chiffre1d
					résultat2.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2g > chiffre1d Then
						résultat2.chiffre1.Text = chiffre2g
						résultat2.chiffre2.Text = chiffre1d
					Else
						résultat2.chiffre1.Text = chiffre1d
						résultat2.chiffre2.Text = chiffre2g
					End If
					résultat2.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						résultat2.chiffre1.Text = chiffre2g
						résultat2.chiffre2.Text = chiffre1d
					Else
						résultat2.chiffre1.Text = chiffre1d
						résultat2.chiffre2.Text = chiffre2g
					End If
					résultat2.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2g > chiffre1d Then
						résultat2.chiffre1.Text = chiffre2g
						résultat2.chiffre2.Text = chiffre1d
					Else
						résultat2.chiffre1.Text = chiffre1d
						résultat2.chiffre2.Text = chiffre2g
					End If
					résultat2.signe1.Text = ":"
				End If
				If trd2 = 1 Then
					If operation = 1 Then
						résultat2.chiffre3.Text = chiffre3d
						résultat2.chiffre4.Text = chiffre1g
						résultat2.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							résultat2.chiffre3.Text = chiffre3d
							résultat2.chiffre4.Text = chiffre1g
						Else
							résultat2.chiffre3.Text = chiffre1g
							résultat2.chiffre4.Text = chiffre3d
						End If
						résultat2.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							résultat2.chiffre3.Text = chiffre3d
							résultat2.chiffre4.Text = chiffre1g
						Else
							résultat2.chiffre3.Text = chiffre1g
							résultat2.chiffre4.Text = chiffre3d
						End If
						résultat2.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							résultat2.chiffre3.Text = chiffre3d
							résultat2.chiffre4.Text = chiffre1g
						Else
							résultat2.chiffre3.Text = chiffre1g
							résultat2.chiffre4.Text = chiffre3d
						End If
						résultat2.signe2.Text = ":"
					End If
				End If
				If trh2 = 1 Then
					If operation = 1 Then
						résultat2.chiffre5.Text = chiffre4b
						résultat2.chiffre6.Text = chiffre1h
						résultat2.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4b > chiffre1h Then
							résultat2.chiffre5.Text = chiffre4b
							résultat2.chiffre6.Text = chiffre1h
						Else
							résultat2.chiffre5.Text = chiffre1h
							résultat2.chiffre6.Text = chiffre4b
						End If
						résultat2.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							résultat2.chiffre5.Text = chiffre4b
							résultat2.chiffre6.Text = chiffre1h
						Else
							résultat2.chiffre5.Text = chiffre1h
							résultat2.chiffre6.Text = chiffre4b
						End If
						résultat2.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4b > chiffre1h Then
							résultat2.chiffre5.Text = chiffre4b
							résultat2.chiffre6.Text = chiffre1h
						Else
							résultat2.chiffre5.Text = chiffre1h
							résultat2.chiffre6.Text = chiffre4b
						End If
						résultat2.signe3.Text = ":"
					End If
				End If
				If trd2 = 0 Then
					résultat2.chiffre3.Text = "/"
					résultat2.chiffre4.Text = "/"
					résultat2.resultat2.Text = "/"
					résultat2.resultat2.Enabled = False
				End If
				If trh2 = 0 Then
					résultat2.chiffre5.Text = "/"
					résultat2.chiffre6.Text = "/"
					résultat2.resultat3.Text = "/"
					résultat2.resultat3.Enabled = False
				End If
				If trd2 = 0 And trh2 = 0 Then
					résultat2.total.Text = "/"
					résultat2.total.Enabled = False
				End If
				If chiffremultiple = 1 Then
					résultat2.m1.Text = nombrechiffre & " x"
					résultat2.m2.Text = nombrechiffre & " x"
					If trd2 = 1 Then
						résultat2.m3.Text = nombrechiffre & " x"
						résultat2.m4.Text = nombrechiffre & " x"
					End If
					If trh2 = 1 Then
						résultat2.m5.Text = nombrechiffre & " x"
						résultat2.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		'ci-dessous on cherche les triangles au-dessus de la cup si le triangle quittant la base de celle-ci est placé seul
		If trg1 = 0 And trg2 = 0 Then
			' Mode 3 runs only if neither side anchor matched. The anchor sits above, the piece
			' snaps to ctrl.Top + 53 at the same Left, and the anchor's b edge must be colour 3 or
			' 4. Example: with an anchor at Top 100, a drop at Top 158 gives 158 - 100 - 53 = 5,
			' within 10, so the piece moves to Top 153.
			For a = 1 To 61
				For b = 1 To 5 Step 2
					triangle = "triangle" & (a) & "_" & (b)
					For Each ctrl In Me.Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And triangle24_6.Top < socle1.Top - triangle1_1.Height Then 'otherwise if triangle isn't normaly down
								couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
								couleur_triangle()
								If triangle24_6.Top - ctrl.Top - 53 <= 10 And triangle24_6.Top - ctrl.Top - 53 >= -10 And triangle24_6.Left - ctrl.Left <= 10 And triangle24_6.Left - ctrl.Left >= -10 Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle, 9, 12) & "b"
										chiffrage()
										chiffre2b = chiffreb
										triangle24_6.Top = ctrl.Top + 53 'permet de mettre la cup correctement sur la base
										triangle24_6.Left = ctrl.Left
										triangle24_6.Enabled = False 'empêche de déplacer le triangle une fois collé
										trg3 = 1
									Else
										triangle24_6.Top = triangle24_1.Top
										triangle24_6.Left = triangle24_1.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			' Left neighbour for mode 3, stored in chiffre3d and marked by trd3.
			If trg3 = 1 Then
				For c = 1 To 61
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & (c) & "_" & (d)
						For Each ctrl2 In Me.Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle24_6.Left - 30 = ctrl2.Left And triangle24_6.Top = ctrl2.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle24_6.Top = triangle24_1.Top
											triangle24_6.Left = triangle24_1.Left
											triangle24_6.Enabled = True 'rend les triangles à nouveau attrapable
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl2
					Next d
				Next c
			End If
			' Right neighbour for mode 3: its g digit, colour 1 or 4, goes to chiffre4g and fills
			' the third row instead of the b-edge slot used by modes 1 and 2.
			If trg3 = 1 Then
				For f = 1 To 61
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & (f) & "_" & (g)
						For Each ctrl3 In Me.Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()
									If triangle24_6.Left + 30 = ctrl3.Left And triangle24_6.Top = ctrl3.Top Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											chiffrage()
											chiffre4g = chiffreg
											trh3 = 1
										Else
											triangle24_6.Top = triangle24_1.Top
											triangle24_6.Left = triangle24_1.Left
											triangle24_6.Enabled = True 'rend les triangles à nouveau attrapable
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If
			' Overlap check for mode 3, run whether or not this mode snapped.
			For h = 1 To 61
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & (h) & "_" & (i)
					For Each ctrl4 In Me.Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle24_6.Top = ctrl4.Top And triangle24_6.Left = ctrl4.Left And ctrl4.Name <> "triangle24_6" Then 'au cas ou le triangle collé se trouve en même temps sur un autre triangle 
									triangle24_6.Enabled = True 'rend les triangles à nouveaux attrapables
									triangle24_6.Top = triangle24_1.Top
									triangle24_6.Left = triangle24_1.Left
									triangle24_6.Enabled = True 'rend les triangles à nouveaux attrapable
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h
			' Mode 3 form: the first row pairs the above anchor with chiffre1h, the second the
			' left neighbour with chiffre1g, and the third the right neighbour with chiffre1d.
			If trg3 = 1 Then
				résultat3 = New calculseul
				résultat3.Show()
				Timer2.Enabled = True
				valide.Text = "1"
				If operation = 1 Then
					résultat3.chiffre1.Text = chiffre2b
					résultat3.chiffre2.Text = chiffre1h
					résultat3.signe1.Text = "+"
				ElseIf operation = 2 Then
					If chiffre2b > chiffre1h Then
						résultat3.chiffre1.Text = chiffre2b
						résultat3.chiffre2.Text = chiffre1h
					Else
						résultat3.chiffre1.Text = chiffre1h
						résultat3.chiffre2.Text = chiffre2b
					End If
					résultat3.signe1.Text = "-"
				ElseIf operation = 3 Then
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						résultat3.chiffre1.Text = chiffre2b
						résultat3.chiffre2.Text = chiffre1h
					Else
						résultat3.chiffre1.Text = chiffre1h
						résultat3.chiffre2.Text = chiffre2b
					End If
					résultat3.signe1.Text = "x"
				ElseIf operation = 4 Then
					If chiffre2b > chiffre1h Then
						résultat3.chiffre1.Text = chiffre2b
						résultat3.chiffre2.Text = chiffre1h
					Else
						résultat3.chiffre1.Text = chiffre1h
						résultat3.chiffre2.Text = chiffre2b
					End If
					résultat3.signe1.Text = ":"
				End If
				If trd3 = 1 Then
					If operation = 1 Then
						résultat3.chiffre3.Text = chiffre3d
						résultat3.chiffre4.Text = chiffre1g
						résultat3.signe2.Text = "+"
					ElseIf operation = 2 Then
						If chiffre3d > chiffre1g Then
							résultat3.chiffre3.Text = chiffre3d
							résultat3.chiffre4.Text = chiffre1g
						Else
							résultat3.chiffre3.Text = chiffre1g
							résultat3.chiffre4.Text = chiffre3d
						End If
						résultat3.signe2.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							résultat3.chiffre3.Text = chiffre3d
							résultat3.chiffre4.Text = chiffre1g
						Else
							résultat3.chiffre3.Text = chiffre1g
							résultat3.chiffre4.Text = chiffre3d
						End If
						résultat3.signe2.Text = "x"
					ElseIf operation = 4 Then
						If chiffre3d > chiffre1g Then
							résultat3.chiffre3.Text = chiffre3d
							résultat3.chiffre4.Text = chiffre1g
						Else
							résultat3.chiffre3.Text = chiffre1g
							résultat3.chiffre4.Text = chiffre3d
						End If
						résultat3.signe2.Text = ":"
					End If
				End If
				If trh3 = 1 Then
					If operation = 1 Then
						résultat3.chiffre5.Text = chiffre4g
						résultat3.chiffre6.Text = chiffre1d
						résultat3.signe3.Text = "+"
					ElseIf operation = 2 Then
						If chiffre4g > chiffre1d Then
							résultat3.chiffre5.Text = chiffre4g
							résultat3.chiffre6.Text = chiffre1d
						Else
							résultat3.chiffre5.Text = chiffre1d
							résultat3.chiffre6.Text = chiffre4g
						End If
						résultat3.signe3.Text = "-"
					ElseIf operation = 3 Then
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							résultat3.chiffre5.Text = chiffre4g
							résultat3.chiffre6.Text = chiffre1d
						Else
							résultat3.chiffre5.Text = chiffre1d
							résultat3.chiffre6.Text = chiffre4g
						End If
						résultat3.signe3.Text = "x"
					ElseIf operation = 4 Then
						If chiffre4g > chiffre1d Then
							résultat3.chiffre5.Text = chiffre4g
							résultat3.chiffre6.Text = chiffre1d
						Else
							résultat3.chiffre5.Text = chiffre1d
							résultat3.chiffre6.Text = chiffre4g
						End If
						résultat3.signe3.Text = ":"
					End If
				End If
				If trd3 = 0 Then
					résultat3.chiffre3.Text = "/"
					résultat3.chiffre4.Text = "/"
					résultat3.resultat2.Text = "/"
					résultat3.resultat2.Enabled = False
				End If
				If trh3 = 0 Then
					résultat3.chiffre5.Text = "/"
					résultat3.chiffre6.Text = "/"
					résultat3.resultat3.Text = "/"
					résultat3.resultat3.Enabled = False
				End If
				If trd3 = 0 And trh3 = 0 Then
					résultat3.total.Text = "/"
					résultat3.total.Enabled = False
				End If
				If chiffremultiple = 1 Then
					résultat3.m1.Text = nombrechiffre & " x"
					résultat3.m2.Text = nombrechiffre & " x"
					If trd3 = 1 Then
						résultat3.m3.Text = nombrechiffre & " x"
						résultat3.m4.Text = nombrechiffre & " x"
					End If
					If trh3 = 1 Then
						résultat3.m5.Text = nombrechiffre & " x"
						résultat3.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		'remet le triangle sur la base dans le cas ou il n'y a aucun triangle entourant la cup
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			' With no anchor in any mode, the piece returns to triangle24_1's position; it stays
			' enabled because only a snap disables it.
			triangle24_6.Top = triangle24_1.Top
			triangle24_6.Left = triangle24_1.Left
		End If
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			' Only successful placements are counted, since every rejection path has already left
			' the handler through Exit Sub.
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
	End Sub
End Class
