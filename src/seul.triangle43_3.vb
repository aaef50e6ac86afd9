' Handles the mouse-up that ends a drag of the triangle43_3 piece on Panel1 of the seul form. A
' right click swaps it for triangle43_4. Otherwise the drop is tried against already placed pieces
' in three ways, in order: 30 px to the right of one, 30 px to the left of one, then 53 px above
' one. The first attempt that fits snaps the piece, disables it and checks its other sides against
' exact neighbours, reading values through couleur_triangle and chiffrage via shared form fields.
' A placement opens a new calculseul form with one to three operand pairs and raises the
' placed-piece counter; a rejected colour or an overlap sends the piece back to triangle43_2's
' position.
Imports VB = Microsoft.VisualBasic
Partial Public Class seul
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when the mouse is released over triangle43_3. Apart from the right-button exit, every
    ''' return leaves the piece either snapped to a spot with Enabled False or moved back onto
    ''' triangle43_2's position. The TR flags, chiffre values and couleur are form-level fields
    ''' passed to and from the helper calls, so the order of the steps below matters.
    ''' </summary>
    Private Sub triangle43_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_3.MouseUpEvent
		' The right button hides this piece and brings triangle43_4 to the front. The rest of the
		' handler does not run for the hidden triangle43_3.
		If e.button = 2 Then
			Me.triangle43_3.Visible = False
			Me.triangle43_4.Visible = True
			Me.triangle43_4.BringToFront()
			Exit Sub
		End If
		If e.button = 1 Then
			' _mouseDown is cleared only for the left button; any other button that gets this far
			' leaves it as it was.
			_mouseDown = False
		End If
		' These flags are not declared here, so they are zeroed on every drop. TRGn marks that
		' attempt n snapped the piece; TRDn and TRHn record that the later neighbour checks of
		' that attempt matched.
		TRG1 = 0
		TRD1 = 0
		TRH1 = 0
		TRG2 = 0
		TRD2 = 0
		TRH2 = 0
		TRG3 = 0
		TRD3 = 0
		TRH3 = 0
		' This piece's own values: chiffre1G and chiffre1D are 3 and chiffre1B is 4. They are set
		' before any use and each is paired below with a neighbour's value on the calculseul form.
		chiffre1G = 3
		chiffre1D = 3
		chiffre1B = 4
		' Attempt 1 walks the 183 names triangle1_2 to triangle61_6, using only even second
		' numbers. For each name it looks through every control in Panel1; a name with no control
		' matches nothing.
		For a = 1 To 61 Step 1
			For b = 2 To 6 Step 2
				triangle = "triangle" & a & "_" & b
				' The loop does not stop at a match, so a later candidate that is also in range
				' can re-snap the piece and overwrite chiffre2D.
				For Each ctrl In Me.Panel1.Controls
					If ctrl.Name = triangle Then
						' Only pieces that are already placed (Enabled False) and whose Top is
						' above socle1.Top minus one triangle height are candidates.
						If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
							' Mid(name, 9, 12) drops the 8-character "triangle" prefix, so
							' triangle12_4 gives the key coul12_4d. couleur1 must be set before
							' couleur_triangle() is called, because couleur is read after the
							' call.
							couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
							couleur_triangle()
							' The drop counts when triangle43_3 lies within 10 px in both
							' directions of the spot 30 px right of the candidate. Example:
							' candidate at Top 100, Left 200 gives target Left 230; a drop at Top
							' 95, Left 238 matches (differences 5 and 8), while Left 241 does not
							' (11).
							If triangle43_3.Top - ctrl.Top <= 10 And triangle43_3.Top - ctrl.Top >= -10 And triangle43_3.Left - (ctrl.Left + 30) <= 10 And triangle43_3.Left - (ctrl.Left + 30) >= -10 Then
								' Only couleur 1 or 4 accepts the snap. Any other value rejects
								' the whole drop at once, even if a later candidate would have
								' fitted.
								If couleur = 1 Or couleur = 4 Then
									chiffre = "coul" & Mid(triangle, 9, 12) & "d"
									' chiffre names the key and must be set before chiffrage() is
									' called; chiffreD is read afterwards and kept as chiffre2D.
									chiffrage()
									chiffre2D = chiffreD
									' Snaps to the exact spot and disables the piece. The
									' neighbour checks below compare exact coordinates, so they
									' depend on this snap.
									triangle43_3.Top = ctrl.Top
									triangle43_3.Left = ctrl.Left + 30
									triangle43_3.Enabled = False
									TRG1 = 1
								Else
									' Rejected colour: the piece returns to triangle43_2's
									' position and the handler ends with no form and no counter
									' change. Enabled is not touched on this path.
									triangle43_3.Top = triangle43_2.Top
									triangle43_3.Left = triangle43_2.Left
									Exit Sub
								End If
							End If
						End If
					End If
				Next ctrl
			Next
		Next
		' With the piece snapped, look for a placed piece exactly 30 px to its right at the same
		' Top, using key suffix g.
		If TRG1 = 1 Then
			For c = 1 To 61 Step 1
				For d = 2 To 6 Step 2
					triangle2 = "triangle" & c & "_" & d
					For Each ctrl2 In Me.Panel1.Controls
						If ctrl2.Name = triangle2 Then
							If ctrl2.Enabled = False Then
								couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
								couleur_triangle()
								If triangle43_3.Left + 30 = ctrl2.Left And triangle43_3.Top = ctrl2.Top Then
									' Any couleur from 1 to 4 accepts this neighbour and stores
									' its value as chiffre3G. Any other value undoes the snap,
									' including the Enabled False set above, and ends the handler.
									If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
										chiffrage()
										chiffre3G = chiffreG
										TRD1 = 1
									Else
										triangle43_3.Top = triangle43_2.Top
										triangle43_3.Left = triangle43_2.Left
										triangle43_3.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl2
				Next
			Next
		End If
		' Bottom neighbour: a placed piece exactly 53 px lower at the same Left, with suffix h.
		' Only couleur 2 or 4 accepts it, and its value goes to chiffre4H.
		If TRG1 = 1 Then
			For f = 1 To 61 Step 1
				For g = 2 To 6 Step 2
					triangle3 = "triangle" & f & "_" & g
					For Each ctrl3 In Me.Panel1.Controls
						If ctrl3.Name = triangle3 Then
							If ctrl3.Enabled = False Then
								couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
								couleur_triangle()
								If triangle43_3.Top + 53 = ctrl3.Top And triangle43_3.Left = ctrl3.Left Then
									If couleur = 2 Or couleur = 4 Then
										chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
										chiffrage()
										chiffre4H = chiffreH
										TRH1 = 1
									Else
										triangle43_3.Top = triangle43_2.Top
										triangle43_3.Left = triangle43_2.Left
										triangle43_3.Enabled = True
										Exit Sub
									End If
								End If
							End If
						End If
					Next ctrl3
				Next
			Next
		End If
		' Overlap check over the odd-numbered names (_1, _3, _5). If another placed piece sits at
		' exactly the same Top and Left, the drop is undone. triangle43_3 is itself in this set
		' and is disabled after a snap, hence the name exclusion. This check runs even when
		' attempt 1 found nothing.
		For h = 1 To 61 Step 1
			For i = 1 To 5 Step 2
				triangle4 = "triangle" & h & "_" & i
				For Each ctrl4 In Me.Panel1.Controls
					If ctrl4.Name = triangle4 Then
						If ctrl4.Enabled = False Then
							If triangle43_3.Top = ctrl4.Top And triangle43_3.Left = ctrl4.Left And ctrl4.Name <> "triangle43_3" Then
								triangle43_3.Enabled = True
								triangle43_3.Top = triangle43_2.Top
								triangle43_3.Left = triangle43_2.Left
								triangle43_3.Enabled = True
								Exit Sub
							End If
						End If
					End If
				Next ctrl4
			Next
		Next
        ' trg1 is the same field as TRG1, because Visual Basic names are not case-sensitive. A new
        ' calculseul form is created and shown for each successful placement, and at the same time
        ' Timer2 is started and valide.Text is set to "1".
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign. 1 "+" keeps the neighbour value first, 2 "-" and 4 ":" put
            ' the larger value first, and 3 "x" picks the order at random. Any other value leaves
            ' chiffre1, chiffre2 and signe1 untouched.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2D
                calculseul1.chiffre2.Text = chiffre1G
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Larger value first: a neighbour value of 2 against chiffre1G 3 fails the test,
                ' so the form shows 3 - 2.
                If chiffre2D > chiffre1G Then
                    calculseul1.chiffre1.Text = chiffre2D
                    calculseul1.chiffre2.Text = chiffre1G
                Else
                    calculseul1.chiffre1.Text = chiffre1G
                    calculseul1.chiffre2.Text = chiffre2D
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd + 1) is always 1 or 2. For Rnd 0.7
                ' the sum is 2.4, Int gives 2, and chiffre1G is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2D
                    calculseul1.chiffre2.Text = chiffre1G
                Else
                    calculseul1.chiffre1.Text = chiffre1G
                    calculseul1.chiffre2.Text = chiffre2D
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2D > chiffre1G Then
                    calculseul1.chiffre1.Text = chiffre2D
                    calculseul1.chiffre2.Text = chiffre1G
                Else
                    calculseul1.chiffre1.Text = chiffre1G
                    calculseul1.chiffre2.Text = chiffre2D
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' The second pair exists only when the neighbour check set TRD1. It pairs chiffre3G
            ' with chiffre1D under the same sign rules.
            If TRD1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3G
                    calculseul1.chiffre4.Text = chiffre1D
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3G > chiffre1D Then
                        calculseul1.chiffre3.Text = chiffre3G
                        calculseul1.chiffre4.Text = chiffre1D
                    Else
                        calculseul1.chiffre3.Text = chiffre1D
                        calculseul1.chiffre4.Text = chiffre3G
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3G
                        calculseul1.chiffre4.Text = chiffre1D
                    Else
                        calculseul1.chiffre3.Text = chiffre1D
                        calculseul1.chiffre4.Text = chiffre3G
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3G > chiffre1D Then
                        calculseul1.chiffre3.Text = chiffre3G
                        calculseul1.chiffre4.Text = chiffre1D
                    Else
                        calculseul1.chiffre3.Text = chiffre1D
                        calculseul1.chiffre4.Text = chiffre3G
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If
            ' The third pair pairs the bottom neighbour's chiffre4H with chiffre1B.
            If TRH1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4H
                    calculseul1.chiffre6.Text = chiffre1B
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4H > chiffre1B Then
                        calculseul1.chiffre5.Text = chiffre4H
                        calculseul1.chiffre6.Text = chiffre1B
                    Else
                        calculseul1.chiffre5.Text = chiffre1B
                        calculseul1.chiffre6.Text = chiffre4H
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4H
                        calculseul1.chiffre6.Text = chiffre1B
                    Else
                        calculseul1.chiffre5.Text = chiffre1B
                        calculseul1.chiffre6.Text = chiffre4H
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4H > chiffre1B Then
                        calculseul1.chiffre5.Text = chiffre4H
                        calculseul1.chiffre6.Text = chiffre1B
                    Else
                        calculseul1.chiffre5.Text = chiffre1B
                        calculseul1.chiffre6.Text = chiffre4H
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' Missing pairs are shown as "/" and their result boxes are disabled. total is
            ' disabled only when both extra pairs are missing.
            If TRD1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If TRH1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            If TRD1 = 0 And TRH1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, labels m1 and m2 get nombrechiffre followed by " x" (for
            ' 2, the text "2 x"). m3/m4 and m5/m6 are set only for pairs that exist.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If TRD1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If TRH1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Attempt 2 runs only when attempt 1 did not snap. It looks for a placed even-numbered
        ' piece whose spot 30 px to its left lies within 10 px of the drop, using key suffix g and
        ' accepting couleur 1 to 4.
        If TRG1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: candidate Left 200 gives target Left 170. A drop at
                                ' Left 162 gives a difference of -8 and matches; a drop at Left
                                ' 158 gives -12 and does not.
                                If triangle43_3.Top - ctrl.Top <= 10 And triangle43_3.Top - ctrl.Top >= -10 And triangle43_3.Left - (ctrl.Left - 30) <= 10 And triangle43_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2G = chiffreG
                                        triangle43_3.Top = ctrl.Top
                                        triangle43_3.Left = ctrl.Left - 30
                                        triangle43_3.Enabled = False
                                        TRG2 = 1
                                        ' gauche is set only on this path and is not read in this
                                        ' handler.
                                        gauche = 1
                                    Else
                                        triangle43_3.Top = triangle43_2.Top
                                        triangle43_3.Left = triangle43_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next
            Next
            ' After the snap, look for a placed piece exactly 30 px to the left at the same Top,
            ' with key suffix d. Only couleur 1 or 4 is accepted, giving chiffre3D.
            If TRG2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The exact equality holds only because the snap set Left and
                                    ' Top to whole offsets of the candidate.
                                    If triangle43_3.Left - 30 = ctrl2.Left And triangle43_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3D = chiffreD
                                            TRD2 = 1
                                        Else
                                            triangle43_3.Top = triangle43_2.Top
                                            triangle43_3.Left = triangle43_2.Left
                                            triangle43_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next
                Next
            End If
            ' Same bottom-neighbour test as in attempt 1. It sets TRH2 and reuses the chiffre4H
            ' field.
            If TRG2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle43_3.Top + 53 = ctrl3.Top And triangle43_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4H = chiffreH
                                            TRH2 = 1
                                        Else
                                            triangle43_3.Top = triangle43_2.Top
                                            triangle43_3.Left = triangle43_2.Left
                                            triangle43_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next
                Next
            End If
            ' The overlap test is repeated because attempt 2 may have moved the piece to a new
            ' spot.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_3.Top = ctrl4.Top And triangle43_3.Left = ctrl4.Left And ctrl4.Name <> "triangle43_3" Then
                                    triangle43_3.Enabled = True
                                    triangle43_3.Top = triangle43_2.Top
                                    triangle43_3.Left = triangle43_2.Left
                                    triangle43_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next
            Next
            ' Result form for attempt 2. The pairs are chiffre2G with chiffre1D, chiffre3D with
            ' chiffre1G, and chiffre4H with chiffre1B, each laid out by the same sign rules as the
            ' first form.
            If TRG2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2G
                    calculseul2.chiffre2.Text = chiffre1D
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2G > chiffre1D Then
                        calculseul2.chiffre1.Text = chiffre2G
                        calculseul2.chiffre2.Text = chiffre1D
                    Else
                        calculseul2.chiffre1.Text = chiffre1D
                        calculseul2.chiffre2.Text = chiffre2G
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' A fresh 1-or-2 draw is made for each pair, so the orders of the pairs are
                    ' independent.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2G
                        calculseul2.chiffre2.Text = chiffre1D
                    Else
                        calculseul2.chiffre1.Text = chiffre1D
                        calculseul2.chiffre2.Text = chiffre2G
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2G > chiffre1D Then
                        calculseul2.chiffre1.Text = chiffre2G
                        calculseul2.chiffre2.Text = chiffre1D
                    Else
                        calculseul2.chiffre1.Text = chiffre1D
                        calculseul2.chiffre2.Text = chiffre2G
                    End If
                    calculseul2.signe1.Text = ":"
                End If
                If TRD2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3D
                        calculseul2.chiffre4.Text = chiffre1G
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3D > chiffre1G Then
                            calculseul2.chiffre3.Text = chiffre3D
                            calculseul2.chiffre4.Text = chiffre1G
                        Else
                            calculseul2.chiffre3.Text = chiffre1G
                            calculseul2.chiffre4.Text = chiffre3D
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3D
                            calculseul2.chiffre4.Text = chiffre1G
                        Else
                            calculseul2.chiffre3.Text = chiffre1G
                            calculseul2.chiffre4.Text = chiffre3D
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3D > chiffre1G Then
                            calculseul2.chiffre3.Text = chiffre3D
                            calculseul2.chiffre4.Text = chiffre1G
                        Else
                            calculseul2.chiffre3.Text = chiffre1G
                            calculseul2.chiffre4.Text = chiffre3D
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                If TRH2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4H
                        calculseul2.chiffre6.Text = chiffre1B
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4H > chiffre1B Then
                            calculseul2.chiffre5.Text = chiffre4H
                            calculseul2.chiffre6.Text = chiffre1B
                        Else
                            calculseul2.chiffre5.Text = chiffre1B
                            calculseul2.chiffre6.Text = chiffre4H
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4H
                            calculseul2.chiffre6.Text = chiffre1B
                        Else
                            calculseul2.chiffre5.Text = chiffre1B
                            calculseul2.chiffre6.Text = chiffre4H
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4H > chiffre1B Then
                            calculseul2.chiffre5.Text = chiffre4H
                            calculseul2.chiffre6.Text = chiffre1B
                        Else
                            calculseul2.chiffre5.Text = chiffre1B
                            calculseul2.chiffre6.Text = chiffre4H
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' Same "/" placeholders and disabling as the first form, driven by TRD2 and TRH2.
                If TRD2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If TRH2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If TRD2 = 0 And TRH2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' Same m-label rule as the first form.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If TRD2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If TRH2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Attempt 3 runs only if neither side attempt snapped. The drop must lie within 10 px of
        ' the spot 53 px above a placed piece, with key suffix h and couleur 2 or 4. Example:
        ' candidate Top 300 gives target Top 247; a drop at Top 252 gives 252 - 300 + 53 = 5 and
        ' matches.
        If TRG1 = 0 And TRG2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle43_3.Top - ctrl.Top + 53 <= 10 And triangle43_3.Top - ctrl.Top + 53 >= -10 And triangle43_3.Left - ctrl.Left <= 10 And triangle43_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2H = chiffreH
                                        ' Snaps 53 px above the candidate at the same Left, the
                                        ' same vertical offset used for bottom neighbours in the
                                        ' other attempts.
                                        triangle43_3.Top = ctrl.Top - 53
                                        triangle43_3.Left = ctrl.Left
                                        triangle43_3.Enabled = False
                                        TRG3 = 1
                                    Else
                                        triangle43_3.Top = triangle43_2.Top
                                        triangle43_3.Left = triangle43_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next
            Next
            ' Neighbour exactly 30 px to the left, suffix d, couleur 1 or 4: fills chiffre3D and
            ' sets TRD3.
            If TRG3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_3.Left - 30 = ctrl2.Left And triangle43_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3D = chiffreD
                                            TRD3 = 1
                                        Else
                                            triangle43_3.Top = triangle43_2.Top
                                            triangle43_3.Left = triangle43_2.Left
                                            triangle43_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next
                Next
            End If
            ' Neighbour exactly 30 px to the right, suffix g, couleur 1 to 4: also sets TRD3 and
            ' stores chiffre3G.
            If TRG3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle43_3.Left + 30 = ctrl3.Left And triangle43_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3G = chiffreG
                                            TRD3 = 1
                                        Else
                                            triangle43_3.Top = triangle43_2.Top
                                            triangle43_3.Left = triangle43_2.Left
                                            triangle43_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next
                Next
            End If
            ' The overlap test is repeated for the spot attempt 3 may have snapped to.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_3.Top = ctrl4.Top And triangle43_3.Left = ctrl4.Left And ctrl4.Name <> "triangle43_3" Then
                                    triangle43_3.Enabled = True
                                    triangle43_3.Top = triangle43_2.Top
                                    triangle43_3.Left = triangle43_2.Left
                                    triangle43_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next
            Next
            ' Result form for attempt 3. The first pair is chiffre2H with chiffre1B; the other
            ' pairs follow TRD3 and TRH3 under the same sign rules as the first form.
            If TRG3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2H
                    calculseul3.chiffre2.Text = chiffre1B
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2H > chiffre1B Then
                        calculseul3.chiffre1.Text = chiffre2H
                        calculseul3.chiffre2.Text = chiffre1B
                    Else
                        calculseul3.chiffre1.Text = chiffre1B
                        calculseul3.chiffre2.Text = chiffre2H
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Same 1-or-2 draw as in the other forms, so either operand may be shown
                    ' first.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2H
                        calculseul3.chiffre2.Text = chiffre1B
                    Else
                        calculseul3.chiffre1.Text = chiffre1B
                        calculseul3.chiffre2.Text = chiffre2H
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2H > chiffre1B Then
                        calculseul3.chiffre1.Text = chiffre2H
                        calculseul3.chiffre2.Text = chiffre1B
                    Else
                        calculseul3.chiffre1.Text = chiffre1B
                        calculseul3.chiffre2.Text = chiffre2H
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                If TRD3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3D
                        calculseul3.chiffre4.Text = chiffre1G
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3D > chiffre1G Then
                            calculseul3.chiffre3.Text = chiffre3D
                            calculseul3.chiffre4.Text = chiffre1G
                        Else
                            calculseul3.chiffre3.Text = chiffre1G
                            calculseul3.chiffre4.Text = chiffre3D
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3D
                            calculseul3.chiffre4.Text = chiffre1G
                        Else
                            calculseul3.chiffre3.Text = chiffre1G
                            calculseul3.chiffre4.Text = chiffre3D
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3D > chiffre1G Then
                            calculseul3.chiffre3.Text = chiffre3D
                            calculseul3.chiffre4.Text = chiffre1G
                        Else
                            calculseul3.chiffre3.Text = chiffre1G
                            calculseul3.chiffre4.Text = chiffre3D
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If
                If TRH3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4H
                        calculseul3.chiffre6.Text = chiffre1B
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4H > chiffre1B Then
                            calculseul3.chiffre5.Text = chiffre4H
                            calculseul3.chiffre6.Text = chiffre1B
                        Else
                            calculseul3.chiffre5.Text = chiffre1B
                            calculseul3.chiffre6.Text = chiffre4H
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4H
                            calculseul3.chiffre6.Text = chiffre1B
                        Else
                            calculseul3.chiffre5.Text = chiffre1B
                            calculseul3.chiffre6.Text = chiffre4H
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4H > chiffre1B Then
                            calculseul3.chiffre5.Text = chiffre4H
                            calculseul3.chiffre6.Text = chiffre1B
                        Else
                            calculseul3.chiffre5.Text = chiffre1B
                            calculseul3.chiffre6.Text = chiffre4H
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If
                ' Placeholders and disabled result boxes for attempt 3, driven by TRD3 and TRH3.
                If TRD3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If TRH3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If TRD3 = 0 And TRH3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' Same m-label rule, applied to the third form.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If TRD3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If TRH3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' A placement adds one to compteurtriangle and shows it in compteur. Rejected drops exit
        ' earlier, so they never reach this count.
        If TRG1 = 1 Or TRG2 = 1 Or TRG3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No attempt snapped, so the piece goes back to triangle43_2's position. No snap disabled
        ' it in this call, so Enabled is left as it is.
        If TRG1 = 0 And TRG2 = 0 And TRG3 = 0 Then
            triangle43_3.Top = triangle43_2.Top
            triangle43_3.Left = triangle43_2.Left
        End If
	End Sub

End Class
