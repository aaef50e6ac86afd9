' Handles the release of the draggable piece triangle26_6 on the board. A right click swaps it for
' triangle26_1. A left-button drop is tried against the placed (disabled) pieces in Panel1: first
' as the right-hand neighbour of one, then as the left-hand neighbour, then as the piece below
' one. Each try snaps the piece into place, checks its other two edges, and can reject the drop on
' a colour mismatch or an overlap. An accepted placement opens a calculseul form with one sum per
' matched edge pair and raises the placed-piece counter.
Option Strict Off
Option Explicit On


Imports System

Imports Microsoft.VisualBasic
Partial Public Class jeua4
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Runs when a mouse button is released over triangle26_6. e.button is 2 for the swap and 1 for
	''' the end of a drag. Colours and numbers are read from couleur and chiffreg, chiffred or
	''' chiffreb right after calls to couleur_triangle and chiffrage. Those calls get their input
	''' through couleur1 and chiffre, so each string must be set before its call.
	''' </summary>
	Private Sub triangle26_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_6.MouseUpEvent
        ' One result form per placement case, and at most one is created per call. The case-2 form
        ' needs trg1 = 0, and the case-3 form needs both trg1 and trg2 to be 0.
        Dim tab As calculseul
		Dim tab2 As calculseul
		Dim tab3 As calculseul
		
		
		' Right button: hide this piece, show triangle26_1 in its place and bring it in front of
		' overlapping controls. No placement logic runs.
		If e.button = 2 Then
			Me.triangle26_6.Visible = False
			Me.triangle26_1.Visible = True
			Me.triangle26_1.BringToFront()
			Exit Sub
		End If
		
		' A left release ends the drag, so _mouseDown is cleared before the drop is judged.
		If e.button = 1 Then
			_mouseDown = False
		End If
		
		' Resets the nine form-level flags for the three cases: 1 (right of a placed piece), 2
		' (left of one) and 3 (below one). trgN marks that the piece was anchored, and trdN and
		' trhN that a second or third edge also matched. Without the reset they would keep their
		' values from an earlier drop.
		trg1 = 0
		trd1 = 0
        trh1 = 0
		trg2 = 0
		trd2 = 0
		trh2 = 0
		trg3 = 0
		trd3 = 0
		trh3 = 0
		' The numbers on this piece's own edges are 8 on the left (g), 4 on the right (d) and 5 on
		' the top (h). Each matched neighbour edge is paired with the own edge it touches. For
		' example, a left neighbour's d edge is paired with chiffre1g = 8.
		chiffre1g = 8
		chiffre1d = 4
		chiffre1h = 5
		
		'Vérifie si le triangle est autour d'un carré fantôme
        For a = 1 To 61
            ' Case 1 anchor search builds every name triangle{a}_{b}, with a from 1 to 61 and b
            ' odd (1, 3, 5). Only odd-numbered pieces can serve as the anchor here.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                ' Each of the 183 names is looked up by scanning all of Panel1.Controls. A name
                ' with no matching control is simply skipped.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. The drop's Top must also
                        ' be less than socle1.Top minus triangle1_1.Height. A drop lower than that
                        ' skips the anchor search of this case.
                        If ctrl.Enabled = False And Me.triangle26_6.Top < Me.socle1.Top - Me.triangle1_1.Height Then

                            ' Mid from position 9 removes the eight letters of "triangle", so
                            ' triangle12_3 gives the key coul12_3d for that piece's right (d)
                            ' edge. The length 12 only caps the suffix.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Snap zone is within 10 pixels either way of the spot 30 pixels right
                            ' of the placed piece at the same Top. For example, ctrl at Left 100,
                            ' Top 50 accepts triangle26_6 at Left 120 to 140 and Top 40 to 60.
                            If Me.triangle26_6.Top - ctrl.Top <= 10 And Me.triangle26_6.Top - ctrl.Top >= -10 And Me.triangle26_6.Left - (ctrl.Left + 30) <= 10 And Me.triangle26_6.Left - (ctrl.Left + 30) >= -10 Then

                                'Ajuste la position du triangle et lances la procédure de chiffrage si le bon triangle est déplacé.

                                If couleur = 2 Or couleur = 4 Then
                                    ' Colour 2 or 4 on the anchor's right edge is accepted.
                                    ' chiffrage gets the same key, and its chiffred result is
                                    ' saved in chiffre2d before a later call overwrites chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The piece snaps to exact coordinates because the edge checks
                                    ' that follow compare with =, not within a tolerance.
                                    ' Disabling it makes it count as a placed piece for later
                                    ' drops of other pieces.
                                    Me.triangle26_6.Top = ctrl.Top
                                    Me.triangle26_6.Left = ctrl.Left + 30
                                    Me.triangle26_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the piece back to triangle26_1's
                                    ' position and stops, so no flag is set, no form opens and the
                                    ' counter is unchanged. The piece was not disabled yet, so it
                                    ' stays draggable.
                                    Me.triangle26_6.Top = Me.triangle26_1.Top
                                    Me.triangle26_6.Left = Me.triangle26_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Case 1, second edge: looks for a placed piece exactly 30 pixels to the right at the same
        ' Top. Its left (g) edge would touch this piece's right edge. The socle1 limit does not
        ' apply to these neighbour checks.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' An exact match against the snapped position is required. Colours
                                ' 1 or 4 pass, and the edge number goes to chiffre3g for pairing
                                ' with chiffre1d = 4.
                                If Me.triangle26_6.Left + 30 = ctrl2.Left And Me.triangle26_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour whose colour does not fit undoes the whole
                                        ' placement. The piece goes back and is re-enabled, since
                                        ' it was disabled when it snapped. The handler exits
                                        ' before any form is shown. trg1 stays 1 until the next
                                        ' release resets it.
                                        Me.triangle26_6.Top = Me.triangle26_1.Top
                                        Me.triangle26_6.Left = Me.triangle26_1.Left
                                        Me.triangle26_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Case 1, third edge: a placed piece exactly 53 pixels higher at the same Left, whose
        ' bottom (b) edge meets this piece's top. Colours 3 or 4 pass, and its number goes to
        ' chiffre4b for pairing with chiffre1h = 5.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If Me.triangle26_6.Top - 53 = ctrl3.Top And Me.triangle26_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        Me.triangle26_6.Top = Me.triangle26_1.Top
                                        Me.triangle26_6.Left = Me.triangle26_1.Left
                                        Me.triangle26_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check, run whether or not case 1 anchored. A placed even-numbered piece (_2, _4,
        ' _6) at exactly this position rejects the drop, returns the piece to triangle26_1's spot
        ' and re-enables it. It runs before form creation, so a rejected drop opens no form. A hit
        ' here also skips cases 2 and 3.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle26_6 itself. As an even-numbered
                            ' piece it would otherwise match its own position once snapped and
                            ' disabled.
                            If Me.triangle26_6.Top = ctrl4.Top And Me.triangle26_6.Left = ctrl4.Left And ctrl4.Name <> "triangle26_6" Then
                                Me.triangle26_6.Enabled = True
                                Me.triangle26_6.Top = Me.triangle26_1.Top
                                Me.triangle26_6.Left = Me.triangle26_1.Left
                                Me.triangle26_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Case 1 anchored: a new calculseul is opened and row 1 is filled from the anchoring pair,
        ' chiffre2d with chiffre1g. operation picks one of the four sums named in the inline
        ' comments. Any other value leaves row 1's text untouched.
        If trg1 = 1 Then
            ' The form is shown before its fields are filled. Option Strict Off lets the numeric
            ' values be assigned straight to Text.
            tab = New calculseul
            tab.Show()

            If operation = 1 Then         'Addition
                tab.chiffre1.Text = chiffre2d
                tab.chiffre2.Text = chiffre1g
                tab.signe1.Text = "+"

            ElseIf operation = 2 Then    'Soustraction
                ' Subtraction puts the larger number first so the result is not negative.
                ' chiffre2d = 3 against chiffre1g = 8 shows 8 - 3. Equal values take the Else
                ' branch, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    tab.chiffre1.Text = chiffre2d
                    tab.chiffre2.Text = chiffre1g
                Else
                    tab.chiffre1.Text = chiffre1g
                    tab.chiffre2.Text = chiffre2d
                End If
                tab.signe1.Text = "-"

            ElseIf operation = 3 Then    'Multiplication
                ' Multiplication picks the order at random. Rnd is in [0, 1), so 2 * Rnd + 1 is in
                ' [1, 3) and Int gives 1 or 2. Randomize reseeds from the system timer on each
                ' use.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    tab.chiffre1.Text = chiffre2d
                    tab.chiffre2.Text = chiffre1g
                Else
                    tab.chiffre1.Text = chiffre1g
                    tab.chiffre2.Text = chiffre2d
                End If
                tab.signe1.Text = "x"

            ElseIf operation = 4 Then    'Division

                ' Division also puts the larger number first, so 8 and 4 show as 8 : 4 rather than
                ' 4 : 8.
                If chiffre2d > chiffre1g Then
                    tab.chiffre1.Text = chiffre2d
                    tab.chiffre2.Text = chiffre1g
                Else
                    tab.chiffre1.Text = chiffre1g
                    tab.chiffre2.Text = chiffre2d
                End If
                tab.signe1.Text = ":"


            End If

            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's left edge chiffre3g with this piece's right edge chiffre1d, with the
            ' same ordering rules for each operation.
            If trd1 = 1 Then

                If operation = 1 Then     'Addition
                    tab.chiffre3.Text = chiffre3g
                    tab.chiffre4.Text = chiffre1d
                    tab.signe2.Text = "+"


                ElseIf operation = 2 Then   'Soustraction
                    If chiffre3g > chiffre1d Then
                        tab.chiffre3.Text = chiffre3g
                        tab.chiffre4.Text = chiffre1d
                    Else
                        tab.chiffre3.Text = chiffre1d
                        tab.chiffre4.Text = chiffre3g
                    End If
                    tab.signe2.Text = "-"

                ElseIf operation = 3 Then   'Multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        tab.chiffre3.Text = chiffre3g
                        tab.chiffre4.Text = chiffre1d
                    Else
                        tab.chiffre3.Text = chiffre1d
                        tab.chiffre4.Text = chiffre3g
                    End If
                    tab.signe2.Text = "x"

                ElseIf operation = 4 Then   'Division
                    If chiffre3g > chiffre1d Then
                        tab.chiffre3.Text = chiffre3g
                        tab.chiffre4.Text = chiffre1d
                    Else
                        tab.chiffre3.Text = chiffre1d
                        tab.chiffre4.Text = chiffre3g
                    End If
                    tab.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when the upper neighbour matched. It pairs its bottom edge
            ' chiffre4b with this piece's top edge chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then     'Addition
                    tab.chiffre5.Text = chiffre4b
                    tab.chiffre6.Text = chiffre1h
                    tab.signe3.Text = "+"

                ElseIf operation = 2 Then   'Soustraction
                    If chiffre4b > chiffre1h Then
                        tab.chiffre5.Text = chiffre4b
                        tab.chiffre6.Text = chiffre1h
                    Else
                        tab.chiffre5.Text = chiffre1h
                        tab.chiffre6.Text = chiffre4b
                    End If
                    tab.signe3.Text = "-"

                ElseIf operation = 3 Then   'Multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        tab.chiffre5.Text = chiffre4b
                        tab.chiffre6.Text = chiffre1h
                    Else
                        tab.chiffre5.Text = chiffre1h
                        tab.chiffre6.Text = chiffre4b
                    End If
                    tab.signe3.Text = "x"

                ElseIf operation = 4 Then   'Division
                    If chiffre4b > chiffre1h Then
                        tab.chiffre5.Text = chiffre4b
                        tab.chiffre6.Text = chiffre1h
                    Else
                        tab.chiffre5.Text = chiffre1h
                        tab.chiffre6.Text = chiffre4b
                    End If
                    tab.signe3.Text = ":"
                End If
            End If

            ' A row with no matched neighbour shows / in its operands and answer, and its answer
            ' box is disabled, so only real edge pairs can be answered.
            If trd1 = 0 Then
                tab.chiffre3.Text = "/"
                tab.chiffre4.Text = "/"
                tab.resultat2.Text = "/"
                tab.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                tab.chiffre5.Text = "/"
                tab.chiffre6.Text = "/"
                tab.resultat3.Text = "/"
                tab.resultat3.Enabled = False
            End If

            ' When only row 1 is active, the total box is blanked and disabled too. A second or
            ' third active row keeps it enabled.
            If trd1 = 0 And trh1 = 0 Then
                tab.total.Text = "/"
                tab.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row's operands get the prefix nombrechiffre
            ' followed by " x". For example, a nombrechiffre of 3 shows "3 x". Rows blanked above
            ' get no prefix.
            If chiffremultiple = 1 Then
                tab.m1.Text = nombrechiffre & " x"
                tab.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    tab.m3.Text = nombrechiffre & " x"
                    tab.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    tab.m5.Text = nombrechiffre & " x"
                    tab.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Case 2 runs only if case 1 did not anchor. It repeats the scan, but the drop must land
        ' about 30 pixels left of a placed piece, whose left (g) edge then meets this piece's
        ' right edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And Me.triangle26_6.Top < Me.socle1.Top - Me.triangle1_1.Height Then

                                ' Builds the key of the placed piece's left edge. For example,
                                ' triangle12_3 gives coul12_3g.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The snap zone is centred on ctrl.Left - 30. A placed piece at
                                ' Left 100, Top 50 accepts Left 60 to 80 and Top 40 to 60.
                                If Me.triangle26_6.Top - ctrl.Top <= 10 And Me.triangle26_6.Top - ctrl.Top >= -10 And Me.triangle26_6.Left - (ctrl.Left - 30) <= 10 And Me.triangle26_6.Left - (ctrl.Left - 30) >= -10 Then

                                    'Ajuste la position du triangle et lances la procédure de chiffrage si le bon triangle est déplacé.

                                    If couleur = 1 Or couleur = 4 Then
                                        ' Colour 1 or 4 fits. The number goes to chiffre2g and is
                                        ' later paired with chiffre1d = 4.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        ' Snaps exactly to the slot left of the anchor and
                                        ' disables the piece, so the exact-match neighbour checks
                                        ' below line up.
                                        Me.triangle26_6.Top = ctrl.Top
                                        Me.triangle26_6.Left = ctrl.Left - 30
                                        Me.triangle26_6.Enabled = False 'Image not enabled.
                                        trg2 = 1
                                        gauche = 1 'Put the triangle on the left side to check if the other triangle fit on this side.
                                    Else
                                        ' A wrong colour sends the piece back before it was
                                        ' disabled and exits, leaving case 3 untried.
                                        Me.triangle26_6.Top = Me.triangle26_1.Top
                                        Me.triangle26_6.Left = Me.triangle26_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Case 2, second edge: a placed piece exactly 30 pixels further left, whose right (d)
            ' edge meets this piece's left edge. Colours 2 or 4 give chiffre3d, paired with
            ' chiffre1g = 8.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If Me.triangle26_6.Left - 30 = ctrl2.Left And Me.triangle26_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            Me.triangle26_6.Top = Me.triangle26_1.Top
                                            Me.triangle26_6.Left = Me.triangle26_1.Left
                                            Me.triangle26_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Case 2, third edge: the same upper-neighbour test as in case 1, recorded in trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If Me.triangle26_6.Top - 53 = ctrl3.Top And Me.triangle26_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            ' chiffre4b is filled in both case 1 and case 2. Only
                                            ' one form is built per call, so it holds the value
                                            ' for the form of the case that set it.
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            Me.triangle26_6.Top = Me.triangle26_1.Top
                                            Me.triangle26_6.Left = Me.triangle26_1.Left
                                            Me.triangle26_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap rejection as in case 1, now at the case-2 position. It runs even
            ' when case 2 did not anchor, and a hit skips case 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle26_6.Top = ctrl4.Top And Me.triangle26_6.Left = ctrl4.Left And ctrl4.Name <> "triangle26_6" Then
                                    Me.triangle26_6.Enabled = True
                                    Me.triangle26_6.Top = Me.triangle26_1.Top
                                    Me.triangle26_6.Left = Me.triangle26_1.Left
                                    Me.triangle26_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Case 2 form: row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4b with chiffre1h. It uses the same larger-first
            ' and random-order rules as case 1.
            If trg2 = 1 Then
                tab2 = New calculseul
                tab2.Show()

                If operation = 1 Then              'Addition
                    tab2.chiffre1.Text = chiffre2g
                    tab2.chiffre2.Text = chiffre1d
                    tab2.signe1.Text = "+"

                ElseIf operation = 2 Then    'Soustraction
                    If chiffre2g > chiffre1d Then
                        tab2.chiffre1.Text = chiffre2g
                        tab2.chiffre2.Text = chiffre1d
                    Else
                        tab2.chiffre1.Text = chiffre1d
                        tab2.chiffre2.Text = chiffre2g
                    End If
                    tab2.signe1.Text = "-"

                ElseIf operation = 3 Then    'Multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        tab2.chiffre1.Text = chiffre2g
                        tab2.chiffre2.Text = chiffre1d
                    Else
                        tab2.chiffre1.Text = chiffre1d
                        tab2.chiffre2.Text = chiffre2g
                    End If
                    tab2.signe1.Text = "x"


                ElseIf operation = 4 Then    'Division
                    If chiffre2g > chiffre1d Then
                        tab2.chiffre1.Text = chiffre2g
                        tab2.chiffre2.Text = chiffre1d
                    Else
                        tab2.chiffre1.Text = chiffre1d
                        tab2.chiffre2.Text = chiffre2g
                    End If
                    tab2.signe1.Text = ":"

                End If



                If trd2 = 1 Then
                    If operation = 1 Then         'Addition
                        tab2.chiffre3.Text = chiffre3d
                        tab2.chiffre4.Text = chiffre1g
                        tab2.signe2.Text = "+"

                    ElseIf operation = 2 Then      'Soustraction
                        If chiffre3d > chiffre1g Then
                            tab2.chiffre3.Text = chiffre3d
                            tab2.chiffre4.Text = chiffre1g
                        Else
                            tab2.chiffre3.Text = chiffre1g
                            tab2.chiffre4.Text = chiffre3d
                        End If
                        tab2.signe2.Text = "-"

                    ElseIf operation = 3 Then     'Multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            tab2.chiffre3.Text = chiffre3d
                            tab2.chiffre4.Text = chiffre1g
                        Else
                            tab2.chiffre3.Text = chiffre1g
                            tab2.chiffre4.Text = chiffre3d
                        End If
                        tab2.signe2.Text = "x"

                    ElseIf operation = 4 Then     'Division
                        If chiffre3d > chiffre1g Then
                            tab2.chiffre3.Text = chiffre3d
                            tab2.chiffre4.Text = chiffre1g
                        Else
                            tab2.chiffre3.Text = chiffre1g
                            tab2.chiffre4.Text = chiffre3d
                        End If
                        tab2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then         'Addition
                        tab2.chiffre5.Text = chiffre4b
                        tab2.chiffre6.Text = chiffre1h
                        tab2.signe3.Text = "+"

                    ElseIf operation = 2 Then      'Soustraction
                        If chiffre4b > chiffre1h Then
                            tab2.chiffre5.Text = chiffre4b
                            tab2.chiffre6.Text = chiffre1h
                        Else
                            tab2.chiffre5.Text = chiffre1h
                            tab2.chiffre6.Text = chiffre4b
                        End If
                        tab2.signe3.Text = "-"

                    ElseIf operation = 3 Then     'Multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            tab2.chiffre5.Text = chiffre4b
                            tab2.chiffre6.Text = chiffre1h
                        Else
                            tab2.chiffre5.Text = chiffre1h
                            tab2.chiffre6.Text = chiffre4b
                        End If
                        tab2.signe3.Text = "x"


                    ElseIf operation = 4 Then     'Division
                        If chiffre4b > chiffre1h Then
                            tab2.chiffre5.Text = chiffre4b
                            tab2.chiffre6.Text = chiffre1h
                        Else
                            tab2.chiffre5.Text = chiffre1h
                            tab2.chiffre6.Text = chiffre4b
                        End If
                        tab2.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows and a lone row 1 are blanked and disabled the same way as in the
                ' case-1 form.
                If trd2 = 0 Then
                    tab2.chiffre3.Text = "/"
                    tab2.chiffre4.Text = "/"
                    tab2.resultat2.Text = "/"
                    tab2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    tab2.chiffre5.Text = "/"
                    tab2.chiffre6.Text = "/"
                    tab2.resultat3.Text = "/"
                    tab2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    tab2.total.Text = "/"
                    tab2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    tab2.m1.Text = nombrechiffre & " x"
                    tab2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        tab2.m3.Text = nombrechiffre & " x"
                        tab2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        tab2.m5.Text = nombrechiffre & " x"
                        tab2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If


        End If

        ' Case 3 runs only when neither side case anchored. The drop must sit about 53 pixels
        ' below a placed piece, whose bottom (b) edge then meets this piece's top edge.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And Me.triangle26_6.Top < Me.socle1.Top - Me.triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()


                                ' Tolerance test on the offset from the slot at ctrl.Top + 53 with
                                ' the same Left. A placed piece at Top 50, Left 100 accepts Top 93
                                ' to 113 and Left 90 to 110.
                                If Me.triangle26_6.Top - ctrl.Top - 53 <= 10 And Me.triangle26_6.Top - ctrl.Top - 53 >= -10 And Me.triangle26_6.Left - ctrl.Left <= 10 And Me.triangle26_6.Left - ctrl.Left >= -10 Then

                                    'Ajuste la position du triangle et lances la procédure de chiffrage si le bon triangle est déplacé.

                                    If couleur = 3 Or couleur = 4 Then
                                        ' Colour 3 or 4 fits. chiffre2b is later paired with
                                        ' chiffre1h = 5, and the snap sets Top to exactly ctrl.Top
                                        ' + 53.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        Me.triangle26_6.Top = ctrl.Top + 53
                                        Me.triangle26_6.Left = ctrl.Left
                                        Me.triangle26_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        Me.triangle26_6.Top = Me.triangle26_1.Top
                                        Me.triangle26_6.Left = Me.triangle26_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Case 3, second edge: a placed piece exactly 30 pixels to the left. Its right (d)
            ' edge must be colour 2 or 4, and its number goes to chiffre3d, paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If Me.triangle26_6.Left - 30 = ctrl2.Left And Me.triangle26_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            Me.triangle26_6.Top = Me.triangle26_1.Top
                                            Me.triangle26_6.Left = Me.triangle26_1.Left
                                            Me.triangle26_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Case 3, third edge: a placed piece exactly 30 pixels to the right. Its left (g) edge
            ' must be colour 1 or 4, and its number goes to chiffre4g, paired with chiffre1d. In
            ' this case row 3 is a side pair, not an upper one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If Me.triangle26_6.Left + 30 = ctrl3.Left And Me.triangle26_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            Me.triangle26_6.Top = Me.triangle26_1.Top
                                            Me.triangle26_6.Left = Me.triangle26_1.Left
                                            Me.triangle26_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap rejection at the case-3 position, run even when case 3 did not anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle26_6.Top = ctrl4.Top And Me.triangle26_6.Left = ctrl4.Left And ctrl4.Name <> "triangle26_6" Then
                                    Me.triangle26_6.Enabled = True
                                    Me.triangle26_6.Top = Me.triangle26_1.Top
                                    Me.triangle26_6.Left = Me.triangle26_1.Left
                                    Me.triangle26_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Case 3 form: row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4g with chiffre1d. Ordering follows the same rules
            ' as the other cases.
            If trg3 = 1 Then
                tab3 = New calculseul
                tab3.Show()

                If operation = 1 Then
                    tab3.chiffre1.Text = chiffre2b

                    tab3.chiffre2.Text = chiffre1h
                    tab3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        tab3.chiffre1.Text = chiffre2b
                        tab3.chiffre2.Text = chiffre1h
                    Else
                        tab3.chiffre1.Text = chiffre1h
                        tab3.chiffre2.Text = chiffre2b
                    End If
                    tab3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        tab3.chiffre1.Text = chiffre2b
                        tab3.chiffre2.Text = chiffre1h
                    Else
                        tab3.chiffre1.Text = chiffre1h
                        tab3.chiffre2.Text = chiffre2b
                    End If
                    tab3.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        tab3.chiffre1.Text = chiffre2b
                        tab3.chiffre2.Text = chiffre1h
                    Else
                        tab3.chiffre1.Text = chiffre1h
                        tab3.chiffre2.Text = chiffre2b
                    End If
                    tab3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        tab3.chiffre3.Text = chiffre3d
                        tab3.chiffre4.Text = chiffre1g
                        tab3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            tab3.chiffre3.Text = chiffre3d
                            tab3.chiffre4.Text = chiffre1g
                        Else
                            tab3.chiffre3.Text = chiffre1g
                            tab3.chiffre4.Text = chiffre3d
                        End If
                        tab3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            tab3.chiffre3.Text = chiffre3d
                            tab3.chiffre4.Text = chiffre1g
                        Else
                            tab3.chiffre3.Text = chiffre1g
                            tab3.chiffre4.Text = chiffre3d
                        End If
                        tab3.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            tab3.chiffre3.Text = chiffre3d
                            tab3.chiffre4.Text = chiffre1g
                        Else
                            tab3.chiffre3.Text = chiffre1g
                            tab3.chiffre4.Text = chiffre3d
                        End If
                        tab3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        tab3.chiffre5.Text = chiffre4g
                        tab3.chiffre6.Text = chiffre1d
                        tab3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            tab3.chiffre5.Text = chiffre4g
                            tab3.chiffre6.Text = chiffre1d
                        Else
                            tab3.chiffre5.Text = chiffre1d
                            tab3.chiffre6.Text = chiffre4g
                        End If
                        tab3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            tab3.chiffre5.Text = chiffre4g
                            tab3.chiffre6.Text = chiffre1d
                        Else
                            tab3.chiffre5.Text = chiffre1d
                            tab3.chiffre6.Text = chiffre4g
                        End If
                        tab3.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            tab3.chiffre5.Text = chiffre4g
                            tab3.chiffre6.Text = chiffre1d
                        Else
                            tab3.chiffre5.Text = chiffre1d
                            tab3.chiffre6.Text = chiffre4g
                        End If
                        tab3.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    tab3.chiffre3.Text = "/"
                    tab3.chiffre4.Text = "/"
                    tab3.resultat2.Text = "/"
                    tab3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    tab3.chiffre5.Text = "/"
                    tab3.chiffre6.Text = "/"
                    tab3.resultat3.Text = "/"
                    tab3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    tab3.total.Text = "/"
                    tab3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    tab3.m1.Text = nombrechiffre & " x"
                    tab3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        tab3.m3.Text = nombrechiffre & " x"
                        tab3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        tab3.m5.Text = nombrechiffre & " x"
                        tab3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If

        ' No case anchored, so the piece returns to triangle26_1's position. It was never
        ' disabled, so it can be dragged again. Drops that failed a colour or overlap check have
        ' already returned and exited.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            Me.triangle26_6.Top = Me.triangle26_1.Top
            Me.triangle26_6.Left = Me.triangle26_1.Left
        End If
        ' Each accepted placement adds one to compteurtriangle, which is shown in compteur.
        ' Rejected drops exit earlier and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
