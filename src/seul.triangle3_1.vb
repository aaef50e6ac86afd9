' Handles the mouse being released over the triangle3_1 piece on the seul form. It tries to snap
' the piece against an already placed piece in Panel1, then checks edge colours against each
' placed neighbour. If the placement holds, it opens a calculseul form filled with the sums to
' solve. Three placements are tried in order: to the right of a placed piece, to its left, then
' above it. Each has its own trg/trd/trh flags, and a later placement is tried only while the
' earlier ones have not taken. Any colour mismatch or overlap sends the piece back to
' triangle3_2's position and leaves the handler, and placed pieces are recognised by Enabled =
' False, which the handler also sets on triangle3_1 once it snaps.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Flags, chiffre values, couleur and operation are fields of seul rather than locals, so each
    ''' run resets the flags first and must set couleur1 or chiffre before each helper call.
    ''' </summary>
    Private Sub triangle3_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_1.MouseUpEvent
Dim calcul, calcul1, calcul2 As calculseul
' Button 2 (right) hides this piece and brings triangle3_2 to the front. The placement checks below
' do not run afterwards.
If e.button = 2 Then
triangle3_1.Visible = False
triangle3_2.Visible = True
triangle3_2.BringToFront()
Exit Sub
End If
' Only a left-button release clears _mouseDown, and any button other than 2 still goes through the
' placement tests below.
If e.button = 1 Then
_mouseDown = False
End If
' All nine flags are cleared on every release so a result from an earlier drop cannot carry over;
' suffixes 1, 2 and 3 belong to the first, second and third placement attempt.
trg1 = 0
trd1 = 0
trh1 = 0
trg2 = 0
trd2 = 0
trh2 = 0
trg3 = 0
trd3 = 0
trh3 = 0
' These are this piece's own numbers for its g, d and b edges, and each is paired with the
' neighbouring piece's number on the touching edge when the sums are built.
chiffre1g = 7
chiffre1d = 6
chiffre1b = 1

'grille avec triangle

For a = 1 To 61 Step 1
' Step 2 visits only the suffixes 2, 4 and 6, so these loops test the even-suffixed pieces, while
' the odd suffixes are checked for overlap further down. Each name is compared with every control
' in Panel1, so a name with no control simply matches nothing.
For b = 2 To 6 Step 2
triangle = "triangle" & a & "_" & b
For Each ctrl In Panel1.Controls

If ctrl.Name = triangle Then
' Only placed pieces (Enabled False) whose top is at least one piece height above socle1 can
' anchor this piece, and lower pieces are ignored.
If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
' Mid$ from character 9 drops the eight letters of "triangle" and keeps the rest, so
' "triangle12_4" gives "coul12_4d"; the length 12 only caps the copy.
couleur1 = ("coul" & Mid$(triangle, 9, 12) & "d")
' couleur is read right after this call, so couleur1 has to be set first.
couleur_triangle()
' Accepts a drop within 10 pixels either way of the spot 30 pixels right of ctrl. With ctrl at
' Left 100 and Top 200, a drop at Left 137 and Top 195 gives 7 and -5, both inside, and the piece
' snaps to Left 130, Top 200.
If ((triangle3_1.Top - ctrl.Top) <= 10 And (triangle3_1.Top - ctrl.Top >= -10 And (triangle3_1.Left - (ctrl.Left + 30) <= 10 And (triangle3_1.Left - (ctrl.Left + 30) >= -10)))) Then
' The anchor's d edge must report 3 or 4, the g checks accept 2 or 4 and the h checks 1 or 4, so a
' value of 4 passes every edge.
If couleur = 3 Or couleur = 4 Then
chiffre = ("coul" & Mid$(triangle, 9, 12) & "d")
chiffrage()
' chiffred is read right after chiffrage has run on the name just put in chiffre, and it is kept
' as the anchor's number for the first sum.
chiffre2d = chiffred
triangle3_1.Top = ctrl.Top
triangle3_1.Left = (ctrl.Left + 30)
' Disabling marks triangle3_1 as placed, the same mark these loops use to recognise other placed
' pieces.
triangle3_1.Enabled = False
trg1 = 1

Else

' A colour mismatch sends the piece back to triangle3_2's position and stops all further checks.
triangle3_1.Top = triangle3_2.Top
triangle3_1.Left = triangle3_2.Left
Exit Sub

End If
End If
End If
End If

Next

Next

Next

' Once snapped, the piece is checked against a placed neighbour exactly 30 pixels further right at
' the same Top. There is no tolerance because the snapped position is compared for equality.
If trg1 = 1 Then

For c = 1 To 61 Step 1
For d = 2 To 6 Step 2
triangle2 = "triangle" & c & "_" & d
For Each ctrl2 In Panel1.Controls

If ctrl2.Name = triangle2 Then
If ctrl2.Enabled = False Then
couleur1 = ("coul" & Mid$(triangle2, 9, 12) & "g")
couleur_triangle()
If (triangle3_1.Left + 30) = ctrl2.Left And triangle3_1.Top = ctrl2.Top Then
If couleur = 2 Or couleur = 4 Then
chiffre = ("coul" & Mid$(triangle2, 9, 12) & "g")
chiffrage()
' chiffre3g becomes the partner of chiffre1d in the second sum.
chiffre3g = chiffreg
trd1 = 1

Else

triangle3_1.Top = triangle3_2.Top
triangle3_1.Left = triangle3_2.Left
' Unlike the first rejection, this path re-enables triangle3_1, since the snap above disabled it.
triangle3_1.Enabled = True
Exit Sub

End If
End If
End If
End If

Next

Next

Next

End If

' A placed piece directly below, 53 pixels lower at the same Left, must match on its h edge, and a
' match supplies the third sum.
If trg1 = 1 Then
For f = 1 To 61 Step 1
For g = 2 To 6 Step 2
triangle3 = "triangle" & f & "_" & g
For Each ctrl3 In Panel1.Controls

If ctrl3.Name = triangle3 Then
If ctrl3.Enabled = False Then
couleur1 = ("coul" & Mid$(triangle3, 9, 12) & "h")
couleur_triangle()
If (triangle3_1.Top + 53) = ctrl3.Top And triangle3_1.Left = ctrl3.Left Then
If couleur = 1 Or couleur = 4 Then
chiffre = ("coul" & Mid$(triangle3, 9, 12) & "h")
chiffrage()
chiffre4h = chiffreh
trh1 = 1

Else

triangle3_1.Top = triangle3_2.Top
triangle3_1.Left = triangle3_2.Left
triangle3_1.Enabled = True
Exit Sub

End If
End If
End If
End If

Next

Next

Next

End If

' Odd suffixes 1, 3 and 5 are checked for an exact overlap: if another placed piece already sits
' at this position, the drop is undone. The name test excludes triangle3_1 itself, which is
' odd-suffixed and disabled after a snap.
For h = 1 To 61 Step 1
For i = 1 To 5 Step 2
triangle4 = "triangle" & h & "_" & i
For Each ctrl4 In Panel1.Controls

If ctrl4.Name = triangle4 Then
If ctrl4.Enabled = False Then
If triangle3_1.Top = ctrl4.Top And triangle3_1.Left = ctrl4.Left And (ctrl4.Name <> "triangle3_1") Then
triangle3_1.Enabled = True
triangle3_1.Top = triangle3_2.Top
triangle3_1.Left = triangle3_2.Left

triangle3_1.Enabled = True

'méthode pour le placement du triangle au départ au centre du grand triangle et indennisé dans les petits

Exit Sub

End If
End If
End If

Next

Next

Next

'obligation de faire un calcul dans la gauche sinon passage en mode fleche
If trg1 = 1 Then
' A new calculseul window opens for each accepted drop, and its second and third rows are filled
' only when trd1 or trh1 found a neighbour.
calcul = New calculseul
calcul.Show()
Timer2.Enabled = True
valide.Text = "1"
' operation picks the sign: 1 adds, 2 and 4 list the larger number first (chiffre2d 3 and
' chiffre1g 7 show as 7 then 3), and 3 multiplies in a random order. Any other value leaves the
' row's numbers and sign unset.
If operation = 1 Then
calcul.chiffre1.Text = chiffre2d
calcul.chiffre2.Text = chiffre1g
calcul.signe1.Text = "+"
ElseIf operation = 2 Then
If chiffre2d > chiffre1g Then
calcul.chiffre1.Text = chiffre2d
calcul.chiffre2.Text = chiffre1g
Else
calcul.chiffre1.Text = chiffre1g
calcul.chiffre2.Text = chiffre2d
End If
calcul.signe1.Text = "-"
ElseIf operation = 3 Then
Randomize()
' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1 or 2 with even
' odds, and Randomize first reseeds from the system timer.
mul = Int(2 * Rnd() + 1)
If mul = 1 Then
calcul.chiffre1.Text = chiffre2d
calcul.chiffre2.Text = chiffre1g
Else
calcul.chiffre1.Text = chiffre1g
calcul.chiffre2.Text = chiffre2d
End If
calcul.signe1.Text = "x"
ElseIf operation = 4 Then
If chiffre2d > chiffre1g Then
calcul.chiffre1.Text = chiffre2d
calcul.chiffre2.Text = chiffre1g
Else
calcul.chiffre1.Text = chiffre1g
calcul.chiffre2.Text = chiffre2d
End If
calcul.signe1.Text = ":"
End If
If trd1 = 1 Then
If operation = 1 Then
calcul.chiffre3.Text = chiffre3g
calcul.chiffre4.Text = chiffre1d
calcul.signe2.Text = "+"
ElseIf operation = 2 Then
If chiffre3g > chiffre1d Then
calcul.chiffre3.Text = chiffre3g
calcul.chiffre4.Text = chiffre1d
Else
calcul.chiffre3.Text = chiffre1d
calcul.chiffre4.Text = chiffre3g
End If
calcul.signe2.Text = "-"
ElseIf operation = 3 Then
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
ElseIf operation = 4 Then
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
If trh1 = 1 Then
If operation = 1 Then
calcul.chiffre5.Text = chiffre4h
calcul.chiffre6.Text = chiffre1b
calcul.signe3.Text = "+"
ElseIf operation = 2 Then
If chiffre4h > chiffre1b Then
calcul.chiffre5.Text = chiffre4h
calcul.chiffre6.Text = chiffre1b
Else
calcul.chiffre5.Text = chiffre1b
calcul.chiffre6.Text = chiffre4h
End If
calcul.signe3.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int(2 * Rnd() + 1)
If mul = 1 Then
calcul.chiffre5.Text = chiffre4h
calcul.chiffre6.Text = chiffre1b
Else
calcul.chiffre5.Text = chiffre1b
calcul.chiffre6.Text = chiffre4h
End If
calcul.signe3.Text = "x"
ElseIf operation = 4 Then
If chiffre4h > chiffre1b Then
calcul.chiffre5.Text = chiffre4h
calcul.chiffre6.Text = chiffre1b
Else
calcul.chiffre5.Text = chiffre1b
calcul.chiffre6.Text = chiffre4h
End If
calcul.signe3.Text = ":"
End If
End If
' Rows without a neighbour show "/" and have their result box disabled, so only real sums can be
' answered.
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
' When only the first row is left, total is disabled too.
If trd1 = 0 And trh1 = 0 Then
calcul.total.Text = "/"
calcul.total.Enabled = False
End If
' When chiffremultiple is 1, the nombrechiffre prefix is written for the first row and for each
' row that has a neighbour.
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
' In the second attempt, the drop is matched to the spot 30 pixels left of a placed piece using
' that piece's g edge, and chiffre1d becomes the partner in the first sum.
If trg1 = 0 Then

For a = 1 To 61 Step 1
For b = 2 To 6 Step 2
triangle = "triangle" & a & "_" & b
For Each ctrl In Panel1.Controls

If ctrl.Name = triangle Then
If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
couleur1 = ("coul" & Mid$(triangle, 9, 12) & "g")
couleur_triangle()
' This is the same ±10 window mirrored: with ctrl at Left 100 the target is Left 70, so a drop at
' Left 64 gives -6 and snaps to 70.
If ((triangle3_1.Top - ctrl.Top) <= 10 And (triangle3_1.Top - ctrl.Top >= -10 And (triangle3_1.Left - (ctrl.Left - 30) <= 10 And (triangle3_1.Left - (ctrl.Left - 30) >= -10)))) Then
If couleur = 2 Or couleur = 4 Then
chiffre = ("coul" & Mid$(triangle, 9, 12) & "g")
chiffrage()
chiffre2g = chiffreg
triangle3_1.Top = ctrl.Top
triangle3_1.Left = (ctrl.Left - 30)
triangle3_1.Enabled = False
trg2 = 1
gauche = 1
Else

triangle3_1.Top = triangle3_2.Top
triangle3_1.Left = triangle3_2.Left
Exit Sub

End If
End If
End If
End If

Next

Next

Next

' The side neighbour now lies 30 pixels to the left and must match on its d edge, and its number
' pairs with chiffre1g.
If trg2 = 1 Then

For c = 1 To 61 Step 1
For d = 2 To 6 Step 2
triangle2 = "triangle" & c & "_" & d
For Each ctrl2 In Panel1.Controls

If ctrl2.Name = triangle2 Then
If ctrl2.Enabled = False Then
couleur1 = ("coul" & Mid$(triangle2, 9, 12) & "d")
couleur_triangle()
If (triangle3_1.Left - 30) = ctrl2.Left And triangle3_1.Top = ctrl2.Top Then
If couleur = 3 Or couleur = 4 Then
chiffre = ("coul" & Mid$(triangle2, 9, 12) & "d")
chiffrage()
chiffre3d = chiffred
trd2 = 1

Else

triangle3_1.Top = triangle3_2.Top
triangle3_1.Left = triangle3_2.Left
triangle3_1.Enabled = True
Exit Sub

End If
End If
End If
End If

Next

Next

Next

End If

' This is the same lower-neighbour test as in the first attempt, filling chiffre4h and trh2.
If trg2 = 1 Then

For f = 1 To 61 Step 1
For g = 2 To 6 Step 2
triangle3 = "triangle" & f & "_" & g
For Each ctrl3 In Panel1.Controls

If ctrl3.Name = triangle3 Then
If ctrl3.Enabled = False Then
couleur1 = ("coul" & Mid$(triangle3, 9, 12) & "h")
couleur_triangle()
If (triangle3_1.Top + 53) = ctrl3.Top And triangle3_1.Left = ctrl3.Left Then
If couleur = 1 Or couleur = 4 Then
chiffre = ("coul" & Mid$(triangle3, 9, 12) & "h")
chiffrage()
chiffre4h = chiffreh
trh2 = 1

Else

triangle3_1.Top = triangle3_2.Top
triangle3_1.Left = triangle3_2.Left
triangle3_1.Enabled = True
Exit Sub

End If
End If
End If
End If

Next

Next

Next

End If

' This is the same overlap check as after the first attempt, applied to the second placement.
For h = 1 To 61 Step 1
For i = 1 To 5 Step 2
triangle4 = "triangle" & h & "_" & i
For Each ctrl4 In Panel1.Controls

If ctrl4.Name = triangle4 Then
If ctrl4.Enabled = False Then
If triangle3_1.Top = ctrl4.Top And triangle3_1.Left = ctrl4.Left And (ctrl4.Name <> "triangle3_1") Then
triangle3_1.Enabled = True
triangle3_1.Top = triangle3_2.Top
triangle3_1.Left = triangle3_2.Left

triangle3_1.Enabled = True

'méthode pour le placement du triangle au départ au centre du grand triangle et indennisé dans les petits

Exit Sub

End If
End If
End If

Next

Next

Next

' The dialog is filled as in the first attempt, but chiffre2g pairs with chiffre1d in the first
' row and chiffre3d pairs with chiffre1g in the second.
If trg2 = 1 Then
calcul1 = New calculseul
calcul1.Show()
Timer2.Enabled = True
valide.Text = "1"
If operation = 1 Then
calcul1.chiffre1.Text = chiffre2g
calcul1.chiffre2.Text = chiffre1d
calcul1.signe1.Text = "+"
ElseIf operation = 2 Then
If chiffre2g > chiffre1d Then
calcul1.chiffre1.Text = chiffre2g
calcul1.chiffre2.Text = chiffre1d
Else
calcul1.chiffre1.Text = chiffre1d
calcul1.chiffre2.Text = chiffre2g
End If
calcul1.signe1.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int(2 * Rnd() + 1)
If mul = 1 Then
calcul1.chiffre1.Text = chiffre2g
calcul1.chiffre2.Text = chiffre1d
Else
calcul1.chiffre1.Text = chiffre1d
calcul1.chiffre2.Text = chiffre2g
End If
calcul1.signe1.Text = "x"
ElseIf operation = 4 Then
If chiffre2g > chiffre1d Then
calcul1.chiffre1.Text = chiffre2g
calcul1.chiffre2.Text = chiffre1d
Else
calcul1.chiffre1.Text = chiffre1d
calcul1.chiffre2.Text = chiffre2g
End If
calcul1.signe1.Text = ":"
End If
If trd2 = 1 Then
If operation = 1 Then
calcul1.chiffre3.Text = chiffre3d
calcul1.chiffre4.Text = chiffre1g
calcul1.signe2.Text = "+"
ElseIf operation = 2 Then
If chiffre3d > chiffre1g Then
calcul1.chiffre3.Text = chiffre3d
calcul1.chiffre4.Text = chiffre1g
Else
calcul1.chiffre3.Text = chiffre1g
calcul1.chiffre4.Text = chiffre3d
End If
calcul1.signe2.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int(2 * Rnd() + 1)
If mul = 1 Then
calcul1.chiffre3.Text = chiffre3d
calcul1.chiffre4.Text = chiffre1g
Else
calcul1.chiffre3.Text = chiffre1g
calcul1.chiffre4.Text = chiffre3d
End If
calcul1.signe2.Text = "x"
ElseIf operation = 4 Then
If chiffre3d > chiffre1g Then
calcul1.chiffre3.Text = chiffre3d
calcul1.chiffre4.Text = chiffre1g
Else
calcul1.chiffre3.Text = chiffre1g
calcul1.chiffre4.Text = chiffre3d
End If
calcul1.signe2.Text = ":"
End If
End If
If trh2 = 1 Then
If operation = 1 Then
calcul1.chiffre5.Text = chiffre4h
calcul1.chiffre6.Text = chiffre1b
calcul1.signe3.Text = "+"
ElseIf operation = 2 Then
If chiffre4h > chiffre1b Then
calcul1.chiffre5.Text = chiffre4h
calcul1.chiffre6.Text = chiffre1b
Else
calcul1.chiffre5.Text = chiffre1b
calcul1.chiffre6.Text = chiffre4h
End If
calcul1.signe3.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int(2 * Rnd() + 1)
If mul = 1 Then
calcul1.chiffre5.Text = chiffre4h
calcul1.chiffre6.Text = chiffre1b
Else
calcul1.chiffre5.Text = chiffre1b
calcul1.chiffre6.Text = chiffre4h
End If
calcul1.signe3.Text = "x"
ElseIf operation = 4 Then
If chiffre4h > chiffre1b Then
calcul1.chiffre5.Text = chiffre4h
calcul1.chiffre6.Text = chiffre1b
Else
calcul1.chiffre5.Text = chiffre1b
calcul1.chiffre6.Text = chiffre4h
End If
calcul1.signe3.Text = ":"
End If
End If
If trd2 = 0 Then
calcul1.chiffre3.Text = "/"
calcul1.chiffre4.Text = "/"
calcul1.resultat2.Text = "/"
calcul1.resultat2.Enabled = False
End If
If trh2 = 0 Then
calcul1.chiffre5.Text = "/"
calcul1.chiffre6.Text = "/"
calcul1.resultat3.Text = "/"
calcul1.resultat3.Enabled = False
End If
If trd2 = 0 And trh2 = 0 Then
calcul1.total.Text = "/"
calcul1.total.Enabled = False
End If
If chiffremultiple = 1 Then
calcul1.m1.Text = nombrechiffre & " x"
calcul1.m2.Text = nombrechiffre & " x"
If trd2 = 1 Then
calcul1.m3.Text = nombrechiffre & " x"
calcul1.m4.Text = nombrechiffre & " x"
End If
If trh2 = 1 Then
calcul1.m5.Text = nombrechiffre & " x"
calcul1.m6.Text = nombrechiffre & " x"
End If
End If
End If
End If
' The third attempt runs only when neither side placement took: the piece goes directly above a
' placed piece, 53 pixels higher at the same Left, matched on that piece's h edge.
If trg1 = 0 And trg2 = 0 Then

For a = 1 To 61 Step 1
For b = 2 To 6 Step 2
triangle = "triangle" & a & "_" & b
For Each ctrl In Panel1.Controls

If ctrl.Name = triangle Then
If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
couleur1 = ("coul" & Mid$(triangle, 9, 12) & "h")
couleur_triangle()
' Here the gap plus 53 must fall within ±10: ctrl at Top 200 and a drop at Top 150 give 3, so the
' piece snaps to Top 147 with Left equal to ctrl.Left.
If ((triangle3_1.Top - ctrl.Top + 53) <= 10 And (triangle3_1.Top - ctrl.Top + 53 >= -10 And (triangle3_1.Left - ctrl.Left <= 10 And (triangle3_1.Left - ctrl.Left >= -10)))) Then
If couleur = 1 Or couleur = 4 Then
chiffre = ("coul" & Mid$(triangle, 9, 12) & "h")
chiffrage()
chiffre2h = chiffreh
triangle3_1.Top = ctrl.Top - 53
triangle3_1.Left = ctrl.Left
triangle3_1.Enabled = False
trg3 = 1

Else

triangle3_1.Top = triangle3_2.Top
triangle3_1.Left = triangle3_2.Left
Exit Sub

End If
End If
End If
End If

Next

Next

Next

' After snapping above, both side neighbours are tested, 30 pixels left on their d edge and 30
' pixels right on their g edge, and either one sets trd3.
If trg3 = 1 Then

For c = 1 To 61 Step 1
For d = 2 To 6 Step 2
triangle2 = "triangle" & c & "_" & d
For Each ctrl2 In Panel1.Controls

If ctrl2.Name = triangle2 Then
If ctrl2.Enabled = False Then
couleur1 = ("coul" & Mid$(triangle2, 9, 12) & "d")
couleur_triangle()
If (triangle3_1.Left - 30) = ctrl2.Left And triangle3_1.Top = ctrl2.Top Then
If couleur = 3 Or couleur = 4 Then
chiffre = ("coul" & Mid$(triangle2, 9, 12) & "d")
chiffrage()
chiffre3d = chiffred
trd3 = 1

Else

triangle3_1.Top = triangle3_2.Top
triangle3_1.Left = triangle3_2.Left
triangle3_1.Enabled = True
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

For f = 1 To 61 Step 1
For g = 2 To 6 Step 2
triangle3 = "triangle" & f & "_" & g
For Each ctrl3 In Panel1.Controls

If ctrl3.Name = triangle3 Then
If ctrl3.Enabled = False Then
couleur1 = ("coul" & Mid$(triangle3, 9, 12) & "g")
couleur_triangle()
If (triangle3_1.Left + 30) = ctrl3.Left And triangle3_1.Top = ctrl3.Top Then
If couleur = 2 Or couleur = 4 Then
chiffre = ("coul" & Mid$(triangle3, 9, 12) & "g")
chiffrage()
chiffre3g = chiffreg
trd3 = 1

Else

triangle3_1.Top = triangle3_2.Top
triangle3_1.Left = triangle3_2.Left
triangle3_1.Enabled = True
Exit Sub

End If
End If
End If
End If

Next

Next

Next

End If

' This overlap check runs for the third placement before any dialog opens.
For h = 1 To 61 Step 1
For i = 1 To 5 Step 2
triangle4 = "triangle" & h & "_" & i
For Each ctrl4 In Panel1.Controls

If ctrl4.Name = triangle4 Then
If ctrl4.Enabled = False Then
If triangle3_1.Top = ctrl4.Top And triangle3_1.Left = ctrl4.Left And (ctrl4.Name <> "triangle3_1") Then
triangle3_1.Enabled = True
triangle3_1.Top = triangle3_2.Top
triangle3_1.Left = triangle3_2.Left

triangle3_1.Enabled = True

'méthode pour le placement du triangle au départ au centre du grand triangle et indennisé dans les petits

Exit Sub

End If
End If
End If

Next

Next

Next

' The first row pairs chiffre2h with this piece's chiffre1b, the number on its lower edge.
If trg3 = 1 Then
calcul2 = New calculseul
calcul2.Show()
Timer2.Enabled = True
valide.Text = "1"
If operation = 1 Then
calcul2.chiffre1.Text = chiffre2h
calcul2.chiffre2.Text = chiffre1b
calcul2.signe1.Text = "+"
ElseIf operation = 2 Then
If chiffre2h > chiffre1b Then
calcul2.chiffre1.Text = chiffre2h
calcul2.chiffre2.Text = chiffre1b
Else
calcul2.chiffre1.Text = chiffre1b
calcul2.chiffre2.Text = chiffre2h
End If
calcul2.signe1.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int(2 * Rnd() + 1)
If mul = 1 Then
calcul2.chiffre1.Text = chiffre2h
calcul2.chiffre2.Text = chiffre1b
Else
calcul2.chiffre1.Text = chiffre1b
calcul2.chiffre2.Text = chiffre2h
End If
calcul2.signe1.Text = "x"
ElseIf operation = 4 Then
If chiffre2h > chiffre1b Then
calcul2.chiffre1.Text = chiffre2h
calcul2.chiffre2.Text = chiffre1b
Else
calcul2.chiffre1.Text = chiffre1b
calcul2.chiffre2.Text = chiffre2h
End If
calcul2.signe1.Text = ":"
End If
If trd3 = 1 Then
If operation = 1 Then
calcul2.chiffre3.Text = chiffre3d
calcul2.chiffre4.Text = chiffre1g
calcul2.signe2.Text = "+"
ElseIf operation = 2 Then
If chiffre3d > chiffre1g Then
calcul2.chiffre3.Text = chiffre3d
calcul2.chiffre4.Text = chiffre1g
Else
calcul2.chiffre3.Text = chiffre1g
calcul2.chiffre4.Text = chiffre3d
End If
calcul2.signe2.Text = "-"
ElseIf operation = 3 Then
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
ElseIf operation = 4 Then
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
If trh3 = 1 Then
If operation = 1 Then
calcul2.chiffre5.Text = chiffre4h
calcul2.chiffre6.Text = chiffre1b
calcul2.signe3.Text = "+"
ElseIf operation = 2 Then
If chiffre4h > chiffre1b Then
calcul2.chiffre5.Text = chiffre4h
calcul2.chiffre6.Text = chiffre1b
Else
calcul2.chiffre5.Text = chiffre1b
calcul2.chiffre6.Text = chiffre4h
End If
calcul2.signe3.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int(2 * Rnd() + 1)
If mul = 1 Then
calcul2.chiffre5.Text = chiffre4h
calcul2.chiffre6.Text = chiffre1b
Else
calcul2.chiffre5.Text = chiffre1b
calcul2.chiffre6.Text = chiffre4h
End If
calcul2.signe3.Text = "x"
ElseIf operation = 4 Then
If chiffre4h > chiffre1b Then
calcul2.chiffre5.Text = chiffre4h
calcul2.chiffre6.Text = chiffre1b
Else
calcul2.chiffre5.Text = chiffre1b
calcul2.chiffre6.Text = chiffre4h
End If
calcul2.signe3.Text = ":"
End If
End If
If trd3 = 0 Then
calcul2.chiffre3.Text = "/"
calcul2.chiffre4.Text = "/"
calcul2.resultat2.Text = "/"
calcul2.resultat2.Enabled = False
End If
If trh3 = 0 Then
calcul2.chiffre5.Text = "/"
calcul2.chiffre6.Text = "/"
calcul2.resultat3.Text = "/"
calcul2.resultat3.Enabled = False
End If
If trd3 = 0 And trh3 = 0 Then
calcul2.total.Text = "/"
calcul2.total.Enabled = False
End If
If chiffremultiple = 1 Then
calcul2.m1.Text = nombrechiffre & " x"
calcul2.m2.Text = nombrechiffre & " x"
If trd3 = 1 Then
calcul2.m3.Text = nombrechiffre & " x"
calcul2.m4.Text = nombrechiffre & " x"
End If
If trh3 = 1 Then
calcul2.m5.Text = nombrechiffre & " x"
calcul2.m6.Text = nombrechiffre & " x"
End If
End If
End If
End If
' When no placement took, the piece returns to triangle3_2's position.
If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
triangle3_1.Top = triangle3_2.Top
triangle3_1.Left = triangle3_2.Left
End If
' Each accepted drop adds one to compteurtriangle and shows it in compteur, while rejected drops
' exit earlier and never reach this count.
If (trg1 = 1 Or trg2 = 1) Or trg3 = 1 Then
compteurtriangle = compteurtriangle + 1
compteur.Text = compteurtriangle
End If

End Sub
End Class
