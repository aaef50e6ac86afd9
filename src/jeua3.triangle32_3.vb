' Handles the release of the draggable piece triangle32_3 on Panel1. It tries to snap the piece
' beside or above a placed (disabled) triangle whose facing edge has a compatible colour, then
' checks the piece's other edges against further placed neighbours. Three placements are tried in
' order, each only when the earlier ones found nothing: right of a target, left of it, then above
' it. The flags trg1, trg2 and trg3 record which one succeeded, and the trd and trh flags record
' extra neighbours. Edge colours and numbers come from couleur_triangle and chiffrage: the code
' sets couleur1 or chiffre before each call and reads couleur, chiffred, chiffreg or chiffreh
' afterwards. A successful snap opens a calculseul form with one arithmetic row per touching edge
' and increments the placed counter; a rejected or unmatched drop sends the piece back to
' triangle32_2's position.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Public Class jeua3
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Every early Exit Sub below moves the piece back to triangle32_2's position and skips the
	''' counter update at the end, so only a fully accepted drop is counted.
	''' </summary>
	Private Sub triangle32_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_3.MouseUpEvent
		
		' One form variable per attachment case: m3t for the right-side snap, m5t for the
		' left-side snap, m7t for the snap above. At most one form opens per release, because each
		' later case runs only while the earlier flags are still zero.
		Dim m3t As calculseul
		Dim m5t As calculseul
		Dim m7t As calculseul
		
		' A right button release swaps the visible piece to triangle32_4. The drop checks below do
		' not run on triangle32_3.
		If e.button = 2 Then
			triangle32_3.Visible = False
			triangle32_4.Visible = True
			triangle32_4.BringToFront()
			Exit Sub
		End If
		
		' A left release ends the drag by clearing _mouseDown; any other button except 2 reaches
		' the drop checks with that flag unchanged.
		If e.button = 1 Then
			_mouseDown = False
		End If
		' The match flags are only ever set to 1 below, so they must start at zero on each
		' release. The piece's own edge numbers chiffre1g, chiffre1d and chiffre1b are fixed at 1
		' here and become the operands paired with each neighbour's number.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		chiffre1g = 1
		chiffre1d = 1
		chiffre1b = 1
		' Attempt 1 scans targets among the even-numbered triangles (suffix 2, 4 or 6). For a name
		' such as triangle12_4, Mid from position 9 yields 12_4, so couleur1 becomes coul12_4d,
		' the key for that target's d edge.
		For a = 1 To 61
			For b = 2 To 6 Step 2
				triangle = "triangle" & a & "_" & b
				For Each ctrl In Me.Panel1.Controls
					If ctrl.Name = triangle Then
						' Only placed triangles count as targets, and only those whose top is
						' higher than socle1's top by more than one triangle height.
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
							couleur1 = "coul" & VB.Mid(triangle, 9, 12) & "d"
							couleur_triangle()
							' Snap window: the piece's top must be within 10 pixels of the
							' target's top, and its left within 10 pixels of target.Left + 30. For
							' example, a target at Left 100, Top 200 with the piece dropped at
							' Left 137, Top 195 gives differences of 7 and -5, so the piece snaps
							' to Left 130, Top 200.
							If triangle32_3.Top - ctrl.Top <= 10 And triangle32_3.Top - ctrl.Top >= -10 And triangle32_3.Left - (ctrl.Left + 30) <= 10 And triangle32_3.Left - (ctrl.Left + 30) >= -10 Then
								' A d edge accepts only colours 1 and 4. The target's number for
								' that edge is kept in chiffre2d, and disabling the piece gives it
								' the placed state that all these scans look for.
								If couleur = 1 Or couleur = 4 Then
									chiffre = "coul" & VB.Mid(triangle, 9, 12) & "d"
									chiffrage()
									chiffre2d = chiffred
									triangle32_3.Top = ctrl.Top
									triangle32_3.Left = ctrl.Left + 30
									triangle32_3.Enabled = False
									trg1 = 1

								Else
									' A colour mismatch returns the piece and ends the handler, so
									' no form opens and nothing is counted.
									triangle32_3.Top = triangle32_2.Top
									triangle32_3.Left = triangle32_2.Left
									Exit Sub
								End If
								
							End If
						End If
					End If
				Next ctrl
			Next b
		Next a
		
		' Right neighbour: exact equality is enough here because the snap has just given the piece
		' the target's exact coordinates.
		If trg1 = 1 Then
			For c = 1 To 61
				For d = 2 To 6 Step 2
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Me.Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & VB.Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								If triangle32_3.Left + 30 = ctrl2.Left And triangle32_3.Top = ctrl2.Top Then
									' The neighbour's g edge must be colour 2 or 4, and its number
									' feeds the second form row. A mismatch undoes the whole snap
									' and re-enables the piece, clearing its placed state.
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & VB.Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3g = chiffreg
										trd1 = 1
									Else
										triangle32_3.Top = triangle32_2.Top
										triangle32_3.Left = triangle32_2.Left
										triangle32_3.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl2
				Next d
			Next c
		End If
		
		' Below check: a placed triangle at the same left and exactly 53 pixels lower must show
		' colour 3 or 4 on its h edge, and its number becomes chiffre4h for the third row.
		If trg1 = 1 Then
			For f = 1 To 61
				For g = 2 To 6 Step 2
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Me.Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & VB.Mid(triangle3, 9, 12) & "h"
								couleur_triangle()
								If triangle32_3.Top + 53 = ctrl3.Top And triangle32_3.Left = ctrl3.Left Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & VB.Mid(triangle3, 9, 12) & "h"
										chiffrage()
										chiffre4h = chiffreh
										trh1 = 1
									Else
										triangle32_3.Top = triangle32_2.Top
										triangle32_3.Left = triangle32_2.Left
										triangle32_3.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl3
				Next g
			Next f
		End If
		
		' Overlap guard, run whatever attempt 1 found. A placed odd-numbered triangle (suffix 1, 3
		' or 5) other than this piece at exactly the piece's top and left rejects the drop. Since
		' an unsnapped piece keeps its drop position, this also rejects a drop landing precisely
		' on such a triangle.
		For h = 1 To 61
			For i = 1 To 5 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Me.Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							If triangle32_3.Top = ctrl4.Top And triangle32_3.Left = ctrl4.Left And ctrl4.Name <> "triangle32_3" Then
								triangle32_3.Enabled = True
								triangle32_3.Top = triangle32_2.Top
								triangle32_3.Left = triangle32_2.Left
								triangle32_3.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next ctrl4
			Next i
		Next h
		
		' The first row pairs the target's d number chiffre2d with the piece's g number chiffre1g.
		If trg1 = 1 Then
			m3t = New calculseul
			m3t.Show()
			
			' Operation 1 adds in the given order. Operations 2 and 4 put the larger value first,
			' so the first operand is never the smaller one. For example, with operation 2,
			' chiffre2d = 3 against chiffre1g = 1 shows 3 - 1. Equal values fall to the Else
			' branch, which yields the same display.
			If operation = 1 Then
				m3t.chiffre1.Text = CStr(chiffre2d)
				m3t.chiffre2.Text = CStr(chiffre1g)
				m3t.signe1.Text = "+"
				
			ElseIf operation = 2 Then 
				If chiffre2d > chiffre1g Then 
					m3t.chiffre1.Text = CStr(chiffre2d)
					m3t.chiffre2.Text = CStr(chiffre1g)
				Else 
					m3t.chiffre1.Text = CStr(chiffre1g)
					m3t.chiffre2.Text = CStr(chiffre2d)
				End If
				m3t.signe1.Text = "-"
				
			ElseIf operation = 3 Then 
				Randomize()
				' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
				' or 2, choosing at random which operand is shown first for multiplication.
				mul = Int(2 * Rnd() + 1)
				If mul = 1 Then 
					m3t.chiffre1.Text = CStr(chiffre2d)
					m3t.chiffre2.Text = CStr(chiffre1g)
				Else 
					m3t.chiffre1.Text = CStr(chiffre1g)
					m3t.chiffre2.Text = CStr(chiffre2d)
				End If
				m3t.signe1.Text = "x"
				
			ElseIf operation = 4 Then 
				If chiffre2d > chiffre1g Then 
					m3t.chiffre1.Text = CStr(chiffre2d)
					m3t.chiffre2.Text = CStr(chiffre1g)
				Else 
					m3t.chiffre1.Text = CStr(chiffre1g)
					m3t.chiffre2.Text = CStr(chiffre2d)
				End If
				m3t.signe1.Text = ":"
				
			End If
			
			' The second and third rows are filled only for neighbours that matched, using the
			' same ordering rule per operation as the first row.
			If trd1 = 1 Then 
				If operation = 1 Then 
					m3t.chiffre3.Text = CStr(chiffre3g)
					m3t.chiffre4.Text = CStr(chiffre1d)
					m3t.signe2.Text = "+"
					
				ElseIf operation = 2 Then 
					If chiffre3g > chiffre1d Then 
						m3t.chiffre3.Text = CStr(chiffre3g)
						m3t.chiffre4.Text = CStr(chiffre1d)
					Else 
						m3t.chiffre3.Text = CStr(chiffre1d)
						m3t.chiffre4.Text = CStr(chiffre3g)
					End If
					m3t.signe2.Text = "-"
					
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then 
						m3t.chiffre3.Text = CStr(chiffre3g)
						m3t.chiffre4.Text = CStr(chiffre1d)
					Else 
						m3t.chiffre3.Text = CStr(chiffre1d)
						m3t.chiffre4.Text = CStr(chiffre3g)
					End If
					m3t.signe2.Text = "x"
					
				ElseIf operation = 4 Then 
					If chiffre3g > chiffre1d Then 
						m3t.chiffre3.Text = CStr(chiffre3g)
						m3t.chiffre4.Text = CStr(chiffre1d)
					Else 
						m3t.chiffre3.Text = CStr(chiffre1d)
						m3t.chiffre4.Text = CStr(chiffre3g)
					End If
					m3t.signe2.Text = ":"
					
				End If
			End If
			If trh1 = 1 Then 
				If operation = 1 Then 
					m3t.chiffre5.Text = CStr(chiffre4h)
					m3t.chiffre6.Text = CStr(chiffre1b)
					m3t.signe3.Text = "+"
					
				ElseIf operation = 2 Then 
					If chiffre4h > chiffre1b Then 
						m3t.chiffre5.Text = CStr(chiffre4h)
						m3t.chiffre6.Text = CStr(chiffre1b)
					Else 
						m3t.chiffre5.Text = CStr(chiffre1b)
						m3t.chiffre6.Text = CStr(chiffre4h)
					End If
					m3t.signe3.Text = "-"
					
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then 
						m3t.chiffre5.Text = CStr(chiffre4h)
						m3t.chiffre6.Text = CStr(chiffre1b)
					Else 
						m3t.chiffre5.Text = CStr(chiffre1b)
						m3t.chiffre6.Text = CStr(chiffre4h)
					End If
					m3t.signe3.Text = "x"
					
				ElseIf operation = 4 Then 
					If chiffre4h > chiffre1b Then 
						m3t.chiffre5.Text = CStr(chiffre4h)
						m3t.chiffre6.Text = CStr(chiffre1b)
					Else 
						m3t.chiffre5.Text = CStr(chiffre1b)
						m3t.chiffre6.Text = CStr(chiffre4h)
					End If
					m3t.signe3.Text = ":"
					
				End If
				
			End If
			' A row without a neighbour shows / in both operands and the result, and its result
			' box is disabled. The total box is disabled only when both extra rows are absent.
			If trd1 = 0 Then 
				m3t.chiffre3.Text = "/"
				m3t.chiffre4.Text = "/"
				m3t.resultat2.Text = "/"
				m3t.resultat2.Enabled = False
				
			End If
			If trh1 = 0 Then 
				m3t.chiffre5.Text = "/"
				m3t.chiffre6.Text = "/"
				m3t.resultat3.Text = "/"
				m3t.resultat3.Enabled = False
			End If
			If trd1 = 0 And trh1 = 0 Then 
				m3t.total.Text = "/"
				m3t.total.Enabled = False
			End If
			' When chiffremultiple is 1, operand labels get nombrechiffre followed by x; a value
			' of 10 would show 10 x. Labels m1 and m2 are always set, while m3 to m6 are set only
			' for rows that exist.
			If chiffremultiple = 1 Then 
				m3t.m1.Text = CStr(nombrechiffre) & " x"
				m3t.m2.Text = CStr(nombrechiffre) & " x"
				If trd1 = 1 Then 
					m3t.m3.Text = CStr(nombrechiffre) & " x"
					m3t.m4.Text = CStr(nombrechiffre) & " x"
				End If
				If trh1 = 1 Then 
					m3t.m5.Text = CStr(nombrechiffre) & " x"
					m3t.m6.Text = CStr(nombrechiffre) & " x"
				End If
			End If
		End If
		
		' Attempt 2 runs only when no right-side snap happened. It uses the same target scan, but
		' the piece must land near target.Left - 30, the target's g edge must be colour 2 or 4,
		' and gauche is set to 1 on success.
		If trg1 = 0 Then 
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Me.Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & VB.Mid(triangle, 9, 12) & "g"
								couleur_triangle()
								' For example, a target at Left 100 gives a snap point of 70, so a
								' piece at Left 62 (difference -8) is accepted and moved to 70.
								If triangle32_3.Top - ctrl.Top <= 10 And triangle32_3.Top - ctrl.Top >= -10 And triangle32_3.Left - (ctrl.Left - 30) <= 10 And triangle32_3.Left - (ctrl.Left - 30) >= -10 Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & VB.Mid(triangle, 9, 12) & "g"
										chiffrage()
										chiffre2g = chiffreg
										triangle32_3.Top = ctrl.Top
										triangle32_3.Left = ctrl.Left - 30
										triangle32_3.Enabled = False
										trg2 = 1
										gauche = 1
									Else
										triangle32_3.Top = triangle32_2.Top
										triangle32_3.Left = triangle32_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			' Left neighbour: a placed triangle exactly 30 pixels further left with a d edge of
			' colour 1 or 4 supplies chiffre3d for the second row.
			If trg2 = 1 Then 
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Me.Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & VB.Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle32_3.Left - 30 = ctrl2.Left And triangle32_3.Top = ctrl2.Top Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & VB.Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
										Else
											triangle32_3.Top = triangle32_2.Top
											triangle32_3.Left = triangle32_2.Left
											triangle32_3.Enabled = True
											
											Exit Sub
										End If
										
									End If
								End If
							End If
						Next ctrl2
					Next d
				Next c
			End If
			
			' The below check matches attempt 1 but feeds trh2, again writing chiffre4h.
			If trg2 = 1 Then 
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Me.Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & VB.Mid(triangle3, 9, 12) & "h"
									couleur_triangle()
									If triangle32_3.Top + 53 = ctrl3.Top And triangle32_3.Left = ctrl3.Left Then
										If couleur = 3 Or couleur = 4 Then
											chiffre = "coul" & VB.Mid(triangle3, 9, 12) & "h"
											chiffrage()
											chiffre4h = chiffreh
											trh2 = 1
										Else
											triangle32_3.Top = triangle32_2.Top
											triangle32_3.Left = triangle32_2.Left
											triangle32_3.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If
			
			' The same overlap guard as after attempt 1, now applied to wherever attempt 2 left
			' the piece.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Me.Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle32_3.Top = ctrl4.Top And triangle32_3.Left = ctrl4.Left And ctrl4.Name <> "triangle32_3" Then
									triangle32_3.Enabled = True
									triangle32_3.Top = triangle32_2.Top
									triangle32_3.Left = triangle32_2.Left
									triangle32_3.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h
			
			' The first row pairs the target's g number chiffre2g with the piece's d number
			' chiffre1d.
			If trg2 = 1 Then 
				m5t = New calculseul
				m5t.Show()
				
				If operation = 1 Then 
					m5t.chiffre1.Text = CStr(chiffre2g)
					m5t.chiffre2.Text = CStr(chiffre1d)
					m5t.signe1.Text = "+"
					
				ElseIf operation = 2 Then 
					If chiffre2g > chiffre1d Then 
						m5t.chiffre1.Text = CStr(chiffre2g)
						m5t.chiffre2.Text = CStr(chiffre1d)
					Else 
						m5t.chiffre1.Text = CStr(chiffre1d)
						m5t.chiffre2.Text = CStr(chiffre2g)
					End If
					m5t.signe1.Text = "-"
					
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then 
						m5t.chiffre1.Text = CStr(chiffre2g)
						m5t.chiffre2.Text = CStr(chiffre1d)
					Else 
						m5t.chiffre1.Text = CStr(chiffre1d)
						m5t.chiffre2.Text = CStr(chiffre2g)
					End If
					m5t.signe1.Text = "x"
					
				ElseIf operation = 4 Then 
					If chiffre2g > chiffre1d Then 
						m5t.chiffre1.Text = CStr(chiffre2g)
						m5t.chiffre2.Text = CStr(chiffre1d)
					Else 
						m5t.chiffre1.Text = CStr(chiffre1d)
						m5t.chiffre2.Text = CStr(chiffre2g)
					End If
					m5t.signe1.Text = ":"
					
				End If
				
				' The second row pairs the left neighbour's chiffre3d with the piece's g number
				' chiffre1g.
				If trd2 = 1 Then 
					If operation = 1 Then 
						m5t.chiffre3.Text = CStr(chiffre3d)
						m5t.chiffre4.Text = CStr(chiffre1g)
						m5t.signe2.Text = "+"
						
					ElseIf operation = 2 Then 
						If chiffre3d > chiffre1g Then 
							m5t.chiffre3.Text = CStr(chiffre3d)
							m5t.chiffre4.Text = CStr(chiffre1g)
						Else 
							m5t.chiffre3.Text = CStr(chiffre1g)
							m5t.chiffre4.Text = CStr(chiffre3d)
						End If
						m5t.signe2.Text = "-"
						
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then 
							m5t.chiffre3.Text = CStr(chiffre3d)
							m5t.chiffre4.Text = CStr(chiffre1g)
						Else 
							m5t.chiffre3.Text = CStr(chiffre1g)
							m5t.chiffre4.Text = CStr(chiffre3d)
						End If
						m5t.signe2.Text = "x"
						
					ElseIf operation = 4 Then 
						If chiffre3d > chiffre1g Then 
							m5t.chiffre3.Text = CStr(chiffre3d)
							m5t.chiffre4.Text = CStr(chiffre1g)
						Else 
							m5t.chiffre3.Text = CStr(chiffre1g)
							m5t.chiffre4.Text = CStr(chiffre3d)
						End If
						m5t.signe2.Text = ":"
						
					End If
				End If
				
				If trh2 = 1 Then 
					If operation = 1 Then 
						m5t.chiffre5.Text = CStr(chiffre4h)
						m5t.chiffre6.Text = CStr(chiffre1b)
						m5t.signe3.Text = "+"
						
					ElseIf operation = 2 Then 
						If chiffre4h > chiffre1b Then 
							m5t.chiffre5.Text = CStr(chiffre4h)
							m5t.chiffre6.Text = CStr(chiffre1b)
						Else 
							m5t.chiffre5.Text = CStr(chiffre1b)
							m5t.chiffre6.Text = CStr(chiffre4h)
						End If
						m5t.signe3.Text = "-"
						
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then 
							m5t.chiffre5.Text = CStr(chiffre4h)
							m5t.chiffre6.Text = CStr(chiffre1b)
						Else 
							m5t.chiffre5.Text = CStr(chiffre1b)
							m5t.chiffre6.Text = CStr(chiffre4h)
						End If
						m5t.signe3.Text = "x"
						
					ElseIf operation = 4 Then 
						If chiffre4h > chiffre1b Then 
							m5t.chiffre5.Text = CStr(chiffre4h)
							m5t.chiffre6.Text = CStr(chiffre1b)
						Else 
							m5t.chiffre5.Text = CStr(chiffre1b)
							m5t.chiffre6.Text = CStr(chiffre4h)
						End If
						m5t.signe3.Text = ":"
						
					End If
					
				End If
				' Missing rows are blanked and disabled exactly as for the m3t form.
				If trd2 = 0 Then 
					m5t.chiffre3.Text = "/"
					m5t.chiffre4.Text = "/"
					m5t.resultat2.Text = "/"
					m5t.resultat2.Enabled = False
					
				End If
				If trh2 = 0 Then 
					m5t.chiffre5.Text = "/"
					m5t.chiffre6.Text = "/"
					m5t.resultat3.Text = "/"
					m5t.resultat3.Enabled = False
				End If
				If trd2 = 0 And trh2 = 0 Then 
					m5t.total.Text = "/"
					m5t.total.Enabled = False
				End If
				' The operand labels are prefixed under the same chiffremultiple rule used for the
				' m3t form.
				If chiffremultiple = 1 Then 
					m5t.m1.Text = CStr(nombrechiffre) & " x"
					m5t.m2.Text = CStr(nombrechiffre) & " x"
					If trd2 = 1 Then 
						m5t.m3.Text = CStr(nombrechiffre) & " x"
						m5t.m4.Text = CStr(nombrechiffre) & " x"
					End If
					If trh2 = 1 Then 
						m5t.m5.Text = CStr(nombrechiffre) & " x"
						m5t.m6.Text = CStr(nombrechiffre) & " x"
					End If
				End If
			End If
		End If
		
		' Attempt 3 runs only when neither side snap happened, and the piece goes above a target.
		' The window centres on target.Top - 53 and target.Left, so a target at Top 300 accepts
		' piece tops from 237 to 257. The target's h edge must be colour 3 or 4.
		If trg1 = 0 And trg2 = 0 Then 
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & a & "_" & b
					For Each ctrl In Me.Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & VB.Mid(triangle, 9, 12) & "h"
								couleur_triangle()
								If triangle32_3.Top - ctrl.Top + 53 <= 10 And triangle32_3.Top - ctrl.Top + 53 >= -10 And triangle32_3.Left - ctrl.Left <= 10 And triangle32_3.Left - ctrl.Left >= -10 Then
									If couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & VB.Mid(triangle, 9, 12) & "h"
										chiffrage()
										chiffre2h = chiffreh
										triangle32_3.Top = ctrl.Top - 53
										triangle32_3.Left = ctrl.Left
										triangle32_3.Enabled = False
										trg3 = 1

									Else
										triangle32_3.Top = triangle32_2.Top
										triangle32_3.Left = triangle32_2.Left
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl
				Next b
			Next a
			' From the raised position, a placed triangle 30 pixels to the left with a d edge of
			' colour 1 or 4 supplies chiffre3d and sets trd3.
			If trg3 = 1 Then 
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & c & "_" & d
						For Each ctrl2 In Me.Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & VB.Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle32_3.Left - 30 = ctrl2.Left And triangle32_3.Top = ctrl2.Top Then
										If couleur = 1 Or couleur = 4 Then
											chiffre = "coul" & VB.Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
										Else
											triangle32_3.Top = triangle32_2.Top
											triangle32_3.Left = triangle32_2.Left
											triangle32_3.Enabled = True
											Exit Sub
										End If
										
									End If
								End If
							End If
						Next ctrl2
					Next d
				Next c
			End If
			
			' A placed triangle 30 pixels to the right with a g edge of colour 2 or 4 also sets
			' trd3 and writes chiffre3g.
			If trg3 = 1 Then 
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & f & "_" & g
						For Each ctrl3 In Me.Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & VB.Mid(triangle3, 9, 12) & "g"
									couleur_triangle()
									If triangle32_3.Left + 30 = ctrl3.Left And triangle32_3.Top = ctrl3.Top Then
										If couleur = 2 Or couleur = 4 Then
											chiffre = "coul" & VB.Mid(triangle2, 9, 12) & "g"
											chiffrage()
											chiffre3g = chiffreg
											trd3 = 1
										Else
											triangle32_3.Top = triangle32_2.Top
											triangle32_3.Left = triangle32_2.Left
											triangle32_3.Enabled = True
											Exit Sub
										End If
									End If
								End If
							End If
						Next ctrl3
					Next g
				Next f
			End If
			
			' The overlap guard again, checking the raised position.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & h & "_" & i
					For Each ctrl4 In Me.Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle32_3.Top = ctrl4.Top And triangle32_3.Left = ctrl4.Left And ctrl4.Name <> "triangle32_3" Then
									triangle32_3.Enabled = True
									triangle32_3.Top = triangle32_2.Top
									triangle32_3.Left = triangle32_2.Left
									triangle32_3.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next ctrl4
				Next i
			Next h
			
			' The first row pairs the target's h number chiffre2h with the piece's b number
			' chiffre1b. The second row, when trd3 is set, pairs chiffre3d with chiffre1g.
			If trg3 = 1 Then 
				m7t = New calculseul
				m7t.Show()
				
				If operation = 1 Then 
					m7t.chiffre1.Text = CStr(chiffre2h)
					m7t.chiffre2.Text = CStr(chiffre1b)
					m7t.signe1.Text = "+"
					
				ElseIf operation = 2 Then 
					If chiffre2h > chiffre1b Then 
						m7t.chiffre1.Text = CStr(chiffre2h)
						m7t.chiffre2.Text = CStr(chiffre1b)
					Else 
						m7t.chiffre1.Text = CStr(chiffre1b)
						m7t.chiffre2.Text = CStr(chiffre2h)
					End If
					m7t.signe1.Text = "-"
					
				ElseIf operation = 3 Then 
					Randomize()
					mul = Int(2 * Rnd() + 1)
					If mul = 1 Then 
						m7t.chiffre1.Text = CStr(chiffre2h)
						m7t.chiffre2.Text = CStr(chiffre1b)
					Else 
						m7t.chiffre1.Text = CStr(chiffre1b)
						m7t.chiffre2.Text = CStr(chiffre2h)
					End If
					m7t.signe1.Text = "x"
					
				ElseIf operation = 4 Then 
					If chiffre2h > chiffre1b Then 
						m7t.chiffre1.Text = CStr(chiffre2h)
						m7t.chiffre2.Text = CStr(chiffre1b)
					Else 
						m7t.chiffre1.Text = CStr(chiffre1b)
						m7t.chiffre2.Text = CStr(chiffre2h)
					End If
					m7t.signe1.Text = ":"
					
				End If
				
				If trd3 = 1 Then 
					If operation = 1 Then 
						m7t.chiffre3.Text = CStr(chiffre3d)
						m7t.chiffre4.Text = CStr(chiffre1g)
						m7t.signe2.Text = "+"
						
					ElseIf operation = 2 Then 
						If chiffre3d > chiffre1g Then 
							m7t.chiffre3.Text = CStr(chiffre3d)
							m7t.chiffre4.Text = CStr(chiffre1g)
						Else 
							m7t.chiffre3.Text = CStr(chiffre1g)
							m7t.chiffre4.Text = CStr(chiffre3d)
							
						End If
						m7t.signe2.Text = "-"
						
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then 
							m7t.chiffre3.Text = CStr(chiffre3d)
							m7t.chiffre4.Text = CStr(chiffre1g)
						Else 
							m7t.chiffre3.Text = CStr(chiffre1g)
							m7t.chiffre4.Text = CStr(chiffre3d)
						End If
						m7t.signe2.Text = "x"
						
					ElseIf operation = 4 Then 
						If chiffre3d > chiffre1g Then 
							m7t.chiffre3.Text = CStr(chiffre3d)
							m7t.chiffre4.Text = CStr(chiffre1g)
						Else 
							m7t.chiffre3.Text = CStr(chiffre1g)
							m7t.chiffre4.Text = CStr(chiffre3d)
						End If
						m7t.signe2.Text = ":"
						
					End If
				End If
				
				If trh3 = 1 Then 
					If operation = 1 Then 
						m7t.chiffre5.Text = CStr(chiffre4h)
						m7t.chiffre6.Text = CStr(chiffre1b)
						m7t.signe3.Text = "+"
						
					ElseIf operation = 2 Then 
						If chiffre4h > chiffre1b Then 
							m7t.chiffre5.Text = CStr(chiffre4h)
							m7t.chiffre6.Text = CStr(chiffre1b)
						Else 
							m7t.chiffre5.Text = CStr(chiffre1b)
							m7t.chiffre6.Text = CStr(chiffre4h)
						End If
						m7t.signe3.Text = "-"
						
					ElseIf operation = 3 Then 
						Randomize()
						mul = Int(2 * Rnd() + 1)
						If mul = 1 Then 
							m7t.chiffre5.Text = CStr(chiffre4h)
							m7t.chiffre6.Text = CStr(chiffre1b)
						Else 
							m7t.chiffre5.Text = CStr(chiffre1b)
							m7t.chiffre6.Text = CStr(chiffre4h)
						End If
						m7t.signe3.Text = "x"
						
					ElseIf operation = 4 Then 
						If chiffre4h > chiffre1b Then 
							m7t.chiffre5.Text = CStr(chiffre4h)
							m7t.chiffre6.Text = CStr(chiffre1b)
						Else 
							m7t.chiffre5.Text = CStr(chiffre1b)
							m7t.chiffre6.Text = CStr(chiffre4h)
						End If
						m7t.signe3.Text = ":"
						
					End If
					
				End If
				' Rows without a neighbour are blanked and disabled as in the other two forms.
				If trd3 = 0 Then 
					m7t.chiffre3.Text = "/"
					m7t.chiffre4.Text = "/"
					m7t.resultat2.Text = "/"
					m7t.resultat2.Enabled = False
					
				End If
				If trh3 = 0 Then 
					m7t.chiffre5.Text = "/"
					m7t.chiffre6.Text = "/"
					m7t.resultat3.Text = "/"
					m7t.resultat3.Enabled = False
				End If
				If trd3 = 0 And trh3 = 0 Then 
					m7t.total.Text = "/"
					m7t.total.Enabled = False
				End If
				' The operand labels are prefixed under the same chiffremultiple rule as the other
				' forms.
				If chiffremultiple = 1 Then 
					m7t.m1.Text = CStr(nombrechiffre) & " x"
					m7t.m2.Text = CStr(nombrechiffre) & " x"
					If trd3 = 1 Then 
						m7t.m3.Text = CStr(nombrechiffre) & " x"
						m7t.m4.Text = CStr(nombrechiffre) & " x"
					End If
					If trh3 = 1 Then 
						m7t.m5.Text = CStr(nombrechiffre) & " x"
						m7t.m6.Text = CStr(nombrechiffre) & " x"
						
					End If
				End If
			End If
			
		End If
		' Any successful snap counts one more placed piece and shows the running total in
		' compteur. Rejected drops have already exited and never reach this point.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then 
			compteurtriangle = compteurtriangle + 1
			compteur.Text = CStr(compteurtriangle)
		End If
		
		' A drop that matched no target in any of the three attempts returns the piece to
		' triangle32_2's position.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then 
			triangle32_3.Top = triangle32_2.Top
			triangle32_3.Left = triangle32_2.Left
		End If
	End Sub
End Class
