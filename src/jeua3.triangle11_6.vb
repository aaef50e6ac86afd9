' Handles the release of the draggable piece triangle11_6 on a board of picture controls in Panel1
' and tries to snap it beside or under a piece already fixed there. Three placement attempts run
' in a fixed order, and each runs only if the earlier ones found no anchor: right of an
' odd-numbered piece, left of one, then under one. Each attempt checks side colours through
' couleur_triangle, reads side numbers through chiffrage, looks for extra touching neighbours, and
' rejects a slot that another even-numbered piece already fills. A successful attempt opens a
' calculseul form with up to three exercise rows built from the shared operation setting, and then
' raises the placed-piece counter. Any rejection, or a drop with no anchor, moves the piece back
' to triangle11_1's position.
Imports System.IO.Directory
Imports System.IO.Path
Imports System.IO.File
Imports System.Security.AccessControl

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works almost entirely through class-level state: couleur1 and chiffre are the only inputs
    ''' handed to couleur_triangle and chiffrage, and couleur and chiffred, chiffreg or chiffreb are
    ''' read right after those calls, so the order of assignment, call and read must be kept.
    ''' </summary>
    Private Sub triangle11_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_6.MouseUpEvent
' At most one of these forms is created per drop, because attempt 2 runs only when trg1 is 0 and
' attempt 3 only when trg1 and trg2 are both 0.
Dim calcul1 As calculseul
Dim calcul2 As calculseul
Dim calcul3 As calculseul
' Button 2 is the right button and swaps in triangle11_1; the rest of the handler does not run
' afterwards.
If e.button = 2 Then
triangle11_6.Visible = False
triangle11_1.Visible = True
triangle11_1.BringToFront()
Exit Sub
End If
' Only the left button clears the drag flag, but every button other than 2 goes on to the
' placement logic below.
If e.button = 1 Then
_mouseDown = False
End If
' These flags are not local, so they keep their values from the previous drop. They must be zeroed
' here because later branches test them for 0 to pick the attempt and to blank missing exercise
' rows.
trg1 = 0
trd1 = 0
trh1 = 0
trg2 = 0
trd2 = 0
trh2 = 0
trg3 = 0
trd3 = 0
trh3 = 0
' Fixed numbers for this piece's g, d and h sides. Each exercise row pairs one of them with the
' number read from the touching side of a neighbour.
chiffre1g = 1
chiffre1d = 5
chiffre1h = 8
' Attempt 1 scans the odd-numbered pieces triangleA_B (B = 1, 3, 5, A up to 61) by Name. A piece
' counts only if it is disabled, and only while this piece is held higher than socle1's top minus
' one piece height.
For a = 1 To 61
For b = 1 To 5 Step +2
triangle = "triangle" & a & "_" & b
For Each ctrl In Panel1.Controls
If ctrl.Name = triangle Then
If ctrl.Enabled = False And triangle11_6.Top < socle1.Top - triangle1_1.Height Then
' Mid(name, 9, 12) drops the eight letters of "triangle", so "triangle7_3" gives "coul7_3d". The
' trailing letter selects which side of the anchor is examined.
couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
couleur_triangle()
' The snap zone is a ±10 pixel box around the slot 30 pixels right of the anchor. With the anchor
' at Left 100, Top 200, a drop at Left 135, Top 195 gives offsets 5 and -5 and lands at Left 130,
' Top 200.
If ((triangle11_6.Top - ctrl.Top <= 10) And (triangle11_6.Top - ctrl.Top >= -10) And (triangle11_6.Left - (ctrl.Left + 30) <= 10) And (triangle11_6.Left - (ctrl.Left + 30) >= -10)) Then
' Colour 1 or 4 accepts the anchor's d side. Any other value sends the piece back to
' triangle11_1's position and stops, so no form is shown and nothing is counted.
If couleur = 1 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle, 9, 12) & "d"
chiffrage()
chiffre2d = chiffred
' The exact slot position is set so that the equality tests in the neighbour checks and the
' overlap check below can match.
triangle11_6.Top = ctrl.Top
triangle11_6.Left = ctrl.Left + 30
' Disabled is the state that every scan in this handler treats as a piece fixed on the board.
triangle11_6.Enabled = False
trg1 = 1
Else
triangle11_6.Top = triangle11_1.Top
triangle11_6.Left = triangle11_1.Left
Exit Sub
End If
End If
End If
End If
Next ctrl
Next b
Next a
' Looks for a second odd piece exactly 30 pixels right of the snapped piece at the same Top. If
' found, it supplies row 2 through its g side, which must be colour 2 or 4.
If trg1 = 1 Then
For c = 1 To 61
For d = 1 To 5 Step +2
triangle2 = "triangle" & c & "_" & d
For Each ctrl2 In Panel1.Controls
If ctrl2.Name = triangle2 Then
If ctrl2.Enabled = False Then
couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
couleur_triangle()
If triangle11_6.Left + 30 = ctrl2.Left And triangle11_6.Top = ctrl2.Top Then
If couleur = 2 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
chiffrage()
chiffre3g = chiffreg
trd1 = 1
Else
' A clashing colour on the extra neighbour undoes the snap, and the piece is re-enabled because
' the snap had disabled it.
triangle11_6.Top = triangle11_1.Top
triangle11_6.Left = triangle11_1.Left
triangle11_6.Enabled = True
Exit Sub
End If
End If
End If
End If
Next ctrl2
Next d
Next c
End If
' An odd piece 53 pixels higher in the same column is checked through its b side. A match fills
' row 3 from chiffre4b.
If trg1 = 1 Then
For f = 1 To 61
For g = 1 To 5 Step +2
triangle3 = "triangle" & f & "_" & g
For Each ctrl3 In Panel1.Controls
If ctrl3.Name = triangle3 Then
If ctrl3.Enabled = False Then
couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
couleur_triangle()
If triangle11_6.Top - 53 = ctrl3.Top And triangle11_6.Left = ctrl3.Left Then
If couleur = 3 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
chiffrage()
chiffre4b = chiffreb
trh1 = 1
Else
triangle11_6.Top = triangle11_1.Top
triangle11_6.Left = triangle11_1.Left
triangle11_6.Enabled = True
Exit Sub
End If
End If
End If
End If
Next ctrl3
Next g
Next f
End If
' Rejects the drop if another disabled even-numbered piece (_2, _4, _6) sits at exactly this
' position. This check runs even when attempt 1 did not snap, so an exact overlap also prevents
' attempts 2 and 3.
For h = 1 To 61
For i = 2 To 6 Step +2
triangle4 = "triangle" & h & "_" & i
For Each ctrl4 In Panel1.Controls
If ctrl4.Name = triangle4 Then
If ctrl4.Enabled = False Then
If triangle11_6.Top = ctrl4.Top And triangle11_6.Left = ctrl4.Left And ctrl4.Name <> "triangle11_6" Then
triangle11_6.Enabled = True
triangle11_6.Top = triangle11_1.Top
triangle11_6.Left = triangle11_1.Left
triangle11_6.Enabled = True
Exit Sub
End If
End If
End If
Next ctrl4
Next i
Next h
' Attempt 1's rows are: the anchor's d value with chiffre1g, then chiffre3g with chiffre1d when
' trd1 is set, then chiffre4b with chiffre1h when trh1 is set.
If trg1 = 1 Then
calcul1 = New calculseul
calcul1.Show()
' operation selects the sign. 1 adds; 2 and 4 put the larger number first, so 3 and 1 give "3 -
' 1"; 3 multiplies in random order. Any other value fills nothing in this row.
If operation = 1 Then
calcul1.chiffre1.Text = chiffre2d
calcul1.chiffre2.Text = chiffre1g
calcul1.signe1.Text = "+"
ElseIf operation = 2 Then
' When the two values are equal, the Else branch runs and shows the same pair either way.
If chiffre2d > chiffre1g Then
calcul1.chiffre1.Text = chiffre2d
calcul1.chiffre2.Text = chiffre1g
Else
calcul1.chiffre1.Text = chiffre1g
calcul1.chiffre2.Text = chiffre2d
End If
calcul1.signe1.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int(2 * Rnd() + 1)
If mul = 1 Then
calcul1.chiffre1.Text = chiffre2d
calcul1.chiffre2.Text = chiffre1g
Else
calcul1.chiffre1.Text = chiffre1g
calcul1.chiffre2.Text = chiffre2d
End If
calcul1.signe1.Text = "x"
ElseIf operation = 4 Then
If chiffre2d > chiffre1g Then
calcul1.chiffre1.Text = chiffre2d
calcul1.chiffre2.Text = chiffre1g
Else
calcul1.chiffre1.Text = chiffre1g
calcul1.chiffre2.Text = chiffre2d
End If
calcul1.signe1.Text = ":"
End If
' Row 2 follows the same operation rules, using the right-hand neighbour's g value.
If trd1 = 1 Then
If operation = 1 Then
calcul1.chiffre3.Text = chiffre3g
calcul1.chiffre4.Text = chiffre1d
calcul1.signe2.Text = "+"
ElseIf operation = 2 Then
If chiffre3g > chiffre1d Then
calcul1.chiffre3.Text = chiffre3g
calcul1.chiffre4.Text = chiffre1d
Else
calcul1.chiffre3.Text = chiffre1d
calcul1.chiffre4.Text = chiffre3g
End If
calcul1.signe2.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int(2 * Rnd() + 1)
If mul = 1 Then
calcul1.chiffre3.Text = chiffre3g
calcul1.chiffre4.Text = chiffre1d
Else
calcul1.chiffre3.Text = chiffre1d
calcul1.chiffre4.Text = chiffre3g
End If
calcul1.signe2.Text = "x"
ElseIf operation = 4 Then
If chiffre3g > chiffre1d Then
calcul1.chiffre3.Text = chiffre3g
calcul1.chiffre4.Text = chiffre1d
Else
calcul1.chiffre3.Text = chiffre1d
calcul1.chiffre4.Text = chiffre3g
End If
calcul1.signe2.Text = ":"
End If
End If
If trh1 = 1 Then
If operation = 1 Then
calcul1.chiffre5.Text = chiffre4b
calcul1.chiffre6.Text = chiffre1h
calcul1.signe3.Text = "+"
ElseIf operation = 2 Then
If chiffre4b > chiffre1h Then
calcul1.chiffre5.Text = chiffre4b
calcul1.chiffre6.Text = chiffre1h
Else
calcul1.chiffre5.Text = chiffre1h
calcul1.chiffre6.Text = chiffre4b
End If
calcul1.signe3.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int(2 * Rnd() + 1)
If mul = 1 Then
calcul1.chiffre5.Text = chiffre4b
calcul1.chiffre6.Text = chiffre1h
Else
calcul1.chiffre5.Text = chiffre1h
calcul1.chiffre6.Text = chiffre4b
End If
calcul1.signe3.Text = "x"
ElseIf operation = 4 Then
If chiffre4b > chiffre1h Then
calcul1.chiffre5.Text = chiffre4b
calcul1.chiffre6.Text = chiffre1h
Else
calcul1.chiffre5.Text = chiffre1h
calcul1.chiffre6.Text = chiffre4b
End If
calcul1.signe3.Text = ":"
End If
End If
' A row whose neighbour was not found shows "/" with its answer box disabled. The total is
' disabled only when both optional rows are missing.
If trd1 = 0 Then
calcul1.chiffre3.Text = "/"
calcul1.chiffre4.Text = "/"
calcul1.resultat2.Text = "/"
calcul1.resultat2.Enabled = False
End If
If trh1 = 0 Then
calcul1.chiffre5.Text = "/"
calcul1.chiffre6.Text = "/"
calcul1.resultat3.Text = "/"
calcul1.resultat3.Enabled = False
End If
If trd1 = 0 And trh1 = 0 Then
calcul1.total.Text = "/"
calcul1.total.Enabled = False
End If
' With chiffremultiple equal to 1, each operand label gets nombrechiffre followed by " x", but m3
' to m6 only for rows that exist.
If chiffremultiple = 1 Then
calcul1.m1.Text = nombrechiffre & " x"
calcul1.m2.Text = nombrechiffre & " x"
If trd1 = 1 Then
calcul1.m3.Text = nombrechiffre & " x"
calcul1.m4.Text = nombrechiffre & " x"
End If
If trh1 = 1 Then
calcul1.m5.Text = nombrechiffre & " x"
calcul1.m6.Text = nombrechiffre & " x"
End If
End If
End If
' Attempt 2 mirrors attempt 1 on the other side. The slot is 30 pixels left of the anchor, so an
' anchor at Left 100 gives Left 70. The anchor's g side must be colour 2 or 4, and gauche is set
' to 1 on success.
If trg1 = 0 Then
For a = 1 To 61
For b = 1 To 5 Step +2
triangle = "triangle" & a & "_" & b
For Each ctrl In Panel1.Controls
If ctrl.Name = triangle Then
If ctrl.Enabled = False And triangle11_6.Top < socle1.Top - triangle1_1.Height Then
couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
couleur_triangle()
If ((triangle11_6.Top - ctrl.Top <= 10) And (triangle11_6.Top - ctrl.Top >= -10) And (triangle11_6.Left - (ctrl.Left - 30) <= 10) And (triangle11_6.Left - (ctrl.Left - 30) >= -10)) Then
If couleur = 2 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle, 9, 12) & "g"
chiffrage()
chiffre2g = chiffreg
triangle11_6.Top = ctrl.Top
triangle11_6.Left = ctrl.Left - 30
triangle11_6.Enabled = False
trg2 = 1
gauche = 1
Else
triangle11_6.Top = triangle11_1.Top
triangle11_6.Left = triangle11_1.Left
Exit Sub
End If
End If
End If
End If
Next ctrl
Next b
Next a
' The second neighbour sits exactly 30 pixels further left at the same Top and is read through its
' d side into chiffre3d.
If trg2 = 1 Then
For c = 1 To 61
For d = 1 To 5 Step +2
triangle2 = "triangle" & c & "_" & d
For Each ctrl2 In Panel1.Controls
If ctrl2.Name = triangle2 Then
If ctrl2.Enabled = False Then
couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
couleur_triangle()
If triangle11_6.Left - 30 = ctrl2.Left And triangle11_6.Top = ctrl2.Top Then
If couleur = 1 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
chiffrage()
chiffre3d = chiffred
trd2 = 1
Else
triangle11_6.Top = triangle11_1.Top
triangle11_6.Left = triangle11_1.Left
triangle11_6.Enabled = True
Exit Sub
End If
End If
End If
End If
Next ctrl2
Next d
Next c
End If
' This is the same check above the piece as in attempt 1, writing chiffre4b and trh2.
If trg2 = 1 Then
For f = 1 To 61
For g = 1 To 5 Step +2
triangle3 = "triangle" & f & "_" & g
For Each ctrl3 In Panel1.Controls
If ctrl3.Name = triangle3 Then
If ctrl3.Enabled = False Then
couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
couleur_triangle()
If triangle11_6.Top - 53 = ctrl3.Top And triangle11_6.Left = ctrl3.Left Then
If couleur = 3 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
chiffrage()
chiffre4b = chiffreb
trh2 = 1
Else
triangle11_6.Top = triangle11_1.Top
triangle11_6.Left = triangle11_1.Left
triangle11_6.Enabled = True
Exit Sub
End If
End If
End If
End If
Next ctrl3
Next g
Next f
End If
' The overlap rejection is repeated after attempt 2's snap, with the same early exit.
For h = 1 To 61
For i = 2 To 6 Step +2
triangle4 = "triangle" & h & "_" & i
For Each ctrl4 In Panel1.Controls
If ctrl4.Name = triangle4 Then
If ctrl4.Enabled = False Then
If triangle11_6.Top = ctrl4.Top And triangle11_6.Left = ctrl4.Left And ctrl4.Name <> "triangle11_6" Then
triangle11_6.Enabled = True
triangle11_6.Top = triangle11_1.Top
triangle11_6.Left = triangle11_1.Left
triangle11_6.Enabled = True
Exit Sub
End If
End If
End If
Next ctrl4
Next i
Next h
' Attempt 2's rows are: the anchor's g value with chiffre1d, the left neighbour's d value with
' chiffre1g, and the upper piece's b value with chiffre1h.
If trg2 = 1 Then
calcul2 = New calculseul
calcul2.Show()
If operation = 1 Then
calcul2.chiffre1.Text = chiffre2g
calcul2.chiffre2.Text = chiffre1d
calcul2.signe1.Text = "+"
ElseIf operation = 2 Then
If chiffre2g > chiffre1d Then
calcul2.chiffre1.Text = chiffre2g
calcul2.chiffre2.Text = chiffre1d
Else
calcul2.chiffre1.Text = chiffre1d
calcul2.chiffre2.Text = chiffre2g
End If
calcul2.signe1.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int(2 * Rnd() + 1)
If mul = 1 Then
calcul2.chiffre1.Text = chiffre2g
calcul2.chiffre2.Text = chiffre1d
Else
calcul2.chiffre1.Text = chiffre1d
calcul2.chiffre2.Text = chiffre2g
End If
calcul2.signe1.Text = "x"
ElseIf operation = 4 Then
If chiffre2g > chiffre1d Then
calcul2.chiffre1.Text = chiffre2g
calcul2.chiffre2.Text = chiffre1d
Else
calcul2.chiffre1.Text = chiffre1d
calcul2.chiffre2.Text = chiffre2g
End If
calcul2.signe1.Text = ":"
End If
If trd2 = 1 Then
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
If trh2 = 1 Then
If operation = 1 Then
calcul2.chiffre5.Text = chiffre4b
calcul2.chiffre6.Text = chiffre1h
calcul2.signe3.Text = "+"
ElseIf operation = 2 Then
If chiffre4b > chiffre1h Then
calcul2.chiffre5.Text = chiffre4b
calcul2.chiffre6.Text = chiffre1h
Else
calcul2.chiffre5.Text = chiffre1h
calcul2.chiffre6.Text = chiffre4b
End If
calcul2.signe3.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int(2 * Rnd() + 1)
If mul = 1 Then
calcul2.chiffre5.Text = chiffre4b
calcul2.chiffre6.Text = chiffre1h
Else
calcul2.chiffre5.Text = chiffre1h
calcul2.chiffre6.Text = chiffre4b
End If
calcul2.signe3.Text = "x"
ElseIf operation = 4 Then
If chiffre4b > chiffre1h Then
calcul2.chiffre5.Text = chiffre4b
calcul2.chiffre6.Text = chiffre1h
Else
calcul2.chiffre5.Text = chiffre1h
calcul2.chiffre6.Text = chiffre4b
End If
calcul2.signe3.Text = ":"
End If
End If
If trd2 = 0 Then
calcul2.chiffre3.Text = "/"
calcul2.chiffre4.Text = "/"
calcul2.resultat2.Text = "/"
calcul2.resultat2.Enabled = False
End If
If trh2 = 0 Then
calcul2.chiffre5.Text = "/"
calcul2.chiffre6.Text = "/"
calcul2.resultat3.Text = "/"
calcul2.resultat3.Enabled = False
End If
If trd2 = 0 And trh2 = 0 Then
calcul2.total.Text = "/"
calcul2.total.Enabled = False
End If
If chiffremultiple = 1 Then
calcul2.m1.Text = nombrechiffre & " x"
calcul2.m2.Text = nombrechiffre & " x"
If trd2 = 1 Then
calcul2.m3.Text = nombrechiffre & " x"
calcul2.m4.Text = nombrechiffre & " x"
End If
If trh2 = 1 Then
calcul2.m5.Text = nombrechiffre & " x"
calcul2.m6.Text = nombrechiffre & " x"
End If
End If
End If
End If
' Attempt 3 places the piece 53 pixels under an anchor in the same column. The anchor's b side
' must be colour 3 or 4.
If trg1 = 0 And trg2 = 0 Then
For a = 1 To 61
For b = 1 To 5 Step +2
triangle = "triangle" & a & "_" & b
For Each ctrl In Panel1.Controls
If ctrl.Name = triangle Then
If ctrl.Enabled = False And triangle11_6.Top < socle1.Top - triangle1_1.Height Then
couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
couleur_triangle()
' For example, an anchor at Top 200, Left 100 and a drop at Top 250, Left 104 give offsets -3 and
' 4, so the piece snaps to Top 253, Left 100.
If ((triangle11_6.Top - ctrl.Top - 53 <= 10) And (triangle11_6.Top - ctrl.Top - 53 >= -10) And (triangle11_6.Left - ctrl.Left <= 10) And (triangle11_6.Left - ctrl.Left >= -10)) Then
If couleur = 3 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle, 9, 12) & "b"
chiffrage()
chiffre2b = chiffreb
triangle11_6.Top = ctrl.Top + 53
triangle11_6.Left = ctrl.Left
triangle11_6.Enabled = False
trg3 = 1
Else
triangle11_6.Top = triangle11_1.Top
triangle11_6.Left = triangle11_1.Left
Exit Sub
End If
End If
End If
End If
Next ctrl
Next b
Next a
' The left neighbour of the lowered piece, 30 pixels away at the same Top, is read through its d
' side into chiffre3d for row 2.
If trg3 = 1 Then
For c = 1 To 61
For d = 1 To 5 Step +2
triangle2 = "triangle" & c & "_" & d
For Each ctrl2 In Panel1.Controls
If ctrl2.Name = triangle2 Then
If ctrl2.Enabled = False Then
couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
couleur_triangle()
If triangle11_6.Left - 30 = ctrl2.Left And triangle11_6.Top = ctrl2.Top Then
If couleur = 1 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
chiffrage()
chiffre3d = chiffred
trd3 = 1
Else
triangle11_6.Top = triangle11_1.Top
triangle11_6.Left = triangle11_1.Left
triangle11_6.Enabled = True
Exit Sub
End If
End If
End If
End If
Next ctrl2
Next d
Next c
End If
' The right neighbour, 30 pixels away at the same Top, is read through its g side into chiffre4g
' for row 3.
If trg3 = 1 Then
For f = 1 To 61
For g = 1 To 5 Step +2
triangle3 = "triangle" & f & "_" & g
For Each ctrl3 In Panel1.Controls
If ctrl3.Name = triangle3 Then
If ctrl3.Enabled = False Then
couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
couleur_triangle()
If triangle11_6.Left + 30 = ctrl3.Left And triangle11_6.Top = ctrl3.Top Then
If couleur = 2 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
chiffrage()
chiffre4g = chiffreg
trh3 = 1
Else
triangle11_6.Top = triangle11_1.Top
triangle11_6.Left = triangle11_1.Left
triangle11_6.Enabled = True
Exit Sub
End If
End If
End If
End If
Next ctrl3
Next g
Next f
End If
' The overlap rejection runs a third time, after attempt 3's snap.
For h = 1 To 61
For i = 2 To 6 Step +2
triangle4 = "triangle" & h & "_" & i
For Each ctrl4 In Panel1.Controls
If ctrl4.Name = triangle4 Then
If ctrl4.Enabled = False Then
If triangle11_6.Top = ctrl4.Top And triangle11_6.Left = ctrl4.Left And ctrl4.Name <> "triangle11_6" Then
triangle11_6.Enabled = True
triangle11_6.Top = triangle11_1.Top
triangle11_6.Left = triangle11_1.Left
triangle11_6.Enabled = True
Exit Sub
End If
End If
End If
Next ctrl4
Next i
Next h
' Attempt 3's rows are: the anchor's b value with chiffre1h, the left neighbour's d value with
' chiffre1g, and the right neighbour's g value with chiffre1d.
If trg3 = 1 Then
calcul3 = New calculseul
calcul3.Show()
If operation = 1 Then
calcul3.chiffre1.Text = chiffre2b
calcul3.chiffre2.Text = chiffre1h
calcul3.signe1.Text = "+"
ElseIf operation = 2 Then
If chiffre2b > chiffre1h Then
calcul3.chiffre1.Text = chiffre2b
calcul3.chiffre2.Text = chiffre1h
Else
calcul3.chiffre1.Text = chiffre1h
calcul3.chiffre2.Text = chiffre2b
End If
calcul3.signe1.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int(2 * Rnd() + 1)
If mul = 1 Then
calcul3.chiffre1.Text = chiffre2b
calcul3.chiffre2.Text = chiffre1h
Else
calcul3.chiffre1.Text = chiffre1h
calcul3.chiffre2.Text = chiffre2b
End If
calcul3.signe1.Text = "x"
ElseIf operation = 4 Then
If chiffre2b > chiffre1h Then
calcul3.chiffre1.Text = chiffre2b
calcul3.chiffre2.Text = chiffre1h
Else
calcul3.chiffre1.Text = chiffre1h
calcul3.chiffre2.Text = chiffre2b
End If
calcul3.signe1.Text = ":"
End If
If trd3 = 1 Then
If operation = 1 Then
calcul3.chiffre3.Text = chiffre3d
calcul3.chiffre4.Text = chiffre1g
calcul3.signe2.Text = "+"
ElseIf operation = 2 Then
If chiffre3d > chiffre1g Then
calcul3.chiffre3.Text = chiffre3d
calcul3.chiffre4.Text = chiffre1g
Else
calcul3.chiffre3.Text = chiffre1g
calcul3.chiffre4.Text = chiffre3d
End If
calcul3.signe2.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int(2 * Rnd() + 1)
If mul = 1 Then
calcul3.chiffre3.Text = chiffre3d
calcul3.chiffre4.Text = chiffre1g
Else
calcul3.chiffre3.Text = chiffre1g
calcul3.chiffre4.Text = chiffre3d
End If
calcul3.signe2.Text = "x"
ElseIf operation = 4 Then
If chiffre3d > chiffre1g Then
calcul3.chiffre3.Text = chiffre3d
calcul3.chiffre4.Text = chiffre1g
Else
calcul3.chiffre3.Text = chiffre1g
calcul3.chiffre4.Text = chiffre3d
End If
calcul3.signe2.Text = ":"
End If
End If
If trh3 = 1 Then
If operation = 1 Then
calcul3.chiffre5.Text = chiffre4g
calcul3.chiffre6.Text = chiffre1d
calcul3.signe3.Text = "+"
ElseIf operation = 2 Then
If chiffre4g > chiffre1d Then
calcul3.chiffre5.Text = chiffre4g
calcul3.chiffre6.Text = chiffre1d
Else
calcul3.chiffre5.Text = chiffre1d
calcul3.chiffre6.Text = chiffre4g
End If
calcul3.signe3.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int(2 * Rnd() + 1)
If mul = 1 Then
calcul3.chiffre5.Text = chiffre4g
calcul3.chiffre6.Text = chiffre1d
Else
calcul3.chiffre5.Text = chiffre1d
calcul3.chiffre6.Text = chiffre4g
End If
calcul3.signe3.Text = "x"
ElseIf operation = 4 Then
If chiffre4g > chiffre1d Then
calcul3.chiffre5.Text = chiffre4g
calcul3.chiffre6.Text = chiffre1d
Else
calcul3.chiffre5.Text = chiffre1d
calcul3.chiffre6.Text = chiffre4g
End If
calcul3.signe3.Text = ":"
End If
End If
If trd3 = 0 Then
calcul3.chiffre3.Text = "/"
calcul3.chiffre4.Text = "/"
calcul3.resultat2.Text = "/"
calcul3.resultat2.Enabled = False
End If
If trh3 = 0 Then
calcul3.chiffre5.Text = "/"
calcul3.chiffre6.Text = "/"
calcul3.resultat3.Text = "/"
calcul3.resultat3.Enabled = False
End If
If trd3 = 0 And trh3 = 0 Then
calcul3.total.Text = "/"
calcul3.total.Enabled = False
End If
If chiffremultiple = 1 Then
calcul3.m1.Text = nombrechiffre & " x"
calcul3.m2.Text = nombrechiffre & " x"
If trd3 = 1 Then
calcul3.m3.Text = nombrechiffre & " x"
calcul3.m4.Text = nombrechiffre & " x"
End If
If trh3 = 1 Then
calcul3.m5.Text = nombrechiffre & " x"
calcul3.m6.Text = nombrechiffre & " x"
End If
End If
End If
End If
' When no attempt found an anchor, the piece returns to triangle11_1's position and stays enabled.
If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
triangle11_6.Top = triangle11_1.Top
triangle11_6.Left = triangle11_1.Left
End If
' This point is reached only when no rejection exited earlier, so compteurtriangle counts accepted
' placements. compteur shows the new count.
If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
compteurtriangle += 1
compteur.Text = compteurtriangle
End If
End Sub

End Class
