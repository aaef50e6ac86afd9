' Handles the release of triangle55_1, a piece whose left, right and bottom edges carry the
' numbers 1, 8 and 5, by trying to snap it beside a piece already fixed in Panel1. It tries three
' anchors in turn: a piece to its left, then one to its right, then one below it, each within 10
' pixels of the snap spot and with an edge colour that the couleur value accepts. Once snapped, it
' checks the other neighbours at exact offsets and cancels the drop on a wrong colour or an
' overlap. It then opens a calculseul form with one arithmetic row per touching edge, built from
' the shared operation, chiffre and nombrechiffre fields. Every rejection, and a drop that finds
' no anchor, puts the piece back at triangle55_2's position, while a success raises the
' placed-piece counter.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class seul
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Runs on every mouse release over triangle55_1; e.button is 1 for the left button and 2 for
	''' the right button.
	''' </summary>
	Private Sub triangle55_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_1.MouseUpEvent
		' The right button swaps the visible control to triangle55_2. The handler leaves here, so
		' the placement checks below do not run for the right button.
		If e.button = 2 Then
			triangle55_1.Visible = False
			triangle55_2.Visible = True
			triangle55_2.BringToFront()
			Exit Sub
		End If
		' Only the left button clears the drag state, but any button other than the right one
		' still runs the placement checks below.
		If e.button = 1 Then _mouseDown = False
		
		' Flags for the three attempts: trgN marks that attempt N found its anchor, trdN a side
		' neighbour and trhN a neighbour below. Together they decide which rows of the form are
		' filled and whether the counter moves, so all must start at 0 on each release.
		trg1 = 0
		trd1 = 0
		trh1 = 0
		
		trg2 = 0
		trd2 = 0
		trh2 = 0
		
		trg3 = 0
		trd3 = 0
		trh3 = 0
		
		' These are the numbers on this piece's left (g), right (d) and bottom (b) edges. Each one
		' is paired with the number on the touching edge of a neighbour when the form is filled.
		chiffre1g = 1
		chiffre1d = 8
		chiffre1b = 5
		
		' Attempt 1 looks for an anchor to the left. It builds the names triangle1_2 to
		' triangle61_6 with even suffixes only, 183 names in all, and compares each against every
		' control in Panel1.
		For a = 1 To 61
			For b = 2 To 6 Step 2
				triangle = "triangle" & CStr(a) & "_" & CStr(b)
				For Each ctrl In Panel1.Controls
					If ctrl.Name = triangle Then
						' Only disabled controls count, since this handler marks a placed piece by
						' disabling it. A control also counts only if its Top is above socle1.Top
						' minus triangle1_1.Height.
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
							' Mid from character 9 drops the eight-letter prefix "triangle", so
							' triangle12_4 gives coul12_4d. couleur_triangle is called with
							' couleur1 set, and its outcome is read from couleur on the next
							' lines.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()
                            ' The snap target is 30 pixels right of the anchor on the same row.
                            ' Example: an anchor at Top 100, Left 200 and a drop at Top 106, Left
                            ' 236 give differences of 6 and 6, both within ±10, so the piece lands
                            ' at Top 100, Left 230.
                            If triangle55_1.Top - ctrl.Top <= 10 And triangle55_1.Top - ctrl.Top >= -10 And triangle55_1.Left - (ctrl.Left + 30) <= 10 And triangle55_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any colour from 1 to 4 is accepted on the anchor's d edge. Any
                                ' other colour on a nearby anchor rejects the whole drop at once,
                                ' even if a later control in the scan would have matched.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is called with chiffre set to the same edge key,
                                    ' and the edge number is taken from chiffred. It is copied at
                                    ' once because the next chiffrage call reuses the shared
                                    ' fields.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle55_1.Top = ctrl.Top
                                    triangle55_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, and every later
                                    ' rejection re-enables it. After the snap, the remaining
                                    ' controls in the scan are compared against the new, exact
                                    ' position.
                                    triangle55_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' This rejection needs no re-enable, because the piece has not
                                    ' been disabled yet.
                                    triangle55_1.Top = triangle55_2.Top
                                    triangle55_1.Left = triangle55_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
					End If
				Next
			Next b
		Next a
        ' This checks for a right neighbour. The match must be exact, 30 pixels right on the same
        ' Top, because the piece is already aligned to the grid by the snap.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle55_1.Left + 30 = ctrl2.Left And triangle55_1.Top = ctrl2.Top Then
                                    ' Only colours 3 and 4 are accepted on the neighbour's g edge.
                                    ' Its number becomes chiffre3g and pairs with chiffre1d in row
                                    ' 2.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A wrong colour on a touching neighbour undoes the snap:
                                        ' the position goes back to triangle55_2's and Enabled is
                                        ' restored. The counter stays unchanged because the
                                        ' handler ends here.
                                        triangle55_1.Top = triangle55_2.Top
                                        triangle55_1.Left = triangle55_2.Left
                                        triangle55_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next d
            Next c
        End If
        ' This checks for a neighbour below: the same Left and a Top exactly 53 greater. Its h
        ' edge must be colour 2 or 4, and its number becomes chiffre4h, which pairs with chiffre1b
        ' in row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle55_1.Top + 53 = ctrl3.Top And triangle55_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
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
                Next g
            Next f
        End If
        ' Any disabled piece with suffix 1, 3 or 5 at exactly the same spot cancels the drop.
        ' triangle55_1 is excluded by name because the snap has just disabled it, and with suffix
        ' 1 it would otherwise match itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle55_1.Top = ctrl4.Top And triangle55_1.Left = ctrl4.Left And ctrl4.Name <> "triangle55_1" Then
                                triangle55_1.Enabled = True
                                triangle55_1.Top = triangle55_2.Top
                                triangle55_1.Left = triangle55_2.Left
                                triangle55_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next i
        Next h
		' Builds the form for attempt 1. Row 1 pairs the left anchor's number with chiffre1g, and
		' rows 2 and 3 are filled only when the matching neighbour flag is set. The operation
		' value picks the sign: 1 gives "+", 2 "-", 3 "x" and 4 ":".
		If trg1 = 1 Then
			' A new calculseul form is created and shown on every successful placement; this
			' handler never closes earlier ones.
			Dim calculseul1 As New calculseul
			calculseul1.Show()
			Timer2.Enabled = True
            valide.Text = "1"
			If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
			ElseIf operation = 2 Then 
                ' For subtraction the larger number goes first, so 3 and 1 read as 3 - 1. On a tie
                ' the Else branch puts chiffre1g first, which shows the same pair either way.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
			ElseIf operation = 3 Then 
				VB.Randomize()
				' Rnd returns a value in [0, 1), so Int(2 * Rnd + 1) is 1 or 2. For example, Rnd
				' 0.7 gives 2.4, truncated to 2, which puts chiffre1g first. Randomize reseeds
				' from the system timer before each draw.
				mul = Int((2 * VB.Rnd) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the pair the same way as subtraction, with the larger number
                ' first.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
			End If
			' Row 2 uses the right neighbour's number with this piece's right-edge number, and
			' follows the same ordering rules per operation as row 1.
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
                    VB.Randomize()
                    mul = Int((2 * VB.Rnd) + 1)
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
			' Row 3 uses the number of the neighbour below with this piece's bottom-edge number,
			' ordered the same way.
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
					VB.Randomize()
                    mul = Int((2 * VB.Rnd) + 1)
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
			' Without a right neighbour, both operands and the result box show "/", and the result
			' box is disabled so no answer can be typed there.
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
			' The total is blanked only when both extra rows are absent, leaving a single-row
			' calculation.
			If trd1 = 0 And trh1 = 0 Then 
				calculseul1.total.Text = "/"
				calculseul1.total.Enabled = False
			End If
			' When chiffremultiple is 1, each shown operand label gets nombrechiffre followed by "
			' x". Rows 2 and 3 get it only when they are in use, so the "/" rows keep empty
			' labels.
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
		
		' Attempt 2 runs only when no left anchor was found and looks for an anchor to the right.
		' The piece snaps 30 pixels left of that anchor, whose g edge must be colour 3 or 4; its
		' number becomes chiffre2g and pairs with chiffre1d.
		If trg1 = 0 Then 
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & CStr(a) & "_" & CStr(b)
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
								couleur_triangle()
                                ' Example: an anchor at Top 100, Left 230 and a drop at Top 95,
                                ' Left 195 give -5 and 195 - 200 = -5, so the piece snaps to Top
                                ' 100, Left 200.
                                If triangle55_1.Top - ctrl.Top <= 10 And triangle55_1.Top - ctrl.Top >= -10 And triangle55_1.Left - (ctrl.Left - 30) <= 10 And triangle55_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle55_1.Top = ctrl.Top
                                        triangle55_1.Left = ctrl.Left - 30
                                        triangle55_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' A nearby anchor with a wrong colour sends the piece back
                                        ' before it is disabled, so no re-enable is needed.
                                        triangle55_1.Top = triangle55_2.Top
                                        triangle55_1.Left = triangle55_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
						End If
					Next
				Next b
			Next a
			' This checks for a left neighbour in attempt 2, exactly 30 pixels left on the same
			' Top. Any colour from 1 to 4 on its d edge is accepted, and its number becomes
			' chiffre3d for row 2.
			If trg2 = 1 Then 
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle55_1.Left - 30 = ctrl2.Left And triangle55_1.Top = ctrl2.Top Then
										If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd2 = 1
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
					Next d
				Next c
			End If
			' The neighbour below follows the same rule as in attempt 1: a Top exactly 53 greater,
			' the same Left, and colour 2 or 4.
			If trg2 = 1 Then 
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
									couleur_triangle()
									If triangle55_1.Top + 53 = ctrl3.Top And triangle55_1.Left = ctrl3.Left Then
										If couleur = 2 Or couleur = 4 Then 
											chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
											chiffrage()
											chiffre4h = chiffreh
											trh2 = 1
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
					Next g
				Next f
			End If
			' The overlap rejection runs again because this attempt may have moved and disabled
			' the piece.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle55_1.Top = ctrl4.Top And triangle55_1.Left = ctrl4.Left And ctrl4.Name <> "triangle55_1" Then
									triangle55_1.Enabled = True
									triangle55_1.Top = triangle55_2.Top
									triangle55_1.Left = triangle55_2.Left
									triangle55_1.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next
				Next i
			Next h
			' Inside this block the local named calculseul hides the form type. Row 1 pairs
			' chiffre2g with chiffre1d, row 2 chiffre3d with chiffre1g, and row 3 chiffre4h with
			' chiffre1b.
			If trg2 = 1 Then 
                Dim calculseul As New calculseul
                calculseul.Show()
				Timer2.Enabled = True
				valide.Text = "1"
				If operation = 1 Then 
					calculseul.chiffre1.Text = chiffre2g
					calculseul.chiffre2.Text = chiffre1d
					calculseul.signe1.Text = "+"
				ElseIf operation = 2 Then
                    ' The pair is ordered larger first for subtraction; for example chiffre2g 10
                    ' against 8 reads 10 - 8.
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    VB.Randomize()
                    mul = Int((2 * VB.Rnd) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If
				If trd2 = 1 Then 
					If operation = 1 Then 
						calculseul.chiffre3.Text = chiffre3d
						calculseul.chiffre4.Text = chiffre1g
						calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        VB.Randomize()
                        mul = Int((2 * VB.Rnd) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
				End If
				If trh2 = 1 Then 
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
						VB.Randomize()
                        mul = Int((2 * VB.Rnd) + 1)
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
				' Rows without a neighbour are blanked with "/" and their result boxes disabled,
				' the same as in attempt 1.
				If trd2 = 0 Then 
					calculseul.chiffre3.Text = "/"
					calculseul.chiffre4.Text = "/"
					calculseul.resultat2.Text = "/"
					calculseul.resultat2.Enabled = False
				End If
				If trh2 = 0 Then 
					calculseul.chiffre5.Text = "/"
					calculseul.chiffre6.Text = "/"
					calculseul.resultat3.Text = "/"
					calculseul.resultat3.Enabled = False
				End If
				If trd2 = 0 And trh2 = 0 Then 
					calculseul.total.Text = "/"
					calculseul.total.Enabled = False
				End If
				If chiffremultiple = 1 Then 
					calculseul.m1.Text = nombrechiffre & " x"
					calculseul.m2.Text = nombrechiffre & " x"
					If trd2 = 1 Then 
						calculseul.m3.Text = nombrechiffre & " x"
						calculseul.m4.Text = nombrechiffre & " x"
					End If
					If trh2 = 1 Then 
						calculseul.m5.Text = nombrechiffre & " x"
						calculseul.m6.Text = nombrechiffre & " x"
					End If
				End If
			End If
		End If
		
		' Attempt 3 runs only when neither side anchor matched and looks for an anchor below. The
		' piece's Top must be within 10 of the anchor's Top minus 53, and its Left within 10 of
		' the anchor's Left.
		If trg1 = 0 And trg2 = 0 Then 
			For a = 1 To 61
				For b = 2 To 6 Step 2
					triangle = "triangle" & CStr(a) & "_" & CStr(b)
					For Each ctrl In Panel1.Controls
						If ctrl.Name = triangle Then
							If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
								couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
								couleur_triangle()
                                ' Example: an anchor at Top 200, Left 100 and a drop at Top 150,
                                ' Left 95 give 150 - 200 + 53 = 3 and -5, so the piece snaps to
                                ' Top 147, Left 100.
                                If triangle55_1.Top - ctrl.Top + 53 <= 10 And triangle55_1.Top - ctrl.Top + 53 >= -10 And triangle55_1.Left - ctrl.Left <= 10 And triangle55_1.Left - ctrl.Left >= -10 Then
                                    ' The anchor's h edge must be colour 2 or 4, the same rule as
                                    ' for a neighbour below in the other attempts. Its number
                                    ' becomes chiffre2h and pairs with chiffre1b in row 1.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle55_1.Top = ctrl.Top - 53
                                        triangle55_1.Left = ctrl.Left
                                        triangle55_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle55_1.Top = triangle55_2.Top
                                        triangle55_1.Left = triangle55_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
						End If
					Next
				Next b
			Next a
			' This checks for a left neighbour in attempt 3, exactly 30 pixels left on the same
			' Top. Any colour from 1 to 4 on its d edge is accepted, giving chiffre3d and setting
			' trd3.
			If trg3 = 1 Then 
				For c = 1 To 61
					For d = 2 To 6 Step 2
						triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
						For Each ctrl2 In Panel1.Controls
							If ctrl2.Name = triangle2 Then
								If ctrl2.Enabled = False Then
									couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
									couleur_triangle()
									If triangle55_1.Left - 30 = ctrl2.Left And triangle55_1.Top = ctrl2.Top Then
										If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 
											chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
											chiffrage()
											chiffre3d = chiffred
											trd3 = 1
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
					Next d
				Next c
			End If
			' A right neighbour, exactly 30 pixels right with colour 3 or 4 on its g edge, stores
			' chiffre3g and sets the same trd3 flag as the left neighbour.
			If trg3 = 1 Then 
				For f = 1 To 61
					For g = 2 To 6 Step 2
						triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
						For Each ctrl3 In Panel1.Controls
							If ctrl3.Name = triangle3 Then
								If ctrl3.Enabled = False Then
									couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
									couleur_triangle()
									If triangle55_1.Left + 30 = ctrl3.Left And triangle55_1.Top = ctrl3.Top Then
										If couleur = 3 Or couleur = 4 Then 
											chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
											chiffrage()
											chiffre3g = chiffreg
											trd3 = 1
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
					Next g
				Next f
			End If
			' The overlap rejection runs a third time after this attempt's snap, with the same
			' exact-position rule.
			For h = 1 To 61
				For i = 1 To 5 Step 2
					triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
					For Each ctrl4 In Panel1.Controls
						If ctrl4.Name = triangle4 Then
							If ctrl4.Enabled = False Then
								If triangle55_1.Top = ctrl4.Top And triangle55_1.Left = ctrl4.Left And ctrl4.Name <> "triangle55_1" Then
									triangle55_1.Enabled = True
									triangle55_1.Top = triangle55_2.Top
									triangle55_1.Left = triangle55_2.Left
									triangle55_1.Enabled = True
									Exit Sub
								End If
							End If
						End If
					Next
				Next i
			Next h
			' Row 1 pairs chiffre2h with chiffre1b. Row 2, when trd3 is set, is built from
			' chiffre3d and chiffre1g.
			If trg3 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
				Timer2.Enabled = True
				valide.Text = "1"
				If operation = 1 Then 
					calculseul2.chiffre1.Text = chiffre2h
					calculseul2.chiffre2.Text = chiffre1b
					calculseul2.signe1.Text = "+"
				ElseIf operation = 2 Then 
					' Subtraction puts the larger of chiffre2h and chiffre1b first; on a tie
					' chiffre1b comes first.
					If chiffre2h > chiffre1b Then 
						calculseul2.chiffre1.Text = chiffre2h
						calculseul2.chiffre2.Text = chiffre1b
					Else
						calculseul2.chiffre1.Text = chiffre1b
                        calculseul2.chiffre2.Text = chiffre2h
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    VB.Randomize()
                    mul = Int((2 * VB.Rnd) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2h
                        calculseul2.chiffre2.Text = chiffre1b
                    Else
                        calculseul2.chiffre1.Text = chiffre1b
                        calculseul2.chiffre2.Text = chiffre2h
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul2.chiffre1.Text = chiffre2h
                        calculseul2.chiffre2.Text = chiffre1b
                    Else
                        calculseul2.chiffre1.Text = chiffre1b
                        calculseul2.chiffre2.Text = chiffre2h
                    End If
                    calculseul2.signe1.Text = ":"
                End If
				If trd3 = 1 Then 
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
                        VB.Randomize()
                        mul = Int((2 * VB.Rnd) + 1)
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
				If trh3 = 1 Then 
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
                        VB.Randomize()
                        mul = Int((2 * VB.Rnd) + 1)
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
                ' When trd3 is 0, row 2 shows "/" in both operands and the result box, and the
                ' result box is disabled.
                If trd3 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
			End If
		End If
		' The placed-piece count moves only when an attempt snapped and none of the later checks
		' ended the handler early. compteur then shows the new value.
		If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
			compteurtriangle += 1
			compteur.Text = compteurtriangle
		End If
		
		' When no attempt found an anchor, the piece goes back to triangle55_2's position. It is
		' still enabled, because only a snap disables it.
		If trg1 = 0 And trg2 = 0 And trg3 = 0 Then 
			triangle55_1.Top = triangle55_2.Top
			triangle55_1.Left = triangle55_2.Left
		End If
		
	End Sub
End Class
