' Handles dropping the triangle51_6 tile on Panel1. It tries to snap the tile next to a tile that
' is already placed, checks that the touching edges have matching colour codes, and then opens a
' calculseul form built from the numbers on each touching pair of edges. There are three placement
' modes, tried in a fixed order: to the right of a placed tile, then to its left, then below it;
' each later mode runs only when the earlier ones set no flag. couleur_triangle and chiffrage work
' through shared fields: the caller writes an edge key into couleur1 or chiffre and reads back
' couleur or chiffreg, chiffred or chiffreb. A disabled tile counts as placed, every rejection
' returns this tile to triangle51_1's position, and a successful placement increases the count
' shown in compteur.
Option Strict Off
Option Explicit On
Partial Public Class jeua2
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Runs when either mouse button is released. The trg, trd and trh flags and the chiffre fields
	''' are form-level state shared by the blocks below and by the helper routines, so the blocks
	''' must run in the order they appear.
	''' </summary>
	Private Sub triangle51_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_6.MouseUpEvent
		' There is one calculseul form per placement mode. At most one is created per drop,
		' because mode two runs only when trg1 is 0 and mode three only when trg1 and trg2 are
		' both 0.
		Dim fil As calculseul
		Dim fil2 As calculseul
		Dim fil3 As calculseul
		
		' The right button hides this tile and shows triangle51_1 in front instead. The placement
		' checks below do not run.
		If e.button = 2 Then
			triangle51_6.Visible = False
			triangle51_1.Visible = True
			triangle51_1.BringToFront()
			Exit Sub
		End If
		' A left-button release ends the drag. A release of any button other than 2 still goes on
		' to the placement checks.
		If e.button = 1 Then
			_mouseDown = False
		End If
		
		' Clear every flag for this drop. trgN marks a snap in mode N, and trdN and trhN mark the
		' extra neighbours found after that snap. Later blocks test these flags to decide which
		' rows of the form to fill and which to blank.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		' These are the numbers on this tile's three edges, fixed for triangle51_6. When the
		' calculation form is filled, each one is paired with the number on the touching edge of a
		' neighbour.
		chiffre1g = 1
		chiffre1d = 4
		chiffre1h = 5
		' Scan the odd-suffixed names triangle1_1 through triangle61_5 and find each one in Panel1
		' by name. A tile counts only if it is disabled (placed), and only while this tile is
		' higher than socle1.Top minus one tile height.
		For a = 1 To 61 
			For b = 1 To 5 Step 2
				triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And triangle51_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter prefix "triangle", so
                            ' triangle3_5 gives the edge key coul3_5d. couleur_triangle reads
                            ' couleur1 and sets couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' Tolerance test for landing just right of the placed tile: this tile
                            ' must be within 10 pixels of ctrl.Top vertically and within 10 pixels
                            ' of ctrl.Left + 30 horizontally. Example: ctrl at Left 100, Top 150,
                            ' with this tile dropped at Left 133, Top 145, gives differences of 3
                            ' and -5, so the tile snaps to Left 130, Top 150.
                            If triangle51_6.Top - ctrl.Top <= 10 And triangle51_6.Top - ctrl.Top >= - 10 And triangle51_6.Left - (ctrl.Left + 30) <= 10 And triangle51_6.Left - (ctrl.Left + 30) >= - 10 Then
                                ' The neighbour's right edge accepts colour codes 1 to 4. Any
                                ' other code rejects the drop and sends the tile home without
                                ' changing Enabled, because the tile has not been disabled yet at
                                ' this point.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage turns the edge key in chiffre into a number in
                                    ' chiffred, which becomes the neighbour's operand for row 1 of
                                    ' the form.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle51_6.Top = ctrl.Top
                                    triangle51_6.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the same
                                    ' test every scan uses to recognise placed tiles.
                                    triangle51_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle51_1's position is the home spot that every
                                    ' rejection in this handler sends the tile back to.
                                    triangle51_6.Top = triangle51_1.Top
                                    triangle51_6.Left = triangle51_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
		' Once snapped, look for a placed tile directly to the right. This check uses exact
		' coordinates rather than a tolerance, because the snap has already aligned this tile with
		' a placed one.
		If trg1 = 1 Then
			For c = 1 To 61 
				For d = 1 To 5 Step 2
					triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle51_6.Left + 30 = ctrl2.Left And triangle51_6.Top = ctrl2.Top Then
                                    ' The right-hand neighbour's left edge must be code 1 or 4. On
                                    ' a mismatch the snap is undone: the tile is re-enabled and
                                    ' sent home, and no form opens.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle51_6.Top = triangle51_1.Top
                                        triangle51_6.Left = triangle51_1.Left
                                        triangle51_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
		End If
		' Look for a placed tile directly above: its Top must be exactly 53 pixels less and its
		' Left equal. Its bottom edge must be code 3 or 4, and its number chiffre4b is paired with
		' chiffre1h.
		If trg1 = 1 Then
			For f = 1 To 61 
				For g = 1 To 5 Step 2
					triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle51_6.Top - 53 = ctrl3.Top And triangle51_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle51_6.Top = triangle51_1.Top
                                        triangle51_6.Left = triangle51_1.Left
                                        triangle51_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
		End If
		' Overlap check against the even-suffixed tiles _2, _4 and _6. If another placed one
		' already occupies exactly this position, the drop is undone and the handler exits before
		' any form opens or the counter changes. The name test stops the tile from matching
		' itself.
		For h = 1 To 61 
			For i = 2 To 6 Step 2
				triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle51_6.Top = ctrl4.Top And triangle51_6.Left = ctrl4.Left And ctrl4.Name <> "triangle51_6" Then
                                triangle51_6.Enabled = True
                                triangle51_6.Top = triangle51_1.Top
                                triangle51_6.Left = triangle51_1.Left
                                triangle51_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
		' First calculation form: row 1 pairs the neighbour it snapped against with chiffre1g, row
		' 2 pairs the right-hand neighbour with chiffre1d, and row 3 pairs the upper neighbour
		' with chiffre1h.
		If trg1 = 1 Then
			fil = New calculseul
			fil.Show()
			' operation picks the sign and the operand order. With 1 the neighbour's number goes
			' first. With 2 and 4 the larger number goes first, and a tie puts chiffre1g first.
			' With 3 the order is random. Any other value leaves row 1 unfilled.
			If operation = 1 Then
				fil.chiffre1.Text = chiffre2d
				fil.chiffre2.Text = chiffre1g
				fil.signe1.Text = "+"
			ElseIf operation = 2 Then 
				' Example for operation 2: chiffre2d 3 and chiffre1g 1 gives "3 - 1". If chiffre2d
				' were 1, it would not be greater, so chiffre1g would go first.
				If chiffre2d > chiffre1g Then
					fil.chiffre1.Text = chiffre2d
					fil.chiffre2.Text = chiffre1g
				Else
					fil.chiffre1.Text = chiffre1g
					fil.chiffre2.Text = chiffre2d
				End If
				fil.signe1.Text = "-"
			ElseIf operation = 3 Then 
				' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) gives 1 or 2. A 1 keeps the
				' neighbour's number first; a 2 swaps the operands.
				Randomize()
				mul = Int((2 * Rnd()) + 1)
				If mul = 1 Then
					fil.chiffre1.Text = chiffre2d
					fil.chiffre2.Text = chiffre1g
				Else
					fil.chiffre1.Text = chiffre1g
					fil.chiffre2.Text = chiffre2d
				End If
				fil.signe1.Text = "x"
			ElseIf operation = 4 Then 
				' Division uses the same ordering as subtraction, larger operand first, with ":"
				' as the sign.
				If chiffre2d > chiffre1g Then
					fil.chiffre1.Text = chiffre2d
					fil.chiffre2.Text = chiffre1g
				Else
					fil.chiffre1.Text = chiffre1g
					fil.chiffre2.Text = chiffre2d
				End If
				fil.signe1.Text = ":"
			End If
			' Rows 2 and 3 are filled only for neighbours that matched, using the same four-way
			' rule as row 1. Rows with no match are blanked further down.
			If trd1 = 1 Then
				If operation = 1 Then
					fil.chiffre3.Text = chiffre3g
					fil.chiffre4.Text = chiffre1d
					fil.signe2.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre3g > chiffre1d Then
						fil.chiffre3.Text = chiffre3g
						fil.chiffre4.Text = chiffre1d
					Else
						fil.chiffre3.Text = chiffre1d
						fil.chiffre4.Text = chiffre3g
					End If
					fil.signe2.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						fil.chiffre3.Text = chiffre3g
						fil.chiffre4.Text = chiffre1d
					Else
						fil.chiffre3.Text = chiffre1d
						fil.chiffre4.Text = chiffre3g
					End If
					fil.signe2.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre3g > chiffre1d Then
						fil.chiffre3.Text = chiffre3g
						fil.chiffre4.Text = chiffre1d
					Else
						fil.chiffre3.Text = chiffre1d
						fil.chiffre4.Text = chiffre3g
					End If
					fil.signe2.Text = ":"
				End If
			End If
			If trh1 = 1 Then
				If operation = 1 Then
					fil.chiffre5.Text = chiffre4b
					fil.chiffre6.Text = chiffre1h
					fil.signe3.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre4b > chiffre1h Then
						fil.chiffre5.Text = chiffre4b
						fil.chiffre6.Text = chiffre1h
					Else
						fil.chiffre5.Text = chiffre1h
						fil.chiffre6.Text = chiffre4b
					End If
					fil.signe3.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						fil.chiffre5.Text = chiffre4b
						fil.chiffre6.Text = chiffre1h
					Else
						fil.chiffre5.Text = chiffre1h
						fil.chiffre6.Text = chiffre4b
					End If
					fil.signe3.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre4b > chiffre1h Then
						fil.chiffre5.Text = chiffre4b
						fil.chiffre6.Text = chiffre1h
					Else
						fil.chiffre5.Text = chiffre1h
						fil.chiffre6.Text = chiffre4b
					End If
					fil.signe3.Text = ":"
				End If
			End If
			' A row with no matching neighbour shows "/" and has its result box disabled, so only
			' the rows in use can take an answer.
			If trd1 = 0 Then
				fil.chiffre3.Text = "/"
				fil.chiffre4.Text = "/"
				fil.resultat2.Text = "/"
				fil.resultat2.Enabled = False
			End If
			If trh1 = 0 Then
				fil.chiffre5.Text = "/"
				fil.chiffre6.Text = "/"
				fil.resultat3.Text = "/"
				fil.resultat3.Enabled = False
			End If
			' When only row 1 is in use there is nothing to total, so the total box is also set to
			' "/" and disabled.
			If trd1 = 0 And trh1 = 0 Then
				fil.total.Text = "/"
				fil.total.Enabled = False
			End If
			' When chiffremultiple is 1, the operand labels of each active row get the
			' nombrechiffre prefix. Blanked rows keep their labels.
			If chiffremultiple = 1 Then
				fil.m1.Text = nombrechiffre & " x"
				fil.m2.Text = nombrechiffre & " x"
				If trd1 = 1 Then
					fil.m3.Text = nombrechiffre & " x"
					fil.m4.Text = nombrechiffre & " x"
				End If
				If trh1 = 1 Then
					fil.m5.Text = nombrechiffre & " x"
					fil.m6.Text = nombrechiffre & " x"
				End If
			End If
		End If
		' Mode two runs only when no right-side snap happened. It snaps the tile to the left of a
		' placed tile, at ctrl.Left - 30 with the same 10-pixel tolerance, and that tile's left
		' edge must be code 1 or 4.
		If trg1 = 0 Then
			For a = 1 To 61 
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle51_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Example: ctrl at Left 200 and this tile dropped at Left 176
                                ' gives 176 - 170 = 6, which is within range, so the tile snaps to
                                ' Left 170.
                                If triangle51_6.Top - ctrl.Top <= 10 And triangle51_6.Top - ctrl.Top >= - 10 And triangle51_6.Left - (ctrl.Left - 30) <= 10 And triangle51_6.Left - (ctrl.Left - 30) >= - 10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle51_6.Top = ctrl.Top
                                        triangle51_6.Left = ctrl.Left - 30
                                        triangle51_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 for a snap in this mode; this handler
                                        ' never sets it back to 0.
                                        gauche = 1
                                    Else
                                        triangle51_6.Top = triangle51_1.Top
                                        triangle51_6.Left = triangle51_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
			' After a left snap, a placed tile exactly 30 pixels further left must have a right
			' edge of code 1 to 4. Its number chiffre3d is paired with chiffre1g.
			If trg2 = 1 Then
				For c = 1 To 61 
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle51_6.Left - 30 = ctrl2.Left And triangle51_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle51_6.Top = triangle51_1.Top
                                            triangle51_6.Left = triangle51_1.Left
                                            triangle51_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
			End If
			' This is the same upper-neighbour test as in mode one; it reuses chiffre4b and sets
			' trh2.
			If trg2 = 1 Then
				For f = 1 To 61 
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle51_6.Top - 53 = ctrl3.Top And triangle51_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle51_6.Top = triangle51_1.Top
                                            triangle51_6.Left = triangle51_1.Left
                                            triangle51_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
			End If
			' Same exact-position overlap check as in mode one, done after the mode-two snap.
			For h = 1 To 61 
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_6.Top = ctrl4.Top And triangle51_6.Left = ctrl4.Left And ctrl4.Name <> "triangle51_6" Then
                                    triangle51_6.Enabled = True
                                    triangle51_6.Top = triangle51_1.Top
                                    triangle51_6.Left = triangle51_1.Left
                                    triangle51_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
			' Second calculation form, with the same operand and sign rules. Row 1 pairs the tile
			' it snapped against (on its right) with chiffre1d, row 2 pairs the left neighbour
			' with chiffre1g, and row 3 pairs the upper neighbour with chiffre1h.
			If trg2 = 1 Then
				fil2 = New calculseul
				fil2.Show()
				If operation = 1 Then
					fil2.chiffre1.Text = chiffre2g
					fil2.chiffre2.Text = chiffre1d
					fil2.signe1.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre2g > chiffre1d Then
						fil2.chiffre1.Text = chiffre2g
						fil2.chiffre2.Text = chiffre1d
					Else
						fil2.chiffre1.Text = chiffre1d
						fil2.chiffre2.Text = chiffre2g
					End If
					fil2.signe1.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						fil2.chiffre1.Text = chiffre2g
						fil2.chiffre2.Text = chiffre1d
					Else
						fil2.chiffre1.Text = chiffre1d
						fil2.chiffre2.Text = chiffre2g
					End If
					fil2.signe1.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre2g > chiffre1d Then
						fil2.chiffre1.Text = chiffre2g
						fil2.chiffre2.Text = chiffre1d
					Else
						fil2.chiffre1.Text = chiffre1d
						fil2.chiffre2.Text = chiffre2g
					End If
					fil2.signe1.Text = ":"
				End If
				' Row 2 is filled only when a left neighbour matched.
				If trd2 = 1 Then
					If operation = 1 Then
						fil2.chiffre3.Text = chiffre3d
						fil2.chiffre4.Text = chiffre1g
						fil2.signe2.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre3d > chiffre1g Then
							fil2.chiffre3.Text = chiffre3d
							fil2.chiffre4.Text = chiffre1g
						Else
							fil2.chiffre3.Text = chiffre1g
							fil2.chiffre4.Text = chiffre3d
						End If
						fil2.signe2.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							fil2.chiffre3.Text = chiffre3d
							fil2.chiffre4.Text = chiffre1g
						Else
							fil2.chiffre3.Text = chiffre1g
							fil2.chiffre4.Text = chiffre3d
						End If
						fil2.signe2.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre3d > chiffre1g Then
							fil2.chiffre3.Text = chiffre3d
							fil2.chiffre4.Text = chiffre1g
						Else
							fil2.chiffre3.Text = chiffre1g
							fil2.chiffre4.Text = chiffre3d
						End If
						fil2.signe2.Text = ":"
					End If
				End If
				If trh2 = 1 Then
					If operation = 1 Then
						fil2.chiffre5.Text = chiffre4b
						fil2.chiffre6.Text = chiffre1h
						fil2.signe3.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre4b > chiffre1h Then
							fil2.chiffre5.Text = chiffre4b
							fil2.chiffre6.Text = chiffre1h
						Else
							fil2.chiffre5.Text = chiffre1h
							fil2.chiffre6.Text = chiffre4b
						End If
						fil2.signe3.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							fil2.chiffre5.Text = chiffre4b
							fil2.chiffre6.Text = chiffre1h
						Else
							fil2.chiffre5.Text = chiffre1h
							fil2.chiffre6.Text = chiffre4b
						End If
						fil2.signe3.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre4b > chiffre1h Then
							fil2.chiffre5.Text = chiffre4b
							fil2.chiffre6.Text = chiffre1h
						Else
							fil2.chiffre5.Text = chiffre1h
							fil2.chiffre6.Text = chiffre4b
						End If
						fil2.signe3.Text = ":"
					End If
				End If
				' Blank the unused rows and, if both extra rows are unused, the total, as in the
				' first form.
				If trd2 = 0 Then
					fil2.chiffre3.Text = "/"
					fil2.chiffre4.Text = "/"
					fil2.resultat2.Text = "/"
					fil2.resultat2.Enabled = False
				End If
				If trh2 = 0 Then
					fil2.chiffre5.Text = "/"
					fil2.chiffre6.Text = "/"
					fil2.resultat3.Text = "/"
					fil2.resultat3.Enabled = False
				End If
				If trd2 = 0 And trh2 = 0 Then
					fil2.total.Text = "/"
					fil2.total.Enabled = False
				End If
				' Add the nombrechiffre prefix to the operand labels of the active rows only.
				If chiffremultiple = 1 Then
					fil2.m1.Text = nombrechiffre & " x"
					fil2.m2.Text = nombrechiffre & " x"
					If trd2 = 1 Then
						fil2.m3.Text = nombrechiffre & " x"
						fil2.m4.Text = nombrechiffre & " x"
					End If
					If trh2 = 1 Then
						fil2.m5.Text = nombrechiffre & " x"
						fil2.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		' Mode three runs only when neither side snap happened: the tile is dropped beneath a
		' placed tile. The vertical test subtracts 53, so the target Top is ctrl.Top + 53.
		' Example: ctrl.Top 150 and the tile dropped at Top 208 gives 208 - 150 - 53 = 5, so it
		' snaps to Top 203 with Left equal to ctrl.Left.
		If trg1 = 0 And trg2 = 0 Then
			For a = 1 To 61 
				For b = 1 To 5 Step 2
					triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle51_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle51_6.Top - ctrl.Top - 53 <= 10 And triangle51_6.Top - ctrl.Top - 53 >= - 10 And triangle51_6.Left - ctrl.Left <= 10 And triangle51_6.Left - ctrl.Left >= - 10 Then
                                    ' The upper tile's bottom edge must be code 3 or 4, the same
                                    ' codes the upper-neighbour checks accept in the other modes.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle51_6.Top = ctrl.Top + 53
                                        triangle51_6.Left = ctrl.Left
                                        triangle51_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle51_6.Top = triangle51_1.Top
                                        triangle51_6.Left = triangle51_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
			' Side neighbours in below mode: a placed tile exactly 30 pixels to the left must have
			' a right edge of code 1 to 4, which gives chiffre3d and sets trd3.
			If trg3 = 1 Then
				For c = 1 To 61 
					For d = 1 To 5 Step 2
						triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle51_6.Left - 30 = ctrl2.Left And triangle51_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle51_6.Top = triangle51_1.Top
                                            triangle51_6.Left = triangle51_1.Left
                                            triangle51_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
			End If
			' A placed tile exactly 30 pixels to the right must have a left edge of code 1 or 4.
			' In this mode trh3 marks that right-hand neighbour rather than an upper one.
			If trg3 = 1 Then
				For f = 1 To 61 
					For g = 1 To 5 Step 2
						triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle51_6.Left + 30 = ctrl3.Left And triangle51_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle51_6.Top = triangle51_1.Top
                                            triangle51_6.Left = triangle51_1.Left
                                            triangle51_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
			End If
			' Same overlap check, done after the below-mode snap.
			For h = 1 To 61 
				For i = 2 To 6 Step 2
					triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_6.Top = ctrl4.Top And triangle51_6.Left = ctrl4.Left And ctrl4.Name <> "triangle51_6" Then
                                    triangle51_6.Enabled = True
                                    triangle51_6.Top = triangle51_1.Top
                                    triangle51_6.Left = triangle51_1.Left
                                    triangle51_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
			' Third form: row 1 pairs the upper tile's chiffre2b with chiffre1h, row 2 pairs the
			' left neighbour's chiffre3d with chiffre1g, and row 3 pairs the right neighbour's
			' chiffre4g with chiffre1d.
			If trg3 = 1 Then
				fil3 = New calculseul
				fil3.Show()
				If operation = 1 Then
					fil3.chiffre1.Text = chiffre2b
					fil3.chiffre2.Text = chiffre1h
					fil3.signe1.Text = "+"
				ElseIf operation = 2 Then 
					If chiffre2b > chiffre1h Then
						fil3.chiffre1.Text = chiffre2b
						fil3.chiffre2.Text = chiffre1h
					Else
						fil3.chiffre1.Text = chiffre1h
						fil3.chiffre2.Text = chiffre2b
					End If
					fil3.signe1.Text = "-"
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int((2 * Rnd()) + 1)
					If mul = 1 Then
						fil3.chiffre1.Text = chiffre2b
						fil3.chiffre2.Text = chiffre1h
					Else
						fil3.chiffre1.Text = chiffre1h
						fil3.chiffre2.Text = chiffre2b
					End If
					fil3.signe1.Text = "x"
				ElseIf operation = 4 Then 
					If chiffre2b > chiffre1h Then
						fil3.chiffre1.Text = chiffre2b
						fil3.chiffre2.Text = chiffre1h
					Else
						fil3.chiffre1.Text = chiffre1h
						fil3.chiffre2.Text = chiffre2b
					End If
					fil3.signe1.Text = ":"
				End If
				' Row 2 is filled only when the left neighbour matched.
				If trd3 = 1 Then
					If operation = 1 Then
						fil3.chiffre3.Text = chiffre3d
						fil3.chiffre4.Text = chiffre1g
						fil3.signe2.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre3d > chiffre1g Then
							fil3.chiffre3.Text = chiffre3d
							fil3.chiffre4.Text = chiffre1g
						Else
							fil3.chiffre3.Text = chiffre1g
							fil3.chiffre4.Text = chiffre3d
						End If
						fil3.signe2.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							fil3.chiffre3.Text = chiffre3d
							fil3.chiffre4.Text = chiffre1g
						Else
							fil3.chiffre3.Text = chiffre1g
							fil3.chiffre4.Text = chiffre3d
						End If
						fil3.signe2.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre3d > chiffre1g Then
							fil3.chiffre3.Text = chiffre3d
							fil3.chiffre4.Text = chiffre1g
						Else
							fil3.chiffre3.Text = chiffre1g
							fil3.chiffre4.Text = chiffre3d
						End If
						fil3.signe2.Text = ":"
					End If
				End If
				' Row 3 is filled only when the right neighbour matched, using chiffre4g and
				' chiffre1d.
				If trh3 = 1 Then
					If operation = 1 Then
						fil3.chiffre5.Text = chiffre4g
						fil3.chiffre6.Text = chiffre1d
						fil3.signe3.Text = "+"
					ElseIf operation = 2 Then 
						If chiffre4g > chiffre1d Then
							fil3.chiffre5.Text = chiffre4g
							fil3.chiffre6.Text = chiffre1d
						Else
							fil3.chiffre5.Text = chiffre1d
							fil3.chiffre6.Text = chiffre4g
						End If
						fil3.signe3.Text = "-"
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int((2 * Rnd()) + 1)
						If mul = 1 Then
							fil3.chiffre5.Text = chiffre4g
							fil3.chiffre6.Text = chiffre1d
						Else
							fil3.chiffre5.Text = chiffre1d
							fil3.chiffre6.Text = chiffre4g
						End If
						fil3.signe3.Text = "x"
					ElseIf operation = 4 Then 
						If chiffre4g > chiffre1d Then
							fil3.chiffre5.Text = chiffre4g
							fil3.chiffre6.Text = chiffre1d
						Else
							fil3.chiffre5.Text = chiffre1d
							fil3.chiffre6.Text = chiffre4g
						End If
						fil3.signe3.Text = ":"
					End If
				End If
				' Blank the unused rows and, if both are unused, the total, as in the other forms.
				If trd3 = 0 Then
					fil3.chiffre3.Text = "/"
					fil3.chiffre4.Text = "/"
					fil3.resultat2.Text = "/"
					fil3.resultat2.Enabled = False
				End If
				If trh3 = 0 Then
					fil3.chiffre5.Text = "/"
					fil3.chiffre6.Text = "/"
					fil3.resultat3.Text = "/"
					fil3.resultat3.Enabled = False
				End If
				If trd3 = 0 And trh3 = 0 Then
					fil3.total.Text = "/"
					fil3.total.Enabled = False
				End If
				' Add the nombrechiffre prefix to the operand labels of the active rows only.
				If chiffremultiple = 1 Then
					fil3.m1.Text = nombrechiffre & " x"
					fil3.m2.Text = nombrechiffre & " x"
					If trd3 = 1 Then
						fil3.m3.Text = nombrechiffre & " x"
						fil3.m4.Text = nombrechiffre & " x"
					End If
					If trh3 = 1 Then
						fil3.m5.Text = nombrechiffre & " x"
						fil3.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		' No mode snapped, for example when the tile was dropped on open space or at or below the
		' socle1 limit, so the tile goes back to triangle51_1's position.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
			triangle51_6.Top = triangle51_1.Top
			triangle51_6.Left = triangle51_1.Left
		End If
		' The placement counter is reached only after a snap has passed every check, because every
		' rejection leaves the handler earlier through Exit Sub.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle = compteurtriangle + 1
			compteur.Text = compteurtriangle
		End If
	End Sub
End Class
