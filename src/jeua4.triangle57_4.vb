' Handles the mouse-up that ends a drag of the triangle57_4 piece inside Panel1. It tries three
' placements in turn: beside a placed triangle on its left, beside one on its right, then below
' one. A placement is accepted only when the colour codes of the touching edges are allowed. On
' success the piece snaps into place and is disabled, any further touching neighbours are found,
' and a calculseul form is filled with one sum per touching edge from the numbers gathered through
' chiffrage. A refused or unplaced drop sends the piece back to triangle57_1's position; a placed
' one adds one to the counter.
Imports AxTransPicture
Imports System.Math

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The whole handler works on form-level state: the tr* flags, the chiffre* numbers,
    ''' couleur/couleur1 and chiffre, which couleur_triangle and chiffrage read or set between
    ''' steps.
    ''' </summary>
    Private Sub triangle57_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_4.MouseUpEvent

' A right-click hides this piece and brings triangle57_5 to the front. The rest of the handler does
' not run for triangle57_4.
If e.button = 2 Then
triangle57_4.Visible = False
triangle57_5.Visible = True
triangle57_5.BringToFront()
Exit Sub
End If


' Only a left release ends the drag, but the snapping logic below runs for any button other than
' 2.
If e.button = 1 Then
_mouseDown = False
End If

trg1 = 0
trd1 = 0
trh1 = 0
trg2 = 0
trd2 = 0
trh2 = 0
trg3 = 0
trd3 = 0
trh3 = 0
' These are this piece's own numbers for its g, d and h edges. They are the fixed second operand
' in every sum below.
chiffre1g = 6
chiffre1d = 1
chiffre1h = 3


' Pass 1 looks for a placed triangle that the piece would sit 30 px to the right of. Only names
' ending _1, _3 or _5 are tried, because the loop on b steps by 2.
For a = 1 To 61
For b = 1 To 5 Step 2

' Controls are matched by name, so every Panel1 control is scanned for each of the 61×3 candidate
' names.
triangle = "triangle" & a & "_" & b

For Each ctrl In Panel1.Controls
If ctrl.Name = triangle Then
' A candidate counts only if it is disabled, which is how a placed piece is marked. The dragged
' piece must also be above socle1 by at least one triangle height, so drops on or near the base
' never snap.
If ctrl.Enabled = False And triangle57_4.Top < (socle1.Top - triangle1_1.Height) Then
' Mid from position 9 drops the 8 letters of "triangle". For triangle12_3 this gives couleur1 =
' "coul12_3d", the key for that triangle's d edge. couleur is tested right after couleur_triangle
' runs.
couleur1 = "coul" & Mid(triangle, 9, 12) + "d"
Call couleur_triangle()

' Within 10 px of the slot ctrl.Left+30 counts as a hit. For example, with ctrl at Top 100, Left
' 200 and the piece dropped at Top 105, Left 236, |5| ≤ 10 and |236−200−30| = 6 ≤ 10, so it snaps
' to 100, 230.
If (Abs(triangle57_4.Top - ctrl.Top) <= 10 And (Abs(triangle57_4.Left - ctrl.Left - 30)) <= 10) Then
 ' Only colour codes 3 or 4 on the neighbour's d edge accept this piece. Any other code refuses
 ' the whole drop.
 If couleur = 3 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle, 9, 12) + "d"
Call chiffrage()
' chiffred, read after chiffrage, is the neighbour's number on the touching edge. It is paired
' with chiffre1g in the first sum.
chiffre2d = chiffred
triangle57_4.Top = ctrl.Top
triangle57_4.Left = ctrl.Left + 30
' Disabling marks the piece as placed. This is also what lets other pieces' handlers find it with
' the same Enabled = False test.
triangle57_4.Enabled = False
trg1 = 1
Else
' On a refused colour the piece goes back to triangle57_1's spot and the handler stops, so no form
' opens and the counter is unchanged.
triangle57_4.Top = triangle57_1.Top
triangle57_4.Left = triangle57_1.Left
Exit Sub
End If
End If
End If
End If
Next
Next
Next


' With the piece snapped, its coordinates are exact. A second neighbour therefore must sit at
' exactly Left+30 on the same row, with no tolerance.
If trg1 = 1 Then
For c = 1 To 61
For d = 1 To 5 Step 2

triangle2 = "triangle" & c & "_" & d

For Each ctrl2 In Panel1.Controls
If ctrl2.Name = triangle2 Then
If ctrl2.Enabled = False Then
couleur1 = "coul" & Mid(triangle2, 9, 12) + "g"
Call couleur_triangle()
If triangle57_4.Left + 30 = ctrl2.Left And triangle57_4.Top = ctrl2.Top Then
 ' Codes 1 to 4 all accept on this g edge. A disallowed code undoes the snap, re-enables the piece
 ' and exits.
 If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle2, 9, 12) + "g"
Call chiffrage()
chiffre3g = chiffreg
trd1 = 1
Else
triangle57_4.Top = triangle57_1.Top
triangle57_4.Left = triangle57_1.Left
triangle57_4.Enabled = True
Exit Sub
End If
End If
End If
End If
Next
Next
Next
End If

' A third neighbour must be exactly 53 px above at the same Left. 53 is the row height used for
' every vertical adjacency here.
If trg1 = 1 Then
For f = 1 To 61
For g = 1 To 5 Step 2

triangle3 = "triangle" & f & "_" & g

For Each ctrl3 In Panel1.Controls
If ctrl3.Name = triangle3 Then
If ctrl3.Enabled = False Then
couleur1 = "coul" & Mid(triangle3, 9, 12) + "b"
Call couleur_triangle()
If triangle57_4.Top - 53 = ctrl3.Top And triangle57_4.Left = ctrl3.Left Then
 If couleur = 2 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle3, 9, 12) + "b"
Call chiffrage()
chiffre4b = chiffreb
trh1 = 1
Else
triangle57_4.Top = triangle57_1.Top
triangle57_4.Left = triangle57_1.Left
triangle57_4.Enabled = True
Exit Sub
End If
End If
End If
End If
Next
Next
Next
End If


' This rejects a drop onto a slot already held by a placed even-numbered triangle (_2, _4, _6).
' That undoes a snap made above.
For h = 1 To 61
For i = 2 To 6 Step 2

triangle4 = "triangle" & h & "_" & i

For Each ctrl4 In Panel1.Controls
If ctrl4.Name = triangle4 Then
If ctrl4.Enabled = False Then

' The name test is needed because triangle57_4 is itself even-numbered and was just disabled, so
' without it the piece would always collide with itself.
If triangle57_4.Top = ctrl4.Top And triangle57_4.Left = ctrl4.Left And ctrl4.Name <> "triangle57_4" Then
triangle57_4.Enabled = True
triangle57_4.Top = triangle57_1.Top
triangle57_4.Left = triangle57_1.Left
triangle57_4.Enabled = True
Exit Sub
End If
End If
End If
Next
Next
Next

' One calculseul form is opened per successful placement. Row 1 is always filled; rows 2 and 3 are
' filled only when trd1 and trh1 are set.
If trg1 = 1 Then
Dim _calculseul As calculseul = New calculseul()
_calculseul.Show()

' For + the neighbour's number comes first. For - and : the larger number goes first, so
' subtraction never goes below zero. For example, chiffre2d = 2 and chiffre1g = 6 gives "6 - 2".
If operation = 1 Then
_calculseul.chiffre1.Text = chiffre2d
_calculseul.chiffre2.Text = chiffre1g
_calculseul.signe1.Text = "+"
ElseIf operation = 2 Then
If chiffre2d > chiffre1g = True Then
_calculseul.chiffre1.Text = chiffre2d
_calculseul.chiffre2.Text = chiffre1g
Else
_calculseul.chiffre1.Text = chiffre1g
_calculseul.chiffre2.Text = chiffre2d
End If
_calculseul.signe1.Text = "-"
ElseIf operation = 3 Then
' Int(2*Rnd()+1) yields 1 or 2, so multiplication shows the two factors in a random order.
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
_calculseul.chiffre1.Text = chiffre2d
_calculseul.chiffre2.Text = chiffre1g
Else
_calculseul.chiffre1.Text = chiffre1g
_calculseul.chiffre2.Text = chiffre2d
End If
_calculseul.signe1.Text = "x"
ElseIf operation = 4 Then
If chiffre2d > chiffre1g = True Then
_calculseul.chiffre1.Text = chiffre2d
_calculseul.chiffre2.Text = chiffre1g
Else
_calculseul.chiffre1.Text = chiffre1g
_calculseul.chiffre2.Text = chiffre2d
End If
_calculseul.signe1.Text = ":"
End If
If trd1 = 1 Then

If operation = 1 Then
_calculseul.chiffre3.Text = chiffre3g
_calculseul.chiffre4.Text = chiffre1d
_calculseul.signe2.Text = "+"
ElseIf operation = 2 Then
If chiffre3g > chiffre1d = True Then
_calculseul.chiffre3.Text = chiffre3g
_calculseul.chiffre4.Text = chiffre1d
Else
_calculseul.chiffre3.Text = chiffre1d
_calculseul.chiffre4.Text = chiffre3g
End If
_calculseul.signe2.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
_calculseul.chiffre3.Text = chiffre3g
_calculseul.chiffre4.Text = chiffre1d
Else
_calculseul.chiffre3.Text = chiffre1d
_calculseul.chiffre4.Text = chiffre3g
End If
_calculseul.signe2.Text = "x"
ElseIf operation = 4 Then
If chiffre3g > chiffre1d = True Then
_calculseul.chiffre3.Text = chiffre3g
_calculseul.chiffre4.Text = chiffre1d
Else
_calculseul.chiffre3.Text = chiffre1d
_calculseul.chiffre4.Text = chiffre3g
End If
_calculseul.signe2.Text = ":"
End If
End If

If trh1 = 1 Then

If operation = 1 Then
_calculseul.chiffre5.Text = chiffre4b
_calculseul.chiffre6.Text = chiffre1h
_calculseul.signe3.Text = "+"
ElseIf operation = 2 Then
If chiffre4b > chiffre1h = True Then
_calculseul.chiffre5.Text = chiffre4b
_calculseul.chiffre6.Text = chiffre1h
Else
_calculseul.chiffre5.Text = chiffre1h
_calculseul.chiffre6.Text = chiffre4b
End If
_calculseul.signe3.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
_calculseul.chiffre5.Text = chiffre4b
_calculseul.chiffre6.Text = chiffre1h
Else
_calculseul.chiffre5.Text = chiffre1h
_calculseul.chiffre6.Text = chiffre4b
End If
_calculseul.signe3.Text = "x"
ElseIf operation = 4 Then
If chiffre4b > chiffre1h = True Then
_calculseul.chiffre5.Text = chiffre4b
_calculseul.chiffre6.Text = chiffre1h
Else
_calculseul.chiffre5.Text = chiffre1h
_calculseul.chiffre6.Text = chiffre4b
End If
_calculseul.signe3.Text = ":"
End If
End If


' A missing second neighbour blanks row 2 with "/" and disables its answer box. This overwrites
' anything set above.
If trd1 = 0 Then
_calculseul.chiffre3.Text = "/"
_calculseul.chiffre4.Text = "/"
_calculseul.resultat2.Text = "/"
_calculseul.resultat2.Enabled = False
End If


If trh1 = 0 Then
_calculseul.chiffre5.Text = "/"
_calculseul.chiffre6.Text = "/"
_calculseul.resultat3.Text = "/"
_calculseul.resultat3.Enabled = False
End If


' With only one edge touching, there is nothing to total, so the total box is disabled too.
If trd1 = 0 And trh1 = 0 Then
_calculseul.total.Text = "/"
_calculseul.total.Enabled = False
End If

' When chiffremultiple is 1, each shown operand gets a prefix of nombrechiffre followed by " x".
' Rows left blank get no prefix.
If chiffremultiple = 1 Then
_calculseul.m1.Text = nombrechiffre & " x"
_calculseul.m2.Text = nombrechiffre & " x"
If trd1 = 1 Then
_calculseul.m3.Text = nombrechiffre & " x"
_calculseul.m4.Text = nombrechiffre & " x"
End If
If trh1 = 1 Then
_calculseul.m5.Text = nombrechiffre & " x"
_calculseul.m6.Text = nombrechiffre & " x"
End If
End If
End If


' Pass 2 runs only if pass 1 found nothing. It mirrors pass 1 with the piece to the left of a
' placed triangle, testing that triangle's g edge.
If trg1 = 0 Then
For a = 1 To 61
For b = 1 To 5 Step 2

triangle = "triangle" & a & "_" & b

For Each ctrl In Panel1.Controls
If ctrl.Name = triangle Then
If ctrl.Enabled = False And triangle57_4.Top < (socle1.Top - triangle1_1.Height) Then
couleur1 = "coul" & Mid(triangle, 9, 12) + "g"
Call couleur_triangle()

' The slot here is ctrl.Left−30. For example, ctrl.Left = 200 and a drop at 165 gives |165−200+30|
' = 5, which snaps to 170.
If (Abs(triangle57_4.Top - ctrl.Top) <= 10 And (Abs(triangle57_4.Left - ctrl.Left + 30)) <= 10) Then
 If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle, 9, 12) + "g"
Call chiffrage()
chiffre2g = chiffreg
triangle57_4.Top = ctrl.Top
triangle57_4.Left = ctrl.Left - 30
triangle57_4.Enabled = False
trg2 = 1
' gauche is set only by this pass and is not read again in this handler.
gauche = 1
Else
triangle57_4.Top = triangle57_1.Top
triangle57_4.Left = triangle57_1.Left
Exit Sub
End If
End If
End If
End If
Next
Next
Next

' The second neighbour here is exactly 30 px further left, and its d edge must be 3 or 4.
If trg2 = 1 Then
For c = 1 To 61
For d = 1 To 5 Step 2

triangle2 = "triangle" & c & "_" & d

For Each ctrl2 In Panel1.Controls
If ctrl2.Name = triangle2 Then
If ctrl2.Enabled = False Then
couleur1 = "coul" & Mid(triangle2, 9, 12) + "d"
Call couleur_triangle()
If triangle57_4.Left - 30 = ctrl2.Left And triangle57_4.Top = ctrl2.Top Then
 If couleur = 3 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle2, 9, 12) + "d"
Call chiffrage()
chiffre3d = chiffred
trd2 = 1
Else
triangle57_4.Top = triangle57_1.Top
triangle57_4.Left = triangle57_1.Left
triangle57_4.Enabled = True
Exit Sub
End If
End If
End If
End If
Next
Next
Next
End If

' The above-neighbour check is the same as in pass 1 and reuses chiffre4b and the third row.
If trg2 = 1 Then
For f = 1 To 61
For g = 1 To 5 Step 2

triangle3 = "triangle" & f & "_" & g

For Each ctrl3 In Panel1.Controls
If ctrl3.Name = triangle3 Then
If ctrl3.Enabled = False Then
couleur1 = "coul" & Mid(triangle3, 9, 12) + "b"
Call couleur_triangle()
If (triangle57_4.Top - 53) = ctrl3.Top And triangle57_4.Left = ctrl3.Left Then
 If couleur = 2 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle3, 9, 12) + "b"
Call chiffrage()
chiffre4b = chiffreb
trh2 = 1
Else
triangle57_4.Top = triangle57_1.Top
triangle57_4.Left = triangle57_1.Left
triangle57_4.Enabled = True
Exit Sub
End If
End If
End If
End If
Next
Next
Next
End If


' This collision check sits inside the trg1 = 0 block, so it also runs after a failed pass 2.
For h = 1 To 61
For i = 2 To 6 Step 2

triangle4 = "triangle" & h & "_" & i

For Each ctrl4 In Panel1.Controls
If ctrl4.Name = triangle4 Then
If ctrl4.Enabled = False Then
If triangle57_4.Top = ctrl4.Top And triangle57_4.Left = ctrl4.Left And ctrl4.Name <> "triangle57_4" Then
triangle57_4.Enabled = True
triangle57_4.Top = triangle57_1.Top
triangle57_4.Left = triangle57_1.Left
triangle57_4.Enabled = True
Exit Sub
End If
End If
End If
Next
Next
Next

If trg2 = 1 Then
Dim _calculseul As calculseul = New calculseul()
_calculseul.Show()

' Row 1 pairs the left neighbour's g number with this piece's d number (chiffre1d). The ordering
' rules are the same as in pass 1.
If operation = 1 Then
_calculseul.chiffre1.Text = chiffre2g
_calculseul.chiffre2.Text = chiffre1d
_calculseul.signe1.Text = "+"
ElseIf operation = 2 Then
If chiffre2g > chiffre1d = True Then
_calculseul.chiffre1.Text = chiffre2g
_calculseul.chiffre2.Text = chiffre1d
Else
_calculseul.chiffre1.Text = chiffre1d
_calculseul.chiffre2.Text = chiffre2g
End If
_calculseul.signe1.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
_calculseul.chiffre1.Text = chiffre2g
_calculseul.chiffre2.Text = chiffre1d
Else
_calculseul.chiffre1.Text = chiffre1d
_calculseul.chiffre2.Text = chiffre2g
End If
_calculseul.signe1.Text = "x"
ElseIf operation = 4 Then
If chiffre2g > chiffre1d = True Then
_calculseul.chiffre1.Text = chiffre2g
_calculseul.chiffre2.Text = chiffre1d
Else
_calculseul.chiffre1.Text = chiffre1d
_calculseul.chiffre2.Text = chiffre2g
End If
_calculseul.signe1.Text = ":"
End If
If trd2 = 1 Then

If operation = 1 Then
_calculseul.chiffre3.Text = chiffre3d
_calculseul.chiffre4.Text = chiffre1g
_calculseul.signe2.Text = "+"
ElseIf operation = 2 Then
If chiffre3d > chiffre1g = True Then
_calculseul.chiffre3.Text = chiffre3d
_calculseul.chiffre4.Text = chiffre1g
Else
_calculseul.chiffre3.Text = chiffre1g
_calculseul.chiffre4.Text = chiffre3d
End If
_calculseul.signe2.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
_calculseul.chiffre3.Text = chiffre3d
_calculseul.chiffre4.Text = chiffre1g
Else
_calculseul.chiffre3.Text = chiffre1g
_calculseul.chiffre4.Text = chiffre3d
End If
_calculseul.signe2.Text = "x"
ElseIf operation = 4 Then
If chiffre3d > chiffre1g = True Then
_calculseul.chiffre3.Text = chiffre3d
_calculseul.chiffre4.Text = chiffre1g
Else
_calculseul.chiffre3.Text = chiffre1g
_calculseul.chiffre4.Text = chiffre3d
End If
_calculseul.signe2.Text = ":"
End If
End If


If trh2 = 1 Then

If operation = 1 Then
_calculseul.chiffre5.Text = chiffre4b
_calculseul.chiffre6.Text = chiffre1h
_calculseul.signe3.Text = "+"
ElseIf operation = 2 Then
If chiffre4b > chiffre1h = True Then
_calculseul.chiffre5.Text = chiffre4b
_calculseul.chiffre6.Text = chiffre1h
Else
_calculseul.chiffre5.Text = chiffre1h
_calculseul.chiffre6.Text = chiffre4b
End If
_calculseul.signe3.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
_calculseul.chiffre5.Text = chiffre4b
_calculseul.chiffre6.Text = chiffre1h
Else
_calculseul.chiffre5.Text = chiffre1h
_calculseul.chiffre6.Text = chiffre4b
End If
_calculseul.signe3.Text = "x"
ElseIf operation = 4 Then
If chiffre4b > chiffre1h = True Then
_calculseul.chiffre5.Text = chiffre4b
_calculseul.chiffre6.Text = chiffre1h
Else
_calculseul.chiffre5.Text = chiffre1h
_calculseul.chiffre6.Text = chiffre4b
End If
_calculseul.signe3.Text = ":"
End If
End If

If trd2 = 0 Then
_calculseul.chiffre3.Text = "/"
_calculseul.chiffre4.Text = "/"
_calculseul.resultat2.Text = "/"
_calculseul.resultat2.Enabled = False
End If


If trh2 = 0 Then
_calculseul.chiffre5.Text = "/"
_calculseul.chiffre6.Text = "/"
_calculseul.resultat3.Text = "/"
_calculseul.resultat3.Enabled = False
End If


If trd2 = 0 And trh2 = 0 Then
_calculseul.total.Text = "/"
_calculseul.total.Enabled = False
End If

If chiffremultiple = 1 Then
_calculseul.m1.Text = nombrechiffre & " x"
_calculseul.m2.Text = nombrechiffre & " x"
If trd2 = 1 Then
_calculseul.m3.Text = nombrechiffre & " x"
_calculseul.m4.Text = nombrechiffre & " x"
End If
If trh2 = 1 Then
_calculseul.m5.Text = nombrechiffre & " x"
_calculseul.m6.Text = nombrechiffre & " x"
End If
End If


End If
End If

' Pass 3 runs only if both side passes failed. It tries to put the piece 53 px below a placed
' triangle, testing that triangle's b edge with codes 2 or 4.
If trg1 = 0 And trg2 = 0 Then
For a = 1 To 61
For b = 1 To 5 Step 2

triangle = "triangle" & a & "_" & b

For Each ctrl In Panel1.Controls
If ctrl.Name = triangle Then
If ctrl.Enabled = False And triangle57_4.Top < (socle1.Top - triangle1_1.Height) Then
couleur1 = "coul" & Mid(triangle, 9, 12) + "b"
Call couleur_triangle()

' The target is ctrl.Top+53 with the same Left. For example, ctrl.Top = 100 and a drop at Top 148
' gives |148−100−53| = 5, which snaps to 153.
If (Abs(triangle57_4.Top - ctrl.Top - 53) <= 10 And (Abs(triangle57_4.Left - ctrl.Left)) <= 10) Then
 If couleur = 2 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle, 9, 12) + "b"
Call chiffrage()
chiffre2b = chiffreb
triangle57_4.Top = ctrl.Top + 53
triangle57_4.Left = ctrl.Left
triangle57_4.Enabled = False
trg3 = 1
Else
triangle57_4.Top = triangle57_1.Top
triangle57_4.Left = triangle57_1.Left
Exit Sub
End If
End If
End If
End If
Next
Next
Next

If trg3 = 1 Then
For c = 1 To 61
For d = 1 To 5 Step 2

triangle2 = "triangle" & c & "_" & d

For Each ctrl2 In Panel1.Controls
If ctrl2.Name = triangle2 Then
If ctrl2.Enabled = False Then
couleur1 = "coul" & Mid(triangle2, 9, 12) + "d"
Call couleur_triangle()
' Once placed below, the side neighbours are checked at exactly Left−30 (d edge) and Left+30 (g
' edge). They fill rows 2 and 3.
If triangle57_4.Left - 30 = ctrl2.Left And triangle57_4.Top = ctrl2.Top Then
 If couleur = 3 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle2, 9, 12) + "d"
Call chiffrage()
chiffre3d = chiffred
trd3 = 1
Else
triangle57_4.Top = triangle57_1.Top
triangle57_4.Left = triangle57_1.Left
triangle57_4.Enabled = True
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
For f = 1 To 61
For g = 1 To 5 Step 2

triangle3 = "triangle" & f & "_" & g

For Each ctrl3 In Panel1.Controls
If ctrl3.Name = triangle3 Then
If ctrl3.Enabled = False Then
couleur1 = "coul" & Mid(triangle3, 9, 12) + "g"
Call couleur_triangle()
If triangle57_4.Left + 30 = ctrl3.Left And triangle57_4.Top = ctrl3.Top Then
 If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle3, 9, 12) + "g"
Call chiffrage()
chiffre4g = chiffreg
trh3 = 1
Else
triangle57_4.Top = triangle57_1.Top
triangle57_4.Left = triangle57_1.Left
triangle57_4.Enabled = True
Exit Sub
End If
End If
End If
End If
Next
Next
Next
End If


For h = 1 To 61
For i = 2 To 6 Step 2

triangle4 = "triangle" & h & "_" & i

For Each ctrl4 In Panel1.Controls
If ctrl4.Name = triangle4 Then
If ctrl4.Enabled = False Then
 If triangle57_4.Top = ctrl4.Top And triangle57_4.Left = ctrl4.Left And ctrl4.Name <> "triangle57_4" Then
triangle57_4.Enabled = True
triangle57_4.Top = triangle57_1.Top
triangle57_4.Left = triangle57_1.Left
triangle57_4.Enabled = True
Exit Sub
End If
End If
End If
Next
Next
Next

' Here row 1 uses this piece's h number, row 2 its g number and row 3 its d number.
If trg3 = 1 Then
Dim _calculseul As calculseul = New calculseul()
_calculseul.Show()

If operation = 1 Then
_calculseul.chiffre1.Text = chiffre2b
_calculseul.chiffre2.Text = chiffre1h
_calculseul.signe1.Text = "+"
ElseIf operation = 2 Then
If chiffre2b > chiffre1h = True Then
_calculseul.chiffre1.Text = chiffre2b
_calculseul.chiffre2.Text = chiffre1h
Else
_calculseul.chiffre1.Text = chiffre1h
_calculseul.chiffre2.Text = chiffre2b
End If
_calculseul.signe1.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
_calculseul.chiffre1.Text = chiffre2b
_calculseul.chiffre2.Text = chiffre1h
Else
_calculseul.chiffre1.Text = chiffre1h
_calculseul.chiffre2.Text = chiffre2b
End If
_calculseul.signe1.Text = "x"
ElseIf operation = 4 Then
If chiffre2b > chiffre1h = True Then
_calculseul.chiffre1.Text = chiffre2b
_calculseul.chiffre2.Text = chiffre1h
Else
_calculseul.chiffre1.Text = chiffre1h
_calculseul.chiffre2.Text = chiffre2b
End If
_calculseul.signe1.Text = ":"
End If
If trd3 = 1 Then

If operation = 1 Then
_calculseul.chiffre3.Text = chiffre3d
_calculseul.chiffre4.Text = chiffre1g
_calculseul.signe2.Text = "+"
ElseIf operation = 2 Then
If chiffre3d > chiffre1g = True Then
_calculseul.chiffre3.Text = chiffre3d
_calculseul.chiffre4.Text = chiffre1g
Else
_calculseul.chiffre3.Text = chiffre1g
_calculseul.chiffre4.Text = chiffre3d
End If
_calculseul.signe2.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
_calculseul.chiffre3.Text = chiffre3d
_calculseul.chiffre4.Text = chiffre1g
Else
_calculseul.chiffre3.Text = chiffre1g
_calculseul.chiffre4.Text = chiffre3d
End If
_calculseul.signe2.Text = "x"
ElseIf operation = 4 Then
If chiffre3d > chiffre1g = True Then
_calculseul.chiffre3.Text = chiffre3d
_calculseul.chiffre4.Text = chiffre1g
Else
_calculseul.chiffre3.Text = chiffre1g
_calculseul.chiffre4.Text = chiffre3d
End If
_calculseul.signe2.Text = ":"
End If
End If

If trh3 = 1 Then

If operation = 1 Then
_calculseul.chiffre5.Text = chiffre4g
_calculseul.chiffre6.Text = chiffre1d
_calculseul.signe3.Text = "+"
ElseIf operation = 2 Then
If chiffre4g > chiffre1d = True Then
_calculseul.chiffre5.Text = chiffre4g
_calculseul.chiffre6.Text = chiffre1d
Else
_calculseul.chiffre5.Text = chiffre1d
_calculseul.chiffre6.Text = chiffre4g
End If
_calculseul.signe3.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
_calculseul.chiffre5.Text = chiffre4g
_calculseul.chiffre6.Text = chiffre1d
Else
_calculseul.chiffre5.Text = chiffre1d
_calculseul.chiffre6.Text = chiffre4g
End If
_calculseul.signe3.Text = "x"
ElseIf operation = 4 Then
If chiffre4g > chiffre1d = True Then
_calculseul.chiffre5.Text = chiffre4g
_calculseul.chiffre6.Text = chiffre1d
Else
_calculseul.chiffre5.Text = chiffre1d
_calculseul.chiffre6.Text = chiffre4g
End If
_calculseul.signe3.Text = ":"
End If
End If

If trd3 = 0 Then
_calculseul.chiffre3.Text = "/"
_calculseul.chiffre4.Text = "/"
_calculseul.resultat2.Text = "/"
_calculseul.resultat2.Enabled = False
End If


If trh3 = 0 Then
_calculseul.chiffre5.Text = "/"
_calculseul.chiffre6.Text = "/"
_calculseul.resultat3.Text = "/"
_calculseul.resultat3.Enabled = False
End If


If trd3 = 0 And trh3 = 0 Then
_calculseul.total.Text = "/"
_calculseul.total.Enabled = False
End If

If chiffremultiple = 1 Then
_calculseul.m1.Text = nombrechiffre & " x"
_calculseul.m2.Text = nombrechiffre & " x"
If trd3 = 1 Then
_calculseul.m3.Text = nombrechiffre & " x"
_calculseul.m4.Text = nombrechiffre & " x"
End If
If trh3 = 1 Then
_calculseul.m5.Text = nombrechiffre & " x"
_calculseul.m6.Text = nombrechiffre & " x"
End If
End If

End If
End If


' If no pass snapped, the piece is returned to triangle57_1's position without exiting early. This
' also covers drops too close to socle1.
If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
triangle57_4.Top = triangle57_1.Top
triangle57_4.Left = triangle57_1.Left
End If

' Only a placement that survived every check reaches this point with a flag set. Each one adds
' exactly one to the visible counter.
If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
compteurtriangle = compteurtriangle + 1
compteur.Text = compteurtriangle
End If
End Sub
End Class
