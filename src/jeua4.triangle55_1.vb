' Handles the release of the draggable triangle piece triangle55_1 on Panel1. A right-click swaps
' it for its twin control, triangle55_2. Any other release tries to snap the piece against a
' triangle already placed on the board: first to the right of it, then to the left of it, then on
' top of it, and an attempt only counts if the edge codes from couleur_triangle match. Each
' accepted attempt reads edge numbers through chiffrage into Module2 fields and opens a calculseul
' form with one to three arithmetic rows, each pairing one of this piece's fixed edge numbers with
' a neighbour's. All working state lives in shared Module2 fields, including the loop counters and
' the control being scanned, so couleur_triangle and chiffrage must run right after couleur1 or
' chiffre is set.
Imports AxTransPicture

Partial Public Class jeua4
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' The three placement attempts are tried in order: right of an anchor, then left of one only
	''' if trg1 stayed 0, then above one only if trg1 and trg2 both stayed 0. So at most one of
	''' trg1, trg2 and trg3 ends at 1, and at most one calculseul form opens per release.
	''' </summary>
	Private Sub triangle55_1_MouseUpEvent(ByVal sender As Object,ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_1.MouseUpEvent
		    ' One form variable per placement attempt; only the one for the attempt that succeeds
		    ' is ever created and shown.
		    Dim c1 As calculseul, c2 As calculseul, c3 As calculseul

		' In the VB mouse-button numbering, 2 is the right button and 1 the left. A right release
		' only hides this piece and shows triangle55_2 in front, so no placement, form or counting
		' happens.
		If e.button = 2 Then
			triangle55_1.Visible = False
			triangle55_2.Visible = True
			triangle55_2.BringToFront()
			Exit Sub

		End If
		' Ends the drag state kept in _mouseDown. Releases with a button other than 1 or 2 leave
		' this flag as it is but still go through the placement logic below.
		If e.button = 1 Then
			_mouseDown = False

		End If
		' For each attempt, the g flag marks that an anchor was found, and the d and h flags mark
		' extra neighbours to the side and below. All are cleared on every release so values from
		' an earlier drop cannot reach the new form.
		Module2.trg1 = 0
		Module2.trd1 = 0
		Module2.trh1 = 0
		Module2.trg2 = 0
		Module2.trd2 = 0
		Module2.trh2 = 0
		Module2.trg3 = 0
		Module2.trd3 = 0
		Module2.trh3 = 0
		' This piece's own edge numbers. chiffre1g is matched with a neighbour on its left,
		' chiffre1d with one on its right, and chiffre1b with one 53 pixels lower, as the pairings
		' in the forms below show.
		Module2.chiffre1g = 1
		Module2.chiffre1d = 8
		Module2.chiffre1b = 5
		' Tries the names triangle1_2 through triangle61_6 with even suffixes only (61 x 3 = 183
		' names). Each name is found by walking every control in Panel1, and the loop counters are
		' Module2 fields shared with other code.
		For Module2.a = 1 To 61
			For Module2.b = 2 To 6 Step 2
				Module2.triangle = "triangle" & Module2.a & "_" & Module2.b
				For Each Module2.ctrl In Panel1.Controls
					If Module2.ctrl.Name = Module2.triangle Then
						' Only placed pieces (Enabled False) can serve as anchors, and only those
						' whose Top is above socle1.Top minus triangle1_1's height. The neighbour
						' scans further down do not apply this height filter.
						If Module2.ctrl.Enabled = False And Module2.ctrl.Top < (socle1.Top - triangle1_1.Height) Then
							' "triangle" is 8 characters, so Mid from position 9 keeps the index
							' suffix: triangle12_4 gives "coul12_4d", and couleur_triangle turns
							' that key into a code in Module2.couleur.
							Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "d"
							couleur_triangle()
							' Accepts a drop within 10 pixels either way of the spot 30 pixels
							' right of the anchor. Example: anchor at Top 100, Left 220 and piece
							' at Top 107, Left 245 give differences of 7 and -5, so the piece
							' snaps to Top 100, Left 250.
							If (triangle55_1.Top - Module2.ctrl.Top <= 10) And (triangle55_1.Top - Module2.ctrl.Top >= -10) And (triangle55_1.Left - (Module2.ctrl.Left + 30) <= 10) And (triangle55_1.Left - (Module2.ctrl.Left + 30) >= -10) Then
								' Right-edge codes 1 to 4 accept the join. The first anchor in
								' range with any other code rejects the whole drop, and the piece
								' goes back to triangle55_2's spot without being counted.
								If Module2.couleur = 1 Or Module2.couleur = 2 Or Module2.couleur = 3 Or Module2.couleur = 4 Then
									Module2.chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "d"
									chiffrage()
									Module2.chiffre2d = Module2.chiffred
									' Snapping to exact coordinates matters because the neighbour
									' and overlap checks below compare positions with exact
									' equality.
									triangle55_1.Top = Module2.ctrl.Top
									triangle55_1.Left = Module2.ctrl.Left + 30
									' Disabling marks the piece as placed, so later scans by other
									' pieces can use it as an anchor. It is also why the overlap
									' check must exclude this piece's own name.
									triangle55_1.Enabled = False
									Module2.trg1 = 1

								Else
									triangle55_1.Top = triangle55_2.Top
									triangle55_1.Left = triangle55_2.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next
			Next
		Next
		' With the piece snapped, looks for a placed piece exactly 30 pixels to its right on the
		' same row; that piece's left-edge code must be 3 or 4.
		If Module2.trg1 = 1 Then
			For Module2.c = 1 To 61
				For Module2.d = 2 To 6 Step 2
					Module2.triangle2 = "triangle" & Module2.c & "_" & Module2.d
					For Each Module2.ctrl2 In Panel1.Controls
						If Module2.ctrl2.Name = Module2.triangle2 Then
							If Module2.ctrl2.Enabled = False Then
								Module2.couleur1 = "coul" & Mid(Module2.triangle2, 9, 12) & "g"
								couleur_triangle()
								If triangle55_1.Left + 30 = Module2.ctrl2.Left And triangle55_1.Top = Module2.ctrl2.Top Then
									If Module2.couleur = 3 Or Module2.couleur = 4 Then
										Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "g"
										chiffrage()
										Module2.chiffre3g = Module2.chiffreg
										Module2.trd1 = 1
									Else
										' On a mismatch, the piece is re-enabled as well as moved
										' back, because the snap above had disabled it.
										triangle55_1.Top = triangle55_2.Top
										triangle55_1.Left = triangle55_2.Left
										triangle55_1.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next
		End If
		If Module2.trg1 = 1 Then
			For Module2.f = 1 To 61
				For Module2.g = 2 To 6 Step 2
					Module2.triangle3 = "triangle" & Module2.f & "_" & Module2.g
					For Each Module2.ctrl3 In Panel1.Controls
						If Module2.ctrl3.Name = Module2.triangle3 Then
							If Module2.ctrl3.Enabled = False Then
								Module2.couleur1 = "coul" & Mid(Module2.triangle3, 9, 12) & "h"
								couleur_triangle()
								' Looks for a placed piece exactly 53 pixels lower in the same
								' column; its "h" code must be 2 or 4, otherwise the drop is
								' undone the same way.
								If triangle55_1.Top + 53 = Module2.ctrl3.Top And triangle55_1.Left = Module2.ctrl3.Left Then
									If Module2.couleur = 2 Or Module2.couleur = 4 Then
										Module2.chiffre = "coul" & Mid(Module2.triangle3, 9, 12) & "h"
										chiffrage()
										Module2.chiffre4h = Module2.chiffreh
										Module2.trh1 = 1
									Else
										triangle55_1.Top = triangle55_2.Top
										triangle55_1.Left = triangle55_2.Left
										triangle55_1.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next
		End If
		' Overlap guard over odd-suffixed pieces (_1, _3, _5). It runs even when nothing snapped,
		' and a placed piece at exactly this Top and Left undoes the drop. triangle55_1 is itself
		' odd-suffixed and may now be disabled, hence the name exclusion.
		For Module2.h = 1 To 61
			For Module2.i = 1 To 5 Step 2
				Module2.triangle4 = "triangle" & Module2.h & "_" & Module2.i
				For Each Module2.ctrl4 In Panel1.Controls
					If Module2.ctrl4.Name = Module2.triangle4 Then
						If Module2.ctrl4.Enabled = False Then
							If triangle55_1.Top = Module2.ctrl4.Top And triangle55_1.Left = Module2.ctrl4.Left And Module2.ctrl4.Name <> "triangle55_1" Then
								triangle55_1.Enabled = True
								triangle55_1.Top = triangle55_2.Top
								triangle55_1.Left = triangle55_2.Left
								triangle55_1.Enabled = True
								Exit Sub
							End If

						End If
					End If
				Next
			Next
		Next
		' Fills a new calculseul form; the first row always pairs the anchor's right-edge number
		' with this piece's left-edge number.
		If Module2.trg1 = 1 Then
			c1 = New calculseul()
			c1.Show()
			' Operation 1 adds. Operations 2 (subtract) and 4 (divide) put whichever value
			' compares larger first, so 3 and 8 show as 8 and 3. Operation 3 multiplies in a
			' random order.
			If Module2.operation = 1 Then
				c1.chiffre1.Text = Module2.chiffre2d
				c1.chiffre2.Text = Module2.chiffre1g
				c1.signe1.Text = "+"
			ElseIf Module2.operation = 2 Then
				If Module2.chiffre2d > Module2.chiffre1g Then
					c1.chiffre1.Text = Module2.chiffre2d
					c1.chiffre2.Text = Module2.chiffre1g
				Else
					c1.chiffre1.Text = Module2.chiffre1g
					c1.chiffre2.Text = Module2.chiffre2d

				End If
				c1.signe1.Text = "-"
			ElseIf Module2.operation = 3 Then
				Randomize()
				' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
				' or 2, picking one of the two operand orders with equal chance. Randomize reseeds
				' first.
				Module2.mul = Int((2 * Rnd()) + 1)
				If Module2.mul = 1 Then
					c1.chiffre1.Text = Module2.chiffre2d
					c1.chiffre2.Text = Module2.chiffre1g
				Else
					c1.chiffre1.Text = Module2.chiffre1g
					c1.chiffre2.Text = Module2.chiffre2d

				End If
				c1.signe1.Text = "x"
			ElseIf Module2.operation = 4 Then
				If Module2.chiffre2d > Module2.chiffre1g Then
					c1.chiffre1.Text = Module2.chiffre2d
					c1.chiffre2.Text = Module2.chiffre1g
				Else
					c1.chiffre1.Text = Module2.chiffre1g
					c1.chiffre2.Text = Module2.chiffre2d

				End If
				c1.signe1.Text = ":"
			End If
			' The second row appears only if a matching right-hand neighbour was found; it pairs
			' that neighbour's left-edge number with this piece's chiffre1d.
			If Module2.trd1 = 1 Then
				If Module2.operation = 1 Then
					c1.chiffre3.Text = Module2.chiffre3g
					c1.chiffre4.Text = Module2.chiffre1d
					c1.signe2.Text = "+"
				ElseIf Module2.operation = 2 Then
					If Module2.chiffre3g > Module2.chiffre1d Then
						c1.chiffre3.Text = Module2.chiffre3g
						c1.chiffre4.Text = Module2.chiffre1d
					Else
						c1.chiffre3.Text = Module2.chiffre1d
						c1.chiffre4.Text = Module2.chiffre3g
					End If
					c1.signe2.Text = "-"
				ElseIf Module2.operation = 3 Then
					Randomize()
					Module2.mul = Int((2 * Rnd()) + 1)
					If Module2.mul = 1 Then
						c1.chiffre3.Text = Module2.chiffre3g
						c1.chiffre4.Text = Module2.chiffre1d
					Else
						c1.chiffre3.Text = Module2.chiffre1d
						c1.chiffre4.Text = Module2.chiffre3g
					End If
					c1.signe2.Text = "x"
				ElseIf Module2.operation = 4 Then
					If Module2.chiffre3g > Module2.chiffre1d Then
						c1.chiffre3.Text = Module2.chiffre3g
						c1.chiffre4.Text = Module2.chiffre1d
					Else
						c1.chiffre3.Text = Module2.chiffre1d
						c1.chiffre4.Text = Module2.chiffre3g
					End If
					c1.signe2.Text = ":"
				End If
			End If
			' The third row pairs the number from the piece below with this piece's bottom number
			' chiffre1b.
			If Module2.trh1 = 1 Then


				If Module2.operation = 1 Then
					c1.chiffre5.Text = Module2.chiffre4h
					c1.chiffre6.Text = Module2.chiffre1b
					c1.signe3.Text = "+"
				ElseIf Module2.operation = 2 Then
					If Module2.chiffre4h > Module2.chiffre1b Then
						c1.chiffre5.Text = Module2.chiffre4h
						c1.chiffre6.Text = Module2.chiffre1b
					Else
						c1.chiffre5.Text = Module2.chiffre1b
						c1.chiffre6.Text = Module2.chiffre4h
					End If
					c1.signe3.Text = "-"
				ElseIf Module2.operation = 3 Then
					Randomize()
					Module2.mul = Int((2 * Rnd()) + 1)
					If Module2.mul = 1 Then
						c1.chiffre5.Text = Module2.chiffre4h
						c1.chiffre6.Text = Module2.chiffre1b
					Else
						c1.chiffre5.Text = Module2.chiffre1b
						c1.chiffre6.Text = Module2.chiffre4h
					End If
					c1.signe3.Text = "x"
				ElseIf Module2.operation = 4 Then
					If Module2.chiffre4h > Module2.chiffre1b Then
						c1.chiffre5.Text = Module2.chiffre4h
						c1.chiffre6.Text = Module2.chiffre1b
					Else
						c1.chiffre5.Text = Module2.chiffre1b
						c1.chiffre6.Text = Module2.chiffre4h
					End If
					c1.signe3.Text = ":"
				End If
			End If
			' Rows with no neighbour show "/" in every box, and their result fields are disabled
			' so nothing can be typed there.
			If Module2.trd1 = 0 Then
				c1.chiffre3.Text = "/"
				c1.chiffre4.Text = "/"
				c1.resultat2.Text = "/"
				c1.resultat2.Enabled = False
			End If
			If Module2.trh1 = 0 Then
				c1.chiffre5.Text = "/"
				c1.chiffre6.Text = "/"
				c1.resultat3.Text = "/"
				c1.resultat3.Enabled = False
			End If
			' With only the first row filled, there is nothing to total, so the total box is
			' blocked too.
			If Module2.trd1 = 0 And Module2.trh1 = 0 Then
				c1.total.Text = "/"
				c1.total.Enabled = False
			End If
			' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
			' followed by " x"; labels of empty rows are left untouched.
			If Module2.chiffremultiple = 1 Then
				c1.m1.Text = Module2.nombrechiffre & " x"
				c1.m2.Text = Module2.nombrechiffre & " x"
				If Module2.trd1 = 1 Then
					c1.m3.Text = Module2.nombrechiffre & " x"
					c1.m4.Text = Module2.nombrechiffre & " x"
				End If
				If Module2.trh1 = 1 Then
					c1.m5.Text = Module2.nombrechiffre & " x"
					c1.m6.Text = Module2.nombrechiffre & " x"
				End If
			End If
		End If
		'******************************************************************************************************
		'espace gauche
		If Module2.trg1 = 0 Then
			' Mirror of the first attempt, tried only when no anchor was found on the right: the
			' piece now joins the left edge of a placed piece, using that piece's "g" code.
			For Module2.a = 1 To 61
				For Module2.b = 2 To 6 Step 2
					Module2.triangle = "triangle" & Module2.a & "_" & Module2.b
					For Each Module2.ctrl In Panel1.Controls
						If Module2.ctrl.Name = Module2.triangle Then
							If Module2.ctrl.Enabled = False And Module2.ctrl.Top < (socle1.Top - triangle1_1.Height) Then
								Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "g"
								couleur_triangle()
								' The target spot is 30 pixels left of the anchor, with the same
								' 10-pixel tolerance. Example: an anchor at Left 220 accepts a
								' piece whose Left is between 180 and 200 and snaps it to 190.
								If (triangle55_1.Top - Module2.ctrl.Top <= 10) And (triangle55_1.Top - Module2.ctrl.Top >= -10) And (triangle55_1.Left - (Module2.ctrl.Left - 30) <= 10) And (triangle55_1.Left - (Module2.ctrl.Left - 30) >= -10) Then
									If Module2.couleur = 3 Or Module2.couleur = 4 Then
										Module2.chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "g"
										chiffrage()
										Module2.chiffre2g = Module2.chiffreg
										triangle55_1.Top = Module2.ctrl.Top
										triangle55_1.Left = Module2.ctrl.Left - 30
										triangle55_1.Enabled = False
										Module2.trg2 = 1
										' Records in Module2 that the join was made on the left
										' side; this handler sets it but does not read it.
										Module2.gauche = 1
									Else
										triangle55_1.Top = triangle55_2.Top
										triangle55_1.Left = triangle55_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next
			' Looks for a placed piece exactly 30 pixels to the left; any right-edge code from 1
			' to 4 is accepted there.
			If Module2.trg2 = 1 Then
				For Module2.c = 1 To 61
					For Module2.d = 2 To 6 Step 2
						Module2.triangle2 = "triangle" & Module2.c & "_" & Module2.d
						For Each Module2.ctrl2 In Panel1.Controls
							If Module2.ctrl2.Name = Module2.triangle2 Then
								If Module2.ctrl2.Enabled = False Then
									Module2.couleur1 = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle55_1.Left - 30 = Module2.ctrl2.Left And triangle55_1.Top = Module2.ctrl2.Top Then
										If Module2.couleur = 1 Or Module2.couleur = 2 Or Module2.couleur = 3 Or Module2.couleur = 4 Then
											Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
											chiffrage()
											Module2.chiffre3d = Module2.chiffred
											Module2.trd2 = 1
										Else
											triangle55_1.Top = triangle55_2.Top
											triangle55_1.Left = triangle55_2.Left
											triangle55_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next
					Next
				Next
			End If
			' Same check as in the first attempt for a piece exactly 53 pixels below, with "h"
			' codes 2 or 4.
			If Module2.trg2 = 1 Then
				For Module2.f = 1 To 61
					For Module2.g = 2 To 6 Step 2
						Module2.triangle3 = "triangle" & Module2.f & "_" & Module2.g
						For Each Module2.ctrl3 In Panel1.Controls
							If Module2.ctrl3.Name = Module2.triangle3 Then
								If Module2.ctrl3.Enabled = False Then
									Module2.couleur1 = "coul" & Mid(Module2.triangle3, 9, 12) & "h"
									couleur_triangle()
									If triangle55_1.Top + 53 = Module2.ctrl3.Top And triangle55_1.Left = Module2.ctrl3.Left Then
										If Module2.couleur = 2 Or Module2.couleur = 4 Then
											Module2.chiffre = "coul" & Mid(Module2.triangle3, 9, 12) & "h"
											chiffrage()
											Module2.chiffre4h = Module2.chiffreh
											Module2.trh2 = 1
										Else
											triangle55_1.Top = triangle55_2.Top
											triangle55_1.Left = triangle55_2.Left
											triangle55_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next
					Next
				Next
			End If
			' Same overlap guard, repeated after the left-side attempt.
			For Module2.h = 1 To 61
				For Module2.i = 1 To 5 Step 2
					Module2.triangle4 = "triangle" & Module2.h & "_" & Module2.i
					For Each Module2.ctrl4 In Panel1.Controls
						If Module2.ctrl4.Name = Module2.triangle4 Then
							If Module2.ctrl4.Enabled = False Then
								If triangle55_1.Top = Module2.ctrl4.Top And triangle55_1.Left = Module2.ctrl4.Left And Module2.ctrl4.Name <> "triangle55_1" Then
									triangle55_1.Enabled = True
									triangle55_1.Top = triangle55_2.Top
									triangle55_1.Left = triangle55_2.Left
									triangle55_1.Enabled = True
									Exit Sub
								End If

							End If
						End If
					Next
				Next
			Next
			' Here the anchor lies to the right of the piece, so its left-edge number chiffre2g is
			' paired with this piece's right-edge number chiffre1d.
			If Module2.trg2 = 1 Then
				c2 = New calculseul()
				c2.Show()
				If Module2.operation = 1 Then
					c2.chiffre1.Text = Module2.chiffre2g
					c2.chiffre2.Text = Module2.chiffre1d
					c2.signe1.Text = "+"
				ElseIf Module2.operation = 2 Then
					If Module2.chiffre2g > Module2.chiffre1d Then
						c2.chiffre1.Text = Module2.chiffre2g
						c2.chiffre2.Text = Module2.chiffre1d
					Else
						c2.chiffre1.Text = Module2.chiffre1d
						c2.chiffre2.Text = Module2.chiffre2g

					End If
					c2.signe1.Text = "-"
				ElseIf Module2.operation = 3 Then
					Randomize()
					Module2.mul = Int((2 * Rnd()) + 1)
					If Module2.mul = 1 Then
						c2.chiffre1.Text = Module2.chiffre2g
						c2.chiffre2.Text = Module2.chiffre1d
					Else
						c2.chiffre1.Text = Module2.chiffre1d
						c2.chiffre2.Text = Module2.chiffre2g

					End If
					c2.signe1.Text = "x"
				ElseIf Module2.operation = 4 Then
					If Module2.chiffre2g > Module2.chiffre1d Then
						c2.chiffre1.Text = Module2.chiffre2g
						c2.chiffre2.Text = Module2.chiffre1d
					Else
						c2.chiffre1.Text = Module2.chiffre1d
						c2.chiffre2.Text = Module2.chiffre2g

					End If
					c2.signe1.Text = ":"
				End If
				' The second row pairs the left neighbour's right-edge number chiffre3d with this
				' piece's chiffre1g.
				If Module2.trd2 = 1 Then
					If Module2.operation = 1 Then
						c2.chiffre3.Text = Module2.chiffre3d
						c2.chiffre4.Text = Module2.chiffre1g
						c2.signe2.Text = "+"
					ElseIf Module2.operation = 2 Then
						If Module2.chiffre3d > Module2.chiffre1g Then
							c2.chiffre3.Text = Module2.chiffre3d
							c2.chiffre4.Text = Module2.chiffre1g
						Else
							c2.chiffre3.Text = Module2.chiffre1g
							c2.chiffre4.Text = Module2.chiffre3d
						End If
						c2.signe2.Text = "-"
					ElseIf Module2.operation = 3 Then
						Randomize()
						Module2.mul = Int((2 * Rnd()) + 1)
						If Module2.mul = 1 Then
							c2.chiffre3.Text = Module2.chiffre3d
							c2.chiffre4.Text = Module2.chiffre1g
						Else
							c2.chiffre3.Text = Module2.chiffre1g
							c2.chiffre4.Text = Module2.chiffre3d
						End If
						c2.signe2.Text = "x"
					ElseIf Module2.operation = 4 Then
						If Module2.chiffre3d > Module2.chiffre1g Then
							c2.chiffre3.Text = Module2.chiffre3d
							c2.chiffre4.Text = Module2.chiffre1g
						Else
							c2.chiffre3.Text = Module2.chiffre1g
							c2.chiffre4.Text = Module2.chiffre3d
						End If
						c2.signe2.Text = ":"
					End If
				End If
				' The piece below feeds chiffre4h, paired with chiffre1b as in the first form.
				If Module2.trh2 = 1 Then


					If Module2.operation = 1 Then
						c2.chiffre5.Text = Module2.chiffre4h
						c2.chiffre6.Text = Module2.chiffre1b
						c2.signe3.Text = "+"
					ElseIf Module2.operation = 2 Then
						If Module2.chiffre4h > Module2.chiffre1b Then
							c2.chiffre5.Text = Module2.chiffre4h
							c2.chiffre6.Text = Module2.chiffre1b
						Else
							c2.chiffre5.Text = Module2.chiffre1b
							c2.chiffre6.Text = Module2.chiffre4h
						End If
						c2.signe3.Text = "-"
					ElseIf Module2.operation = 3 Then
						Randomize()
						Module2.mul = Int((2 * Rnd()) + 1)
						If Module2.mul = 1 Then
							c2.chiffre5.Text = Module2.chiffre4h
							c2.chiffre6.Text = Module2.chiffre1b
						Else
							c2.chiffre5.Text = Module2.chiffre1b
							c2.chiffre6.Text = Module2.chiffre4h
						End If
						c2.signe3.Text = "x"
					ElseIf Module2.operation = 4 Then
						If Module2.chiffre4h > Module2.chiffre1b Then
							c2.chiffre5.Text = Module2.chiffre4h
							c2.chiffre6.Text = Module2.chiffre1b
						Else
							c2.chiffre5.Text = Module2.chiffre1b
							c2.chiffre6.Text = Module2.chiffre4h
						End If
						c2.signe3.Text = ":"
					End If
				End If
				' Unused rows are blanked and disabled exactly as in the first form.
				If Module2.trd2 = 0 Then
					c2.chiffre3.Text = "/"
					c2.chiffre4.Text = "/"
					c2.resultat2.Text = "/"
					c2.resultat2.Enabled = False
				End If
				If Module2.trh2 = 0 Then
					c2.chiffre5.Text = "/"
					c2.chiffre6.Text = "/"
					c2.resultat3.Text = "/"
					c2.resultat3.Enabled = False
				End If
				If Module2.trd2 = 0 And Module2.trh2 = 0 Then
					c2.total.Text = "/"
					c2.total.Enabled = False

				End If
				' Same operand-label rule as the first form, keyed on trd2 and trh2.
				If Module2.chiffremultiple = 1 Then

					c2.m1.Text = Module2.nombrechiffre & " x"
					c2.m2.Text = Module2.nombrechiffre & " x"
					If Module2.trd2 = 1 Then
						c2.m3.Text = Module2.nombrechiffre & " x"
						c2.m4.Text = Module2.nombrechiffre & " x"
					End If
					If Module2.trh2 = 1 Then
						c2.m5.Text = Module2.nombrechiffre & " x"
						c2.m6.Text = Module2.nombrechiffre & " x"
					End If
				End If
			End If
		End If
		'************************************************************************************
		'triangle centre
		If Module2.trg1 = 0 And Module2.trg2 = 0 Then
			' Third attempt, only when neither side join worked: the piece is set on top of a
			' placed anchor, matching the anchor's "h" code.
			For Module2.a = 1 To 61
				For Module2.b = 2 To 6 Step 2
					Module2.triangle = "triangle" & Module2.a & "_" & Module2.b
					For Each Module2.ctrl In Panel1.Controls
						If Module2.ctrl.Name = Module2.triangle Then
							If Module2.ctrl.Enabled = False And Module2.ctrl.Top < (socle1.Top - triangle1_1.Height) Then
								Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "h"
								couleur_triangle()
								' triangle55_1.Top - ctrl.Top + 53 near zero means the piece sits
								' about 53 pixels above the anchor. Example: anchor Top 300 and
								' piece Top 250 give 3, so the piece snaps to Top 247 with the
								' same Left.
								If (triangle55_1.Top - Module2.ctrl.Top + 53 <= 10) And (triangle55_1.Top - Module2.ctrl.Top + 53 >= -10) And (triangle55_1.Left - Module2.ctrl.Left <= 10) And (triangle55_1.Left - Module2.ctrl.Left >= -10) Then
									If Module2.couleur = 2 Or Module2.couleur = 4 Then
										Module2.chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "h"
										chiffrage()
										Module2.chiffre2h = Module2.chiffreh
										' The exact offsets of 53 vertically and 30 horizontally
										' are the same ones the neighbour checks and other
										' attempts rely on, so changing one means changing all of
										' them.
										triangle55_1.Top = Module2.ctrl.Top - 53
										triangle55_1.Left = Module2.ctrl.Left
										triangle55_1.Enabled = False
										Module2.trg3 = 1

									Else
										triangle55_1.Top = triangle55_2.Top
										triangle55_1.Left = triangle55_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next
				Next
			Next
			' Checks for a placed piece exactly 30 pixels to the left; its right-edge code 1 to 4
			' is stored in chiffre3d.
			If Module2.trg3 = 1 Then
				For Module2.c = 1 To 61
					For Module2.d = 2 To 6 Step 2
						Module2.triangle2 = "triangle" & Module2.c & "_" & Module2.d
						For Each Module2.ctrl2 In Panel1.Controls
							If Module2.ctrl2.Name = Module2.triangle2 Then
								If Module2.ctrl2.Enabled = False Then
									Module2.couleur1 = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle55_1.Left - 30 = Module2.ctrl2.Left And triangle55_1.Top = Module2.ctrl2.Top Then
										If Module2.couleur = 1 Or Module2.couleur = 2 Or Module2.couleur = 3 Or Module2.couleur = 4 Then
											Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
											chiffrage()
											Module2.chiffre3d = Module2.chiffred
											Module2.trd3 = 1
										Else
											triangle55_1.Top = triangle55_2.Top
											triangle55_1.Left = triangle55_2.Left
											triangle55_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next
					Next
				Next
			End If
			' Checks for a placed piece exactly 30 pixels to the right; its left-edge code 3 or 4
			' is stored in chiffre3g. Either neighbour sets trd3.
			If Module2.trg3 = 1 Then
				For Module2.f = 1 To 61
					For Module2.g = 2 To 6 Step 2
						Module2.triangle3 = "triangle" & Module2.f & "_" & Module2.g
						For Each Module2.ctrl3 In Panel1.Controls
							If Module2.ctrl3.Name = Module2.triangle3 Then
								If Module2.ctrl3.Enabled = False Then
									Module2.couleur1 = "coul" & Mid(Module2.triangle3, 9, 12) & "g"
									couleur_triangle()
									If triangle55_1.Left + 30 = Module2.ctrl3.Left And triangle55_1.Top = Module2.ctrl3.Top Then
										If Module2.couleur = 3 Or Module2.couleur = 4 Then
											Module2.chiffre = "coul" & Mid(Module2.triangle3, 9, 12) & "g"
											chiffrage()
											Module2.chiffre3g = Module2.chiffreg
											Module2.trd3 = 1
										Else
											triangle55_1.Top = triangle55_2.Top
											triangle55_1.Left = triangle55_2.Left
											triangle55_1.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next
					Next
				Next
			End If
			' Overlap guard once more, now after the attempt on top of an anchor.
			For Module2.h = 1 To 61
				For Module2.i = 1 To 5 Step 2
					Module2.triangle4 = "triangle" & Module2.h & "_" & Module2.i
					For Each Module2.ctrl4 In Panel1.Controls
						If Module2.ctrl4.Name = Module2.triangle4 Then
							If Module2.ctrl4.Enabled = False Then
								If triangle55_1.Top = Module2.ctrl4.Top And triangle55_1.Left = Module2.ctrl4.Left And Module2.ctrl4.Name <> "triangle55_1" Then
									triangle55_1.Enabled = True
									triangle55_1.Top = triangle55_2.Top
									triangle55_1.Left = triangle55_2.Left
									triangle55_1.Enabled = True
									Exit Sub
								End If

							End If
						End If
					Next
				Next
			Next
			' The first row pairs the anchor's "h" number chiffre2h with this piece's bottom
			' number chiffre1b.
			If Module2.trg3 = 1 Then
				c3 = New calculseul()
				c3.Show()
				If Module2.operation = 1 Then
					c3.chiffre1.Text = Module2.chiffre2h
					c3.chiffre2.Text = Module2.chiffre1b
					c3.signe1.Text = "+"
				ElseIf Module2.operation = 2 Then
					If Module2.chiffre2h > Module2.chiffre1b Then
						c3.chiffre1.Text = Module2.chiffre2h
						c3.chiffre2.Text = Module2.chiffre1b
					Else
						c3.chiffre1.Text = Module2.chiffre1b
						c3.chiffre2.Text = Module2.chiffre2h

					End If
					c3.signe1.Text = "-"
				ElseIf Module2.operation = 3 Then
					Randomize()
					Module2.mul = Int((2 * Rnd()) + 1)
					If Module2.mul = 1 Then
						c3.chiffre1.Text = Module2.chiffre2h
						c3.chiffre2.Text = Module2.chiffre1b
					Else
						c3.chiffre1.Text = Module2.chiffre1b
						c3.chiffre2.Text = Module2.chiffre2h

					End If
					c3.signe1.Text = "x"
				ElseIf Module2.operation = 4 Then
					If Module2.chiffre2h > Module2.chiffre1b Then
						c3.chiffre1.Text = Module2.chiffre2h
						c3.chiffre2.Text = Module2.chiffre1b
					Else
						c3.chiffre1.Text = Module2.chiffre1b
						c3.chiffre2.Text = Module2.chiffre2h

					End If
					c3.signe1.Text = ":"
				End If
				' When trd3 is set, the second row shows chiffre3d against chiffre1g under the
				' same operation rules.
				If Module2.trd3 = 1 Then
					If Module2.operation = 1 Then
						c3.chiffre3.Text = Module2.chiffre3d
						c3.chiffre4.Text = Module2.chiffre1g
						c3.signe2.Text = "+"
					ElseIf Module2.operation = 2 Then
						If Module2.chiffre3d > Module2.chiffre1g Then
							c3.chiffre3.Text = Module2.chiffre3d
							c3.chiffre4.Text = Module2.chiffre1g
						Else
							c3.chiffre3.Text = Module2.chiffre1g
							c3.chiffre4.Text = Module2.chiffre3d
						End If
						c3.signe2.Text = "-"
					ElseIf Module2.operation = 3 Then
						Randomize()
						Module2.mul = Int((2 * Rnd()) + 1)
						If Module2.mul = 1 Then
							c3.chiffre3.Text = Module2.chiffre3d
							c3.chiffre4.Text = Module2.chiffre1g
						Else
							c3.chiffre3.Text = Module2.chiffre1g
							c3.chiffre4.Text = Module2.chiffre3d
						End If
						c3.signe2.Text = "x"
					ElseIf Module2.operation = 4 Then
						If Module2.chiffre3d > Module2.chiffre1g Then
							c3.chiffre3.Text = Module2.chiffre3d
							c3.chiffre4.Text = Module2.chiffre1g
						Else
							c3.chiffre3.Text = Module2.chiffre1g
							c3.chiffre4.Text = Module2.chiffre3d
						End If
						c3.signe2.Text = ":"
					End If
				End If
				If Module2.trh3 = 1 Then


					If Module2.operation = 1 Then
						c3.chiffre5.Text = Module2.chiffre4h
						c3.chiffre6.Text = Module2.chiffre1b
						c3.signe3.Text = "+"
					ElseIf Module2.operation = 2 Then
						If Module2.chiffre4h > Module2.chiffre1b Then
							c3.chiffre5.Text = Module2.chiffre4h
							c3.chiffre6.Text = Module2.chiffre1b
						Else
							c3.chiffre5.Text = Module2.chiffre1b
							c3.chiffre6.Text = Module2.chiffre4h
						End If
						c3.signe3.Text = "-"
					ElseIf Module2.operation = 3 Then
						Randomize()
						Module2.mul = Int((2 * Rnd()) + 1)
						If Module2.mul = 1 Then
							c3.chiffre5.Text = Module2.chiffre4h
							c3.chiffre6.Text = Module2.chiffre1b
						Else
							c3.chiffre5.Text = Module2.chiffre1b
							c3.chiffre6.Text = Module2.chiffre4h
						End If
						c3.signe3.Text = "x"
					ElseIf Module2.operation = 4 Then
						If Module2.chiffre4h > Module2.chiffre1b Then
							c3.chiffre5.Text = Module2.chiffre4h
							c3.chiffre6.Text = Module2.chiffre1b
						Else
							c3.chiffre5.Text = Module2.chiffre1b
							c3.chiffre6.Text = Module2.chiffre4h
						End If
						c3.signe3.Text = ":"
					End If
				End If
				' Same blanking of unused rows as in the other two forms, driven by trd3 and trh3.
				If Module2.trd3 = 0 Then
					c3.chiffre3.Text = "/"
					c3.chiffre4.Text = "/"
					c3.resultat2.Text = "/"
					c3.resultat2.Enabled = False
				End If
				If Module2.trh3 = 0 Then
					c3.chiffre5.Text = "/"
					c3.chiffre6.Text = "/"
					c3.resultat3.Text = "/"
					c3.resultat3.Enabled = False
				End If
				If Module2.trd3 = 0 And Module2.trh3 = 0 Then
					c3.total.Text = "/"
					c3.total.Enabled = False

				End If
				' Same operand-label rule, keyed on trd3 and trh3.
				If Module2.chiffremultiple = 1 Then
					c3.m1.Text = Module2.nombrechiffre & " x"
					c3.m2.Text = Module2.nombrechiffre & " x"
					If Module2.trd3 = 1 Then
						c3.m3.Text = Module2.nombrechiffre & " x"
						c3.m4.Text = Module2.nombrechiffre & " x"
					End If
					If Module2.trh3 = 1 Then
						c3.m5.Text = Module2.nombrechiffre & " x"
						c3.m6.Text = Module2.nombrechiffre & " x"
					End If
				End If
			End If

		End If
		' Only releases that reach this point with an anchor count as a placed piece. Every
		' rejection above leaves through Exit Sub and skips the counter.
		If Module2.trg1 = 1 Or Module2.trg2 = 1 Or Module2.trg3 = 1 Then
			Module2.compteurtriangle = Module2.compteurtriangle + 1
			compteur.Text = Module2.compteurtriangle

		End If
		' No anchor was found in any of the three attempts, so the piece returns to triangle55_2's
		' position; its Enabled state is left as it was.
		If Module2.trg1 = 0 And Module2.trg2 = 0 And Module2.trg3 = 0 Then
			triangle55_1.Top = triangle55_2.Top
			triangle55_1.Left = triangle55_2.Left

		End If
	End Sub
End Class
